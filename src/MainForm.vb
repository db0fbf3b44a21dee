Imports System.IO

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Converts every matching file in the top level of a chosen folder when CheckBox1 is checked,
    ''' otherwise one chosen file. Controls stay disabled while work runs.
    ''' </summary>
    Private Sub ProcessSelectedFiles(ByVal sender As System.Object, ByVal e As System.EventArgs)

        CheckBox2.Checked = False
        _convertedCount = 0
        Try
            If CheckBox1.Checked = True Then
                IsProcessing = True
                If esplora.ShowDialog = Windows.Forms.DialogResult.OK Then
                    ' Exits before any control is disabled, so nothing needs re-enabling here.
                    If esplora.SelectedPath = "" Then Exit Sub
                    CheckBox1.Enabled = False
                    CheckBox2.Enabled = False
                    Button1.Enabled = False
                    Button3.Enabled = False
                    Me.Cursor = Cursors.WaitCursor
                    Dim mMyDirectoryInfo As System.IO.DirectoryInfo
                    mMyDirectoryInfo = New System.IO.DirectoryInfo(esplora.SelectedPath)
                    Dim files As System.IO.FileInfo() = mMyDirectoryInfo.GetFiles(TextHelpers.Decoder.ad("KgAuAHUAcABpAA=="), System.IO.SearchOption.TopDirectoryOnly)
                    _fileCount = 0
                    ' Total is set before the loop so each progress message can show "n of total".
                    _fileCount = files.Length
                    For Each mFileInfo As System.IO.FileInfo In files
                        Dim binfilename As String = mFileInfo.FullName
                        ' Counts files attempted, not files converted, because ConvertFile can return
                        ' early without writing output.
                        _convertedCount = _convertedCount + 1
                        ConvertFile(binfilename)
                    Next
                End If

            Else
                ' False makes ConvertFile show the single-file message instead of a running count.
                IsProcessing = False

                Dim eg As New Windows.Forms.OpenFileDialog
                eg.Filter = TextHelpers.Decoder.ad("RAByAGkAdgBlAG0AZQAgAEIAaQBuAGEAcgB5ACAARgBpAGwAZQBzACAAKAAqAC4AdQBwAGkAKQB8ACoALgB1AHAAaQA=")

                If eg.ShowDialog = Windows.Forms.DialogResult.OK Then
                    CheckBox1.Enabled = False
                    CheckBox2.Enabled = False
                    Button1.Enabled = False
                    Button3.Enabled = False
                    Me.Cursor = Cursors.WaitCursor
                    ConvertFile(eg.FileName)
                End If
            End If
        Finally
            ' Reached after both branches, including a cancelled dialog and a conversion that
            ' throws.
            CheckBox1.Enabled = True
            CheckBox2.Enabled = True
            Button1.Enabled = True
            Button3.Enabled = True
            Me.Cursor = Cursors.Arrow
        End Try
    End Sub

    ''' <summary>
    ''' Writes every file of the second kind in the top level of a chosen folder when CheckBox1 is
    ''' checked, otherwise one chosen file of any kind, through ProcessFile. CheckBox2 is kept.
    ''' </summary>
    Private Sub ProcessSelectedRecords(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim files As String() = {}
        _convertedCount = 0
        IsProcessing = CheckBox1.Checked
        If CheckBox1.Checked = True Then
            If esplora.ShowDialog = Windows.Forms.DialogResult.OK AndAlso esplora.SelectedPath <> "" Then
                files = Directory.GetFiles(esplora.SelectedPath, "*" & TextHelpers.Decoder.ad("LgBvAHYAMgA="), SearchOption.TopDirectoryOnly)
            End If
        Else
            Dim eg As New Windows.Forms.OpenFileDialog
            If eg.ShowDialog = Windows.Forms.DialogResult.OK Then files = {eg.FileName}
        End If

        CheckBox1.Enabled = False
        CheckBox2.Enabled = False
        Button1.Enabled = False
        Button3.Enabled = False
        Me.Cursor = Cursors.WaitCursor
        _fileCount = files.Length
        Try
            For Each sourcePath As String In files
                _convertedCount = _convertedCount + 1
                ProcessFile(sourcePath)
            Next
        Finally
            CheckBox1.Enabled = True
            CheckBox2.Enabled = True
            Button1.Enabled = True
            Button3.Enabled = True
            Me.Cursor = Cursors.Arrow
        End Try
    End Sub

    Public Sub ConvertFile(ByVal sourcePath As String)
        Dim sourceInfo As System.IO.FileInfo
        Dim tempFile As String
        Dim outputPath As String
        Dim existingFile As System.IO.FileInfo

        _basePath = ""
        ' Mid is 1-based and LastIndexOf is 0-based, so +2 starts just after the last separator.
        ' If the separator's last index is 4, the name starts at position 6.
        _basePath = Mid(sourcePath, sourcePath.LastIndexOf(TextHelpers.Decoder.ad("XAA=")) + 2, sourcePath.Length)
        _outputName = _basePath
        ' The 0-based index used as a length keeps only the text before the last match. A name
        ' without a match gives -1, and Mid throws.
        _basePath = Mid(_basePath, 1, _basePath.LastIndexOf(TextHelpers.Decoder.ad("LgA=")))
        _lastSearch = _basePath & TextHelpers.Decoder.ad("LgB1AHAAaQA=")
        ReportTitle = _basePath & TextHelpers.Decoder.ad("LgBvAHYAMgA=")
        _basePath = _basePath & TextHelpers.Decoder.ad("LgBiAG0AcAA=")
        ' Length is index + 1, so the trailing separator is kept.
        StatusSuffix = Mid(sourcePath, 1, sourcePath.LastIndexOf(TextHelpers.Decoder.ad("XAA=")) + 1)
        sourceInfo = New FileInfo(sourcePath)
        ' Only a read-only source with this exact extension, compared in lowercase, is made
        ' writable.
        If (sourceInfo.Attributes And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
            If Path.GetExtension(sourcePath).ToLower = TextHelpers.Decoder.ad("LgBvAHYAMgA=") Then
                sourceInfo.Attributes = FileAttributes.Normal
            End If
        End If

        If ProcessFileByExtension(sourcePath) = False Then Exit Sub

        tempFile = _executablePath & TextHelpers.Decoder.ad("VABlAG0AcAAuAHQAbQBwAA==")

        If SaveRecords(tempFile) = False Then
            Try
                Label1.Text = TextHelpers.Decoder.ad("YwByAGUAYQB0AGkAbgBnACAAdABlAG0AcABvAHIAYQByAHkAIABmAGkAbABlAC4ALgAuAA==")
                ' Lets the label repaint while the UI thread is busy with the conversion.
                System.Windows.Forms.Application.DoEvents()
                File.Delete(tempFile)

            Catch ex As Exception

            End Try
            Exit Sub
        End If

        outputPath = Path.GetDirectoryName(sourcePath) & TextHelpers.Decoder.ad("XAA=") & Path.GetFileNameWithoutExtension(sourcePath) & TextHelpers.Decoder.ad("LgBvAHYAMgA=")
        ' Removes the extension just appended, leaving directory plus base name. The extension is
        ' added back at each use.
        outputPath = Mid(outputPath, 1, outputPath.LastIndexOf(TextHelpers.Decoder.ad("LgA=")))

        ' File.Move throws when the destination exists, so any old output is made writable and
        ' deleted first.
        If File.Exists(outputPath & TextHelpers.Decoder.ad("LgBvAHYAMgA=")) Then
            existingFile = New FileInfo(outputPath & TextHelpers.Decoder.ad("LgBvAHYAMgA="))
            existingFile.Attributes = FileAttributes.Normal
            File.Delete(outputPath & TextHelpers.Decoder.ad("LgBvAHYAMgA="))
        End If

        Label1.Text = TextHelpers.Decoder.ad("YwByAGUAYQB0AGkAbgBnACAAbwB2ADIAIABmAGkAbABlADoA") & _lastSearch

        File.Move(tempFile, outputPath & TextHelpers.Decoder.ad("LgBvAHYAMgA="))
        If IsProcessing = True Then
            ' Str puts a leading space before non-negative numbers. CStr does not.
            Label1.Text = Str(_convertedCount) & TextHelpers.Decoder.ad("IABvAGYAIAA=") & CStr(_fileCount) & TextHelpers.Decoder.ad("IAB1AHAAaQAgAGYAaQBsAGUAcwAgAGEAcgBlACAAdAByAGEAbgBzAGwAYQB0AGUAZAAgAHQAbwAgAG8AdgAyACEAIQAhAA==")
            Label2.Text = TextHelpers.Decoder.ad("TwB2ADIAIABmAGkAbABlAHMAOgAgAGEAcgBlACAAcwB0AG8AcgBlAGQAIABpAG4AdABvADoAIAA=") & StatusSuffix
        Else
            Label1.Text = TextHelpers.Decoder.ad("bwB2ADIAIABmAGkAbABlADoA") & StatusSuffix & ReportTitle & TextHelpers.Decoder.ad("IABjAHIAZQBhAHQAZQBkACAAcwB1AGMAYwBlAHMAcwBmAHUAbABsACEAIQAhAA==")
        End If

    End Sub

    ''' <summary>
    ''' Empties ListView1 and reads the file into LogEntries with the reader for its extension.
    ''' </summary>
    Private Function ProcessFileByExtension(ByVal sourcePath As String) As Boolean
        ' Every reader adds its rows from index 0 and fills them by index, so no sorter may move them.
        ListView1.ListViewItemSorter = Nothing
        ListView1.Items.Clear()
        Select Case Path.GetExtension(sourcePath).ToLower
            Case TextHelpers.Decoder.ad("LgB1AHAAaQA=")
                Return ReadDataFile(sourcePath)
            Case TextHelpers.Decoder.ad("LgBvAHYAMgA=")
                Return LoadRecords(sourcePath)
            Case Else
                Return LoadLogFile(sourcePath)
        End Select
    End Function

End Class
