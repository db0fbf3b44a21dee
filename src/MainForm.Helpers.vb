' Helper members of the main form. PartitionRange recursively splits BlockHeader items into a
' two-way tree of LayoutNode values and sums a size total for each node. OnColumnClick and
' ColumnSorter sort ListView1 by the clicked column. BuildPaddedText pads or splits a string
' around decoded separator text, and the event handlers are small. PartitionRange looks up
' LogEntries through each header's Index, so every such index must hold a FileRecord.
' OnColumnClick stores the last column and direction in form fields and gives ListView1 a new
' ColumnSorter on each click.
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Makes one node covering the given rank span (firstIndex to lastIndex) and extent span
    ''' (lowerBound to upperBound), and returns it. Below 20 items the node is a leaf that holds the
    ''' items. Otherwise the items are sorted, split at the median and handed to two recursive
    ''' calls.
    ''' </summary>
    Private Function PartitionRange(ByVal items As ArrayList, ByVal firstIndex As Integer, ByVal lastIndex As Integer, ByVal lowerBound As Integer, ByVal upperBound As Integer) As LayoutNode

        Dim count As Integer
        Dim node As LayoutNode = Nothing

        count = items.Count

        ' Count holds the number of items passed in, not the number of items below this node.
        node.Count = count
        node.FirstIndex = firstIndex
        node.LastIndex = lastIndex
        node.LowerBound = lowerBound
        node.UpperBound = upperBound
        ' Every node starts its Total at 21. Leaves then add 14 plus the text length for each
        ' item, and inner nodes add the Totals of their children.
        node.Total = 21
        node.LeftItems = Nothing
        node.RightItems = Nothing

        ' Example: with 19 items this branch makes a leaf, and Total is 21 + 19*14 plus the 19
        ' text lengths.
        If count < 20 Then

            node.Items = New ArrayList()

            For i As Integer = 0 To count - 1
                node.Total = node.Total + 14
                node.Items.Add(items(i))
                ' Reads the FileRecord in LogEntries at the header's Index. A missing entry or a
                ' different type there makes the cast fail.
                node.Total = node.Total + CType(LogEntries(CType(items(i), BlockHeader).Index), FileRecord).Text.Length
            Next

            ' Lets the form process pending messages after each leaf, since recursion over a large
            ' list can run long.
            Application.DoEvents()
            Return node

        End If

        ' Each list gets exactly one child node.
        node.LeftItems = New ArrayList()
        node.RightItems = New ArrayList()

        Dim firstHalf As New ArrayList()
        Dim secondHalf As New ArrayList()

        Dim leftNode As LayoutNode = Nothing
        Dim rightNode As LayoutNode = Nothing

        ' Splits along whichever span is wider: the rank span or the extent span.
        If lastIndex - firstIndex > upperBound - lowerBound Then

            ' Sorts items in place, so the caller's list comes back reordered.
            ShellSortByRank(items, 0, count - 1)

            For i As Integer = 0 To count - 1
                ' Items up to and including position Int(count/2) go to the first half. Example:
                ' with count 20, items 0 through 10 (11 items) go left and 9 go right.
                If i <= Int(count / 2) Then
                    firstHalf.Add(items(i))
                Else
                    secondHalf.Add(items(i))
                End If
            Next

            ' The median item's Start splits the rank span. The left child takes firstIndex up to
            ' Start, and the right child takes Start up to lastIndex.
            leftNode = PartitionRange(firstHalf, firstIndex, CType(items(CInt(count / 2)), BlockHeader).Start, lowerBound, upperBound)
            rightNode = PartitionRange(secondHalf, CType(items(CInt(count / 2)), BlockHeader).Start, lastIndex, lowerBound, upperBound)

        Else

            ShellSortByExtent(items, 0, count - 1)

            For i As Integer = 0 To count - 1
                If i <= Int(count / 2) Then
                    firstHalf.Add(items(i))
                Else
                    secondHalf.Add(items(i))
                End If
            Next

            ' The median item's End splits the extent span, and the rank span stays the same.
            leftNode = PartitionRange(firstHalf, firstIndex, lastIndex, lowerBound, CType(items(CInt(count / 2)), BlockHeader).[End])
            rightNode = PartitionRange(secondHalf, firstIndex, lastIndex, CType(items(CInt(count / 2)), BlockHeader).[End], upperBound)

        End If

        ' Each parent's Total includes the whole subtree.
        node.Total = node.Total + leftNode.Total
        node.Total = node.Total + rightNode.Total

        node.LeftItems.Add(leftNode)
        node.RightItems.Add(rightNode)

        Return node

    End Function

    ''' <summary>
    ''' Sorts ListView1 by the clicked column: ascending on a new column, the other way on the same
    ''' column again.
    ''' </summary>
    Private Sub OnColumnClick(ByVal sender As Object, ByVal e As ColumnClickEventArgs)
        ' A second click on the same ascending column switches to descending. Any other click, or
        ' a click after descending, sorts ascending.
        If ListView1.Columns(e.Column) Is _lastSortedColumn AndAlso _lastSortOrder = SortOrder.Ascending Then
            _lastSortOrder = SortOrder.Descending
        Else
            _lastSortOrder = SortOrder.Ascending
        End If
        _lastSortedColumn = ListView1.Columns(e.Column)
        ListView1.ListViewItemSorter = New ColumnSorter(e.Column, _lastSortOrder)
    End Sub

    Private Sub OnFolderModeChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Keeps IsProcessing in step with the check box.
        IsProcessing = CheckBox1.Checked
    End Sub

    ''' <summary>
    ''' Pads or splits value around decoded separator text, with two sets of length cases chosen by
    ''' whether value starts with a decoded prefix. If it does, the cutoff length is 6; otherwise it
    ''' is 5. Example: with no prefix and length 8, the separator goes in at index 3, leaving five
    ''' characters after it.
    ''' </summary>
    Public Function BuildPaddedText(ByVal value As String) As String

        Dim length As Integer = value.Length
        Dim result As String = ""

        If value.StartsWith(TextHelpers.Decoder.Decode("LQA=")) Then

            Select Case length
                Case Is < 6
                    result = TextHelpers.Decoder.Decode("LQAwACwA") + StrDup(6 - length, TextHelpers.Decoder.Decode("MAA=")) + value.Remove(0, 1)
                Case 6
                    result = value.Insert(1, TextHelpers.Decoder.Decode("MAAsAA=="))
                Case Is > 6
                    result = value.Insert(length - 5, TextHelpers.Decoder.Decode("LAA="))
            End Select

        Else

            Select Case length
                Case Is < 5
                    result = TextHelpers.Decoder.Decode("MAAsAA==") + StrDup(5 - length, TextHelpers.Decoder.Decode("MAA=")) + value
                Case 5
                    result = TextHelpers.Decoder.Decode("MAAsAA==") + value
                Case Is > 5
                    result = value.Insert(length - 5, TextHelpers.Decoder.Decode("LAA="))
            End Select

        End If

        Return result

    End Function

    Private Sub OnFormShown(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    ''' <summary>
    ''' One node of the PartitionRange tree. Leaves fill Items. Inner nodes fill LeftItems and
    ''' RightItems with one child each.
    ''' </summary>
    Friend Structure LayoutNode
        Public Items As ArrayList
        Public Count As Long
        Public Total As Long
        Public FirstIndex As Integer
        Public LastIndex As Integer
        Public LowerBound As Integer
        Public UpperBound As Integer
        Public LeftItems As ArrayList
        Public RightItems As ArrayList
    End Structure

    ''' <summary>
    ''' Index selects the entry in LogEntries. Start is the value used for rank splits and End for
    ''' extent splits.
    ''' </summary>
    Private Structure BlockHeader
        Public Index As Integer
        Public Start As Integer
        Public [End] As Integer
    End Structure

    ''' <summary>
    ''' Compares ListView items by the text of one column. Items that lack that column compare as
    ''' empty text.
    ''' </summary>
    Public Class ColumnSorter
        Implements IComparer

        Private _columnIndex As Integer
        Private _sortOrder As SortOrder

        Public Sub New(ByVal column As Integer, ByVal order As SortOrder)
            _columnIndex = column
            _sortOrder = order
        End Sub

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements Collections.IComparer.Compare
            Dim itemX As ListViewItem = DirectCast(x, ListViewItem)
            Dim itemY As ListViewItem = DirectCast(y, ListViewItem)
            Dim itemText As String
            Dim itemTextY As String

            ' Aufzeichnen, um auf nullreferenzierbare Zeichenfolgen zu prüfen
            If Not itemX.SubItems.Count <= _columnIndex Then
                itemText = (DirectCast(itemX.SubItems.Item(_columnIndex), ListViewItem.ListViewSubItem)).Text
            Else
                itemText = ""
            End If
            If Not itemY.SubItems.Count <= _columnIndex Then
                itemTextY = (DirectCast(itemY.SubItems.Item(_columnIndex), ListViewItem.ListViewSubItem)).Text
            Else
                itemTextY = ""
            End If

            ' Wenn beide Spalten Zahlen sind, vergleichen Sie numerisch. Ansonsten vergleichen Sie alphabetisch.

            If _sortOrder = SortOrder.Ascending Then

                ' Compares as numbers only when both texts are numeric; otherwise it uses an
                ' ordinal-culture string comparison.
                If IsNumeric(itemText) And IsNumeric(itemTextY) Then
                    Return Val(itemText).CompareTo(Val(itemTextY))
                Else
                    Return [String].Compare(itemText, itemTextY)
                End If

            Else

                ' Descending order swaps the arguments rather than negating the result.
                If IsNumeric(itemText) And IsNumeric(itemTextY) Then
                    Return Val(itemTextY).CompareTo(Val(itemText))
                Else
                    Return [String].Compare(itemTextY, itemText)
                End If

            End If

        End Function
    End Class

    ''' <summary>
    ''' LogEntries entry. The length of Text adds to a leaf's Total in PartitionRange.
    ''' </summary>
    Private Structure FileRecord
        Public Text As String
        Public Rank As Integer
        Public Extent As Integer
    End Structure

End Class
