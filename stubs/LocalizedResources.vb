' Stand-in for the host's localized resources, whose art is missing: DefaultBitmap is a blank
' placeholder bitmap.
Namespace Global.AppHost.Localization

    Public Class LocalizedResources

        Public Shared ReadOnly Property DefaultBitmap As Bitmap
            Get
                Return New Bitmap(16, 16)
            End Get
        End Property

    End Class

End Namespace
