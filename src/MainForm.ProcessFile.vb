' Sets up the form's labels, list columns, executable folder and default preview image, then
' processes one input file. ProcessFile derives several name fields from the file's path and
' passes the file to ProcessFileByExtension. It saves the result to a temporary file in the
' executable's folder, then moves it beside the source and can also save a preview bitmap.
' InitializeLayout must run first, because ProcessFile reads the _executablePath and _previewImage
' fields that it sets.
Imports System.IO
Imports AppHost.Localization

Partial Public Class MainForm
    Inherits Form

    Private Sub InitializeLayout(ByVal sender As Object, ByVal e As EventArgs)
        Label1.Text = ""
        Label2.Text = ""
        _executablePath = Application.ExecutablePath
        ' Mid is 1-based and LastIndexOf is 0-based, so adding 1 keeps everything through the last
        ' separator: a separator at index 9 gives Mid(s, 1, 10). With no separator the length is 0
        ' and the result is empty.
        _executablePath = Mid(_executablePath, 1, _executablePath.LastIndexOf(TextHelpers.Decoder.Decode("XAA=")) + 1)

        _previewImage = LocalizedResources.DefaultBitmap
        ListView1.Columns(0).Width = 50
        ListView1.Columns(1).Width = 380
        ListView1.Columns(2).Width = 97
        ListView1.Columns(3).Width = 97
    End Sub
    Public Sub ProcessFile(ByVal sPath As String)
        Dim ext As String = Path.GetExtension(sPath).ToLower()
        Dim fInfo As FileInfo
        Dim tempFile As String

        _basePath = ""
        ' Adding 2 moves from the separator's 0-based index to the 1-based position after it,
        ' leaving only the file name. With no separator this gives 1, so the whole path is kept.
        _basePath = Mid(sPath, sPath.LastIndexOf(TextHelpers.Decoder.Decode("XAA=")) + 2, sPath.Length)
        ' If the token is absent, LastIndexOf returns -1 and Mid raises ArgumentException for the
        ' negative length.
        _basePath = Mid(_basePath, 1, _basePath.LastIndexOf(TextHelpers.Decoder.Decode("LgA=")))
        _lastSearch = _basePath + TextHelpers.Decoder.Decode("LgB1AHAAaQA=")
        _outputName = _basePath
        ' Index plus 1 is the 1-based position of the token itself, so ReportTitle keeps the token
        ' and the text after it.
        ReportTitle = Mid(sPath, sPath.LastIndexOf(TextHelpers.Decoder.Decode("LgA=")) + 1, sPath.Length)
        ReportTitle = _basePath + ReportTitle
        ' This runs after ReportTitle is built, so the suffix added here stays out of the title.
        _basePath = _basePath + TextHelpers.Decoder.Decode("LgBiAG0AcAA=")
        StatusSuffix = Mid(sPath, 1, sPath.LastIndexOf(TextHelpers.Decoder.Decode("XAA=")) + 1)

        fInfo = New FileInfo(sPath)

        If (fInfo.Attributes And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
            If Path.GetExtension(sPath).ToLower() = TextHelpers.Decoder.Decode("LgBvAHYAMgA=") Then
                fInfo.Attributes = FileAttributes.Normal
            End If
        End If

        ' An early return leaves the name fields above already changed.
        If Not ProcessFileByExtension(sPath) Then
            Return
        Else
            tempFile = _executablePath + TextHelpers.Decoder.Decode("VABlAG0AcAAuAHQAbQBwAA==")
            If Not SaveToFile(tempFile) Then
                Try
                    Label1.Text = TextHelpers.Decoder.Decode("YwByAGUAYQB0AGkAbgBnACAAdABlAG0AcABvAHIAYQByAHkAIABmAGkAbABlAC4ALgAuAA==")
                    ' DoEvents lets the label repaint before the delete, and any error from the
                    ' delete is ignored.
                    Application.DoEvents()
                    File.Delete(tempFile)
                Catch ex As Exception
                End Try
            Else
                Dim targetBase As String = Path.GetDirectoryName(sPath) & TextHelpers.Decoder.Decode("XAA=") & Path.GetFileNameWithoutExtension(sPath) & TextHelpers.Decoder.Decode("LgBvAHYAMgA=")
                targetBase = Mid(targetBase, 1, targetBase.LastIndexOf(TextHelpers.Decoder.Decode("LgA=")))

                ' File.Move throws if the destination exists, so the old file is made Normal first
                ' and then deleted, which removes a read-only flag.
                If File.Exists(targetBase + TextHelpers.Decoder.Decode("LgB1AHAAaQA=")) Then
                    Dim upiInfo As New FileInfo(targetBase + TextHelpers.Decoder.Decode("LgB1AHAAaQA="))
                    upiInfo.Attributes = FileAttributes.Normal

                    File.Delete(targetBase + TextHelpers.Decoder.Decode("LgB1AHAAaQA="))
                End If

                Label1.Text = TextHelpers.Decoder.Decode("YwByAGUAYQB0AGkAbgBnACAAdQBwAGkAIABmAGkAbABlADoA") + _lastSearch
                File.Move(tempFile, targetBase + TextHelpers.Decoder.Decode("LgB1AHAAaQA="))

                If CheckBox2.Checked Then
                    If File.Exists(targetBase + TextHelpers.Decoder.Decode("LgBiAG0AcAA=")) Then
                        Dim bmpInfo As New FileInfo(targetBase + TextHelpers.Decoder.Decode("LgBiAG0AcAA="))
                        bmpInfo.Attributes = FileAttributes.Normal

                        File.Delete(targetBase + TextHelpers.Decoder.Decode("LgBiAG0AcAA="))
                    End If
                    _previewImage.Save(targetBase + TextHelpers.Decoder.Decode("LgBiAG0AcAA="), System.Drawing.Imaging.ImageFormat.Bmp)
                End If

                If IsProcessing Then
                    ' Str puts a leading space before a non-negative count.
                    Label1.Text = Str(_convertedCount) & TextHelpers.Decoder.Decode("IABvAGYAIAA=") & CStr(_fileCount) & TextHelpers.Decoder.Decode("IABmAGkAbABlAHMAIABhAHIAZQAgAHQAcgBhAG4AcwBsAGEAdABlAGQAIAB0AG8AIAB1AHAAaQAhACEAIQA=")
                    Label2.Text = TextHelpers.Decoder.Decode("VQBwAGkAIABmAGkAbABlAHMAOgAgAGEAcgBlACAAcwB0AG8AcgBlAGQAIABpAG4AdABvADoAIAA=") & StatusSuffix
                Else
                    Label1.Text = TextHelpers.Decoder.Decode("dQBwAGkAIABmAGkAbABlADoA") & StatusSuffix & _lastSearch & TextHelpers.Decoder.Decode("IABjAHIAZQBhAHQAZQBkACAAcwB1AGMAYwBlAHMAcwBmAHUAbABsACEAIQAhAA==")
                End If
            End If
        End If
    End Sub

End Class
