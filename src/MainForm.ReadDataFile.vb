' Reads a binary file of tagged blocks into LogEntries and, unless IsProcessing is set, into
' ListView1 rows. A header is skipped first. Then blocks are read until the stream runs out, and
' the exception that ends the loop is caught. Only tag-3 blocks produce entries. Tag 1 and every
' other tag are skipped by size, while _progress and prevbytelen grow as each block is read.
Imports System.IO

Partial Public Class MainForm
    Inherits Form

    Private Function ReadDataFile(ByVal filePath As String) As Boolean

        If IsProcessing = False Then ListView1.Visible = False

        Dim fi As New FileInfo(filePath)
        Dim len As Long = fi.Length
        LogEntries.Clear()
        ' FileShare.None keeps other openers out until the Using block disposes the reader and its
        ' stream.
        Dim fileStrm As System.IO.FileStream = System.IO.File.Open(filePath, FileMode.Open, FileAccess.Read, FileShare.None)
        Dim num As Integer = 0
        Dim record As New FileRecord
        Dim blockCount As Integer = 0
        Dim prevbytelen As Integer = 0
        Using reader As New System.IO.BinaryReader(fileStrm)
            Try

                With reader
                    ' Skips the header: the first byte plus 10 gives the count to skip, so a first
                    ' byte of 5 skips 15 bytes. The loop tests at its end, so at least one byte is
                    ' skipped.
                    Dim headerlen As Integer = .ReadByte()
                    Dim skipped As Integer = 0
                    Do
                        .ReadByte()
                        skipped = skipped + 1
                    Loop Until skipped = headerlen + 10
                    ' Skips a second header section sized by this byte; a value of 0 skips
                    ' nothing.
                    headerlen = .ReadByte()
                    skipped = 0
                    Do Until skipped = headerlen
                        .ReadByte()
                        skipped = skipped + 1
                    Loop

                    Dim bytelen As Integer
                    ' Has no exit condition: reading past the end raises an exception, which the
                    ' Catch absorbs, and the method carries on below.
                    Do
                        blockCount += 1
                        ' Yields to the message loop every 50 blocks so the form can repaint
                        ' during long reads.
                        If blockCount Mod 50 = 0 Then Application.DoEvents()
                        Dim tag As Byte
                        tag = .ReadByte()
                        Select Case tag
                            Case 1
                                Dim blockBytes() As Byte
                                ' Tag-1 blocks carry 20 bytes, so 21 counting the tag.
                                blockBytes = .ReadBytes(20)
                                _progress += 21
                                prevbytelen += 21
                            Case 3

                                num = num + 1
                                Label2.Text = TextHelpers.Decoder.ad("aQBtAHAAbwByAHQAaQBuAGcAIABwAG8AaQBzADoAIAA=") & CStr(num) & TextHelpers.Decoder.ad("IABmAHIAbwBtADoAIAA=") & _lastSearch
                                Dim rankValue As Integer
                                Dim usedbytes As Integer
                                Dim thedata As String
                                usedbytes = 0
                                thedata = ""
                                ' The length counts the 14 bytes of tag, three Int32 fields and
                                ' one more byte. Text takes the rest at two bytes per character,
                                ' keeping only the low byte of each. For a length of 24, 10 bytes
                                ' give 5 characters.
                                bytelen = .ReadInt32
                                rankValue = .ReadInt32
                                Dim extentValue As Integer = .ReadInt32

                                Do While usedbytes < bytelen - 14
                                    thedata = thedata & ChrW(.ReadByte())
                                    .ReadByte()
                                    usedbytes += 2
                                Loop

                                If IsProcessing = False Then
                                    ListView1.Items.Add(CStr(num))
                                    ' The new row sits at index num - 1 only when ListView1 held
                                    ' no rows before this read.
                                    ListView1.Items(num - 1).SubItems.Add(thedata)
                                    ListView1.Items(num - 1).SubItems.Add(BuildPaddedText(CStr(extentValue)))
                                    ListView1.Items(num - 1).SubItems.Add(BuildPaddedText(CStr(rankValue)))
                                End If

                                ' The row shows the full text, but the stored entry drops its last
                                ' character.
                                thedata = Mid(thedata, 1, thedata.Length - 1)
                                record.Text = thedata
                                record.Extent = extentValue
                                record.Rank = rankValue
                                LogEntries.Add(record)

                                prevbytelen = prevbytelen + (14 + thedata.Length)
                                _progress = _progress + (14 + thedata.Length)

                            Case Else
                                ' This length covers the whole block, so skipping it minus 5 (tag
                                ' plus Int32) lands on the next tag.
                                bytelen = .ReadInt32
                                .ReadBytes(bytelen - 5)
                                prevbytelen += 6
                                _progress += 6

                        End Select
                    Loop
                End With
            Catch ex As Exception

            End Try
        End Using

        ListView1.Visible = True
        If IsProcessing = True Then
            Label2.Text = TextHelpers.Decoder.ad("TwB2ADIAIABmAGkAbABlAHMAOgAgAGEAcgBlACAAcwB0AG8AcgBlAGQAIABpAG4AdABvADoAIAA=") & StatusSuffix
        Else
            Label2.Text = TextHelpers.Decoder.ad("VABvAHQAYQBsACAAaQBtAHAAbwByAHQAZQBkACAAcABvAGkAcwA6ACAA") & CStr(num)
        End If
        ' Returns True whether the read ends at end of file or on any other error.
        Return True
    End Function

End Class
