' Writes the log entries to a binary file as a tree of blocks. SaveToFile copies each entry's Rank
' and Extent into BlockHeader values and tracks their ranges, then passes them to PartitionRange
' to build a LayoutNode tree. It writes a name and path preamble, then calls WriteNode2, which
' writes the tree depth first. Both methods write through the shared _writer field, which
' SaveToFile opens before the call and closes after it.
Imports System.IO

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    Private Function SaveToFile(ByVal fileName As String) As Boolean

        Dim headers As ArrayList
        Dim txline As LayoutNode

        Dim minX, maxX, minY, maxY As Integer
        ' The bounds start at opposite extremes so that the first entry replaces them; if every
        ' Start is above 18000000, minX stays at 18000000.
        minX = 18000000
        maxX = -18000000
        minY = 9000000
        maxY = -9000000
        headers = New ArrayList
        Dim header As New BlockHeader
        For x = 0 To LogEntries.Count - 1
            header.Index = x
            Dim record As FileRecord = CType(LogEntries(x), FileRecord)
            header.Start = record.Rank
            If header.Start < minX Then minX = header.Start
            If header.Start > maxX Then maxX = header.Start
            record = CType(LogEntries(x), FileRecord)
            header.[End] = record.Extent
            If header.[End] < minY Then minY = header.[End]
            If header.[End] > maxY Then maxY = header.[End]
            headers.Add(header)
        Next

        txline = PartitionRange(headers, minX, maxX, minY, maxY)

        ' FileMode.Create truncates any existing file with this name.
        _writer = New BinaryWriter(File.Open(fileName, FileMode.Create))

        Try
            ' The length prefix counts two bytes per character plus a two-byte terminator, so a
            ' name "ab" gives 6; above 126 characters CByte throws OverflowException, which the
            ' Catch rethrows after closing the writer.
            _writer.Write(CByte(_outputName.Length * 2 + 2))

            For x = 1 To _outputName.Length
                Dim ch As String = Mid(_outputName, x, 1)
                ' Each character is written as its low byte followed by a zero; CByte throws for
                ' code points above 255.
                _writer.Write(CByte(AscW(ch)))
                _writer.Write(CByte(0))
            Next

            ' Header
            _writer.Write(CByte(0))
            _writer.Write(CByte(0))

            _writer.Write(CByte(2))
            _writer.Write(CByte(0))
            _writer.Write(CByte(0))
            _writer.Write(CByte(0))

            _writer.Write(CByte(0))
            _writer.Write(CByte(0))
            _writer.Write(CByte(0))
            _writer.Write(CByte(0))

            _writer.Write(CByte(0))
            _writer.Write(CByte(0))

            ' The base path uses the same length-prefixed, zero-terminated encoding as the output
            ' name.
            _writer.Write(CByte(_basePath.Length * 2 + 2))

            For x = 1 To _basePath.Length
                Dim ch As String = Mid(_basePath, x, 1)
                _writer.Write(CByte(AscW(ch)))
                _writer.Write(CByte(0))
            Next

            _writer.Write(CByte(0))
            _writer.Write(CByte(0))

            ' The writer is closed on the success and the failure path, and on an exception below.
            If Not WriteNode2(txline) Then
                _writer.Close()
                Return False
            End If

            _writer.Close()
            Return True
        Catch ex As Exception
            _writer.Close()
            Throw
        End Try

    End Function

    ''' <summary>
    ''' In-place ascending Shell sort on Start. The gap starts at CInt(count / 2) and is halved with
    ''' CInt, which rounds halves to even: for 7 items the gaps are 4, 2 and 1, then CInt(0.5) gives
    ''' 0 and the loop ends. Equal Starts are not swapped.
    ''' </summary>
    Private Sub ShellSortByRank(ByRef list As ArrayList, ByVal x As Integer, ByVal n As Integer)
        Dim store2 As Object
        Dim dpp As Integer = list.Count
        Dim num4 As Integer = CInt(dpp / 2)
        Do Until num4 <= 0
            For i As Integer = num4 To dpp - 1
                Dim k As Integer = i - num4
                Do While k >= 0
                    Dim d3 As BlockHeader = CType(list(k), BlockHeader)
                    Dim d4 As BlockHeader = CType(list(k + num4), BlockHeader)
                    If d3.Start <= d4.Start Then
                        ' Setting k to -1 ends the backward walk once the pair is in order;
                        ' otherwise the pair is swapped and k steps back one gap.
                        k = -1
                    End If
                    If Not (k < 0) Then
                        store2 = list(k)
                        list(k) = list(k + num4)
                        list(k + num4) = store2
                        k = k - num4
                    End If
                Loop
            Next
            num4 = CInt(num4 / 2)
        Loop
    End Sub

    ''' <summary>
    ''' Uses the same algorithm as ShellSortByRank, keyed on End.
    ''' </summary>
    Private Sub ShellSortByExtent(ByRef list As ArrayList, ByVal x As Integer, ByVal n As Integer)
        Dim store2 As Object
        Dim dpp As Integer = list.Count
        Dim num4 As Integer = CInt(dpp / 2)
        Do Until num4 <= 0
            For i As Integer = num4 To dpp - 1
                Dim k As Integer = i - num4
                Do While k >= 0
                    Dim d3 As BlockHeader = CType(list(k), BlockHeader)
                    Dim d4 As BlockHeader = CType(list(k + num4), BlockHeader)
                    If d3.[End] <= d4.[End] Then
                        k = -1
                    End If
                    If Not (k < 0) Then
                        store2 = list(k)
                        list(k) = list(k + num4)
                        list(k + num4) = store2
                        k = k - num4
                    End If
                Loop
            Next
            num4 = CInt(num4 / 2)
        Loop
    End Sub

    ''' <summary>
    ''' Writes tag byte 1 and five little-endian Int32 fields, then recurses into element 0 of
    ''' LeftItems and RightItems. A node without LeftItems is a leaf, and its headers are written as
    ''' items.
    ''' </summary>
    Private Function WriteNode2(ByVal node As LayoutNode) As Boolean

        _writer.Write(CByte(1))

        _writer.Write(CInt(node.Total))
        _writer.Write(CInt(node.LastIndex))
        _writer.Write(CInt(node.UpperBound))

        _writer.Write(CInt(node.FirstIndex))
        _writer.Write(CInt(node.LowerBound))

        If Not node.LeftItems Is Nothing Then
            WriteNode2(CType(node.LeftItems(0), LayoutNode))
        End If

        If Not node.RightItems Is Nothing Then
            WriteNode2(CType(node.RightItems(0), LayoutNode))
        End If

        If node.LeftItems Is Nothing Then

            For i = 0 To node.Items.Count - 1

                _writer.Write(CByte(3)) 'type

                Dim header As BlockHeader = CType(node.Items(i), BlockHeader)
                Dim record As FileRecord = CType(LogEntries(header.Index), FileRecord)

                Dim textLength As Integer = record.Text.Length
                ' Each item record is tag 3, an Int32 holding the text length plus 14, Start, End,
                ' then the text.
                _writer.Write(textLength + 14)
                _writer.Write(CInt(header.Start))
                _writer.Write(CInt(header.[End]))

                ' Only the first half of the text is written: length 7 gives Int(3.5) = 3, so
                ' characters 0 to 2; lengths 0 and 1 write none.
                Dim halfLength As Double = Int(textLength / 2)

                Dim lastCharIndex As Integer = CInt(halfLength - 1)

                For ix = 0 To lastCharIndex

                    Dim Char1 As Char = record.Text.Chars(ix)

                    Dim Num As Integer = Asc(Char1)

                    _writer.Write(CByte(Num))
                    _writer.Write(CByte(0))

                Next

                _writer.Write(CByte(0))
                _writer.Write(CByte(0))

            Next

            ' Because the leaf's items are cleared here, serializing the same tree again writes no
            ' items for this leaf.
            node.Items.Clear()

        End If

        Return True

    End Function

End Class
