Imports System.IO

Partial Public Class MainForm
    Inherits Form

    ''' <summary>
    ''' Reads tagged blocks until the stream ends and adds one record per point block to LogEntries;
    ''' rows go into ListView1 only when IsProcessing is False.
    ''' </summary>
    Private Function LoadRecords(ByVal fileName As String) As Boolean

        If IsProcessing = False Then
            ListView1.Visible = False
        End If

        Dim fileLength As Long
        Dim pointCount As Integer = 0
        Dim record As New FileRecord

        Dim blockCount As Integer = 0
        Dim blockLength As Integer
        Dim I2 As Integer

        Dim info As New System.IO.FileInfo(fileName)
        fileLength = info.Length

        I2 = 0
        HasLoadedFile = True

        LogEntries.Clear()

        ' FileShare.None keeps other processes from opening the file while it is being read.
        Dim fs As System.IO.FileStream = IO.File.Open(fileName, FileMode.Open, FileAccess.Read, FileShare.None)

        Using reader As New BinaryReader(fs)

            Try

                ' This loop has no exit test; it ends when a read past the end throws, and the
                ' empty Catch below absorbs that.
                Do

                    blockCount = blockCount + 1

                    ' Pumping messages every tenth block keeps the form responsive during long
                    ' files.
                    If blockCount Mod 10 = 0 Then
                        Application.DoEvents()
                    End If

                    Select Case reader.ReadByte()

                        Case 1
                            ' A type 1 block is a fixed 21 bytes: the tag byte plus 20 data bytes.
                            Dim blockBytes As Byte() = reader.ReadBytes(20)
                            _progress = _progress + 21
                            I2 = I2 + 21

                        Case 2
                            pointCount = pointCount + 1

                            Label2.Text = TextHelpers.Decoder.ad("aQBtAHAAbwByAHQAaQBuAGcAIABwAG8AaQBzADoAIAA=") & pointCount & TextHelpers.Decoder.ad("IABmAHIAbwBtADoAIAA=") & ReportTitle

                            ' The length counts 14 bytes of overhead (tag 1, length 4, rank 4,
                            ' extent 4, terminator 1), so a length of 19 leaves 5 text bytes.
                            blockLength = reader.ReadInt32()
                            Dim rankValue As Integer = reader.ReadInt32()
                            Dim extentValue As Integer = reader.ReadInt32()

                            Dim str As String = ""
                            Dim byteIndex As Integer = 0

                            Do While byteIndex < blockLength - 14

                                ' Each byte becomes one char with code 0 to 255.
                                str = str & ChrW(reader.ReadByte())

                                byteIndex = byteIndex + 1

                            Loop

                            If IsProcessing = False Then

                                ListView1.Items.Add(CStr(pointCount))
                                ' Rows are addressed as pointCount - 1, which assumes the list held
                                ' no rows when loading began.
                                ListView1.Items(pointCount - 1).SubItems.Add(str)
                                ListView1.Items(pointCount - 1).SubItems.Add(BuildPaddedText(CStr(extentValue)))
                                ListView1.Items(pointCount - 1).SubItems.Add(BuildPaddedText(CStr(rankValue)))

                            End If

                            str = str & str

                            ' Skips the terminator byte that follows the text.
                            reader.ReadBytes(1)

                            With record

                                .Text = str & TextHelpers.Decoder.ad("KgA=")
                                .Extent = extentValue
                                .Rank = rankValue

                            End With

                            LogEntries.Add(record)

                            I2 = I2 + (14 + str.Length)
                            _progress = _progress + (14 + str.Length)

                        Case 3

                            blockLength = reader.ReadInt32()
                            Dim rankValue As Integer = reader.ReadInt32()
                            Dim extentValue As Integer = reader.ReadInt32()

                            Dim str As String = ""
                            Dim byteIndex As Integer = 0

                            ' Here the length minus 13 also takes in the terminator byte, which
                            ' the split below removes.
                            Do While byteIndex < blockLength - 13

                                str = str & ChrW(reader.ReadByte())

                                byteIndex = byteIndex + 1

                            Loop

                            str = str & TextHelpers.Decoder.ad("AAA=")

                            ' New Char(0) {} is a one-element array holding Chr(0), so the text
                            ' stops at the first zero char.
                            Dim parts As String() = str.Split(New Char(0) {})
                            str = parts(0)

                            With record

                                .Text = str
                                .Extent = extentValue
                                .Rank = rankValue

                            End With

                            LogEntries.Add(record)

                            I2 = I2 + (14 + str.Length)
                            _progress = _progress + (14 + str.Length)

                        Case Else

                            blockLength = reader.ReadInt32()

                            ' Tag and length (5 bytes) are already read, so the rest of the block
                            ' is skipped.
                            Dim skipped As Byte() = reader.ReadBytes(blockLength - 5)

                            I2 = I2 + 6
                            _progress = _progress + 6

                    End Select

                Loop

            Catch ex As Exception
            End Try

        End Using

        ListView1.Visible = True

        If IsProcessing = False Then

            Label2.Text = TextHelpers.Decoder.ad("VABvAHQAYQBsACAAaQBtAHAAbwByAHQAZQBkACAAcABvAGkAcwA6ACAA") & pointCount

        Else

            Label2.Text = TextHelpers.Decoder.ad("VQBwAGkAIABmAGkAbABlAHMAOgAgAGEAcgBlACAAcwB0AG8AcgBlAGQAIABpAG4AdABvADoAIAA=") & StatusSuffix

        End If

        Return True

    End Function


    ''' <summary>
    ''' Finds the rank and extent ranges over all records, builds the layout tree from them and
    ''' writes it out.
    ''' </summary>
    Private Function SaveRecords(ByVal fileName As String) As Boolean

        ' Starting values are inverted so the first record sets both ends; with no records they
        ' stay inverted.
        Dim minX As Integer = 18000000
        Dim maxX As Integer = -18000000

        Dim minY As Integer = 9000000
        Dim maxY As Integer = -9000000

        Dim headers As New System.Collections.ArrayList()
        Dim header As New BlockHeader()

        For index As Integer = 0 To LogEntries.Count - 1

            header.Index = index

            header.Start = CType(LogEntries.Item(index), FileRecord).Rank

            If header.Start < minX Then
                minX = header.Start
            End If

            If header.Start > maxX Then
                maxX = header.Start
            End If

            header.[End] = CType(LogEntries.Item(index), FileRecord).Extent

            If header.[End] < minY Then
                minY = header.[End]
            End If

            If header.[End] > maxY Then
                maxY = header.[End]
            End If

            headers.Add(header)

        Next index

        Dim root As LayoutNode = PartitionRange(headers, minX, maxX, minY, maxY)

        ' FileMode.Create replaces any existing file.
        Dim fs As System.IO.FileStream = IO.File.Open(fileName, IO.FileMode.Create)
        _writer = New BinaryWriter(fs)

        If WriteNode(root) = False Then
            _writer.Close()
            Return False
        End If

        _writer.Close()

        Return True

    End Function

    ''' <summary>
    ''' Writes a node header (tag 1 and five fields), then its child nodes, then its leaf records.
    ''' </summary>
    Private Function WriteNode(ByVal node As LayoutNode) As Boolean

        _writer.Write(CByte(1))

        _writer.Write(CInt(node.Total))
        _writer.Write(node.LastIndex)
        _writer.Write(node.UpperBound)
        _writer.Write(node.FirstIndex)
        _writer.Write(node.LowerBound)

        If node.LeftItems IsNot Nothing Then

            WriteNode(CType(node.LeftItems.Item(0), LayoutNode))

        End If

        If node.RightItems IsNot Nothing Then

            WriteNode(CType(node.RightItems.Item(0), LayoutNode))

        End If

        If node.LeftItems Is Nothing AndAlso node.RightItems Is Nothing Then

            For index As Integer = 0 To node.Items.Count - 1

                _writer.Write(CByte(2))

                ' Mirrors the type 2 layout read by LoadRecords: text length plus 14 overhead
                ' bytes.
                _writer.Write(CType(LogEntries.Item(CType(node.Items.Item(index), BlockHeader).Index), FileRecord).Text.Length + 14)

                _writer.Write(CType(node.Items.Item(index), BlockHeader).Start)

                _writer.Write(CType(node.Items.Item(index), BlockHeader).[End])

                For charIndex As Integer = 0 To CType(LogEntries.Item(CType(node.Items.Item(index), BlockHeader).Index), FileRecord).Text.Length - 1

                    ' CByte throws OverflowException for a char code above 255, so text must stay
                    ' within the byte range LoadRecords produces.
                    Dim charByte As Byte = CByte(AscW(CType(LogEntries.Item(CType(node.Items.Item(index), BlockHeader).Index), FileRecord).Text.Chars(charIndex)))

                    _writer.Write(charByte)

                Next charIndex

                _writer.Write(CByte(0))

            Next index

            ' Items are cleared once written, so a second write of this node emits no records.
            node.Items.Clear()

        End If

        Return True

    End Function

End Class
