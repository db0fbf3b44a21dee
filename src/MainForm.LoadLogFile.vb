' Parses a delimited text log into LogEntries and, unless IsProcessing is set, also lists each
' parsed point in ListView1. Each line is trimmed and must not start with the marker string. Its
' first two fields are normalised to a fixed five-character fraction, then joined without their
' separator. The third field becomes the entry text. Label2 shows progress while reading and a
' summary at the end.
Imports System
Imports System.io
Imports System.text
Imports system.Windows.Forms
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    Private Function LoadLogFile(ByVal filePath As String) As Boolean

        If Not (IsProcessing) Then
            ListView1.Visible = False
        End If
        Dim fileInfo As System.IO.FileInfo
        Dim record As FileRecord
        Dim fileLength As Long
        Dim rightValue As String
        Dim leftValue As String
        Dim lineCount As Integer
        Dim skipCount As Integer
        Dim pointCount As Integer
        pointCount = 0
        record = New FileRecord()
        lineCount = 0
        fileInfo = New System.IO.FileInfo(filePath)
        fileLength = fileInfo.Length
        skipCount = 0
        ' LogEntries is cleared before the file is opened. If File.Open throws, the caller gets
        ' the exception and the old entries are already gone.
        HasLoadedFile = True
        LogEntries.Clear()
        Dim reader As System.IO.StreamReader
        ' FileShare.None blocks other handles to the file while it is being read.
        reader = New System.IO.StreamReader(System.IO.File.Open(filePath, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.None))
        Try
            Do While reader.Peek() <> -1
                Dim lineText As String
                lineText = Trim(reader.ReadLine())
                Dim isDataLine As Boolean
                isDataLine = Not lineText.StartsWith(TextHelpers.Decoder.ad("OwA="))
                ' Lines shorter than 14 characters after trimming are ignored and are not counted.
                If isDataLine And lineText.Length >= 14 Then
                    Try
                        ' Each line needs at least three fields and a decimal separator in both
                        ' coordinates. Otherwise the index error skips the line in the Catch.
                        Dim fields() As String = Split(lineText, TextHelpers.Decoder.ad("LAA="))
                        leftValue = Trim(fields(0))
                        rightValue = Trim(fields(1))
                        Dim leftParts() As String = Split(leftValue, TextHelpers.Decoder.ad("LgA="))
                        Dim rightParts() As String = Split(rightValue, TextHelpers.Decoder.ad("LgA="))
                        Do While rightParts(1).Length < 5
                            rightParts(1) = rightParts(1) & TextHelpers.Decoder.ad("MAA=")
                        Loop
                        If rightParts(1).Length > 5 Then rightParts(1) = Mid(rightParts(1), 1, 5)
                        Do While leftParts(1).Length < 5
                            leftParts(1) = leftParts(1) & TextHelpers.Decoder.ad("MAA=")
                        Loop
                        If leftParts(1).Length > 5 Then leftParts(1) = Mid(leftParts(1), 1, 5)
                        ' Integer part and fraction are concatenated without the separator, so the
                        ' fraction's length sets the scale of the joined value.
                        rightValue = rightParts(0) & rightParts(1)
                        leftValue = leftParts(0) & leftParts(1)
                        lineText = Trim(fields(2))
                        lineText = lineText.Replace(TextHelpers.Decoder.ad("IgA="), "")
                        ' The count rises before the list and the record are built, so a line that
                        ' fails later still uses up a number.
                        pointCount += 1
                        Label2.Text = TextHelpers.Decoder.ad("aQBtAHAAbwByAHQAaQBuAGcAIABwAG8AaQBzADoAIAA=") & pointCount & TextHelpers.Decoder.ad("IABmAHIAbwBtADoAIAA=") & ReportTitle
                        Dim suffixText As String
                        suffixText = ""
                        If Not (IsProcessing) Then
                            ListView1.Items.Add(CStr(pointCount))
                            ' Rows are addressed as pointCount - 1, which matches only if
                            ' ListView1 held no rows when the load began.
                            ListView1.Items(pointCount - 1).SubItems.Add(lineText)
                            ListView1.Items(pointCount - 1).SubItems.Add(BuildPaddedText(rightValue))
                            ListView1.Items(pointCount - 1).SubItems.Add(BuildPaddedText(leftValue))
                        End If
                        ' The check passes only on multiples of 10, for example 20 / 10 = 2 =
                        ' Int(2), while 25 / 10 = 2.5. The UI is pumped once every ten points.
                        If (pointCount / 10 = Int(pointCount / 10)) Then
                            Application.DoEvents()
                        End If
                        suffixText = lineText
                        lineText = lineText & suffixText
                        lineText = lineText.Replace(TextHelpers.Decoder.ad("/f8="), TextHelpers.Decoder.ad("PwA="))
                        record.Text = lineText & TextHelpers.Decoder.ad("KgA=")
                        ' Val stops at the first non-numeric character. CInt throws on values outside
                        ' the Integer range, so such a line is listed but not stored.
                        record.Extent = CInt(Val(rightValue))
                        record.Rank = CInt(Val(leftValue))
                        LogEntries.Add(record)
                    Catch ex As Exception
                    End Try
                End If
            Loop
        Catch ex As Exception
        Finally
            If reader IsNot Nothing Then
                reader.Dispose()
            End If
        End Try
        reader.Close()
        ListView1.Visible = True
        If Not (IsProcessing) Then
            Label2.Text = TextHelpers.Decoder.ad("VABvAHQAYQBsACAAaQBtAHAAbwByAHQAZQBkACAAcABvAGkAcwA6ACAA") & pointCount
        Else
            Label2.Text = TextHelpers.Decoder.ad("VQBwAGkAIABmAGkAbABlAHMAOgAgAGEAcgBlACAAcwB0AG8AcgBlAGQAIABpAG4AdABvADoAIAA=") & StatusSuffix
        End If
        ' The function returns True whenever it reaches its end. An open failure raises an
        ' exception instead.
        Return True
    End Function

End Class
