' Stand-in for the decoder of the program's hidden string literals. By the project's rule it
' decodes nothing: each member hands back the text it is given.
Namespace TextHelpers

    Public Class Decoder

        Public Shared Function Decode(ByVal text As String) As String
            Return text
        End Function

        Public Shared Function ad(ByVal text As String) As String
            Return Decode(text)
        End Function

    End Class

End Namespace
