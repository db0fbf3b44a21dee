Public Class MainFormTests

    <Fact>
    Public Sub ShownFormHasGoneThroughInitializeLayout()
        Using form As New MainForm()
            form.Show()

            Assert.Equal({50, 380, 97, 97}, form.ListView1.Columns.Cast(Of ColumnHeader)().Select(Function(c) c.Width).ToArray())
            Assert.Equal("", form.Label1.Text)
            Assert.Equal("", form.Label2.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ColumnClickSortsByValueOrTextAndReversesOnSecondClick()
        Using form As New MainForm()
            form.Show()
            For Each row As String() In {({"10", "b"}), ({"9", "c"}), ({"100", "a"})}
                form.ListView1.Items.Add(New ListViewItem(row))
            Next

            ClickColumn(form, 0)
            Assert.Equal({"9", "10", "100"}, ColumnTexts(form, 0))
            ClickColumn(form, 1)
            Assert.Equal({"a", "b", "c"}, ColumnTexts(form, 1))
            ClickColumn(form, 1)
            Assert.Equal({"c", "b", "a"}, ColumnTexts(form, 1))
        End Using
    End Sub

    Private Shared Sub ClickColumn(ByVal form As MainForm, ByVal column As Integer)
        GetType(ListView).GetMethod("OnColumnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(form.ListView1, {New ColumnClickEventArgs(column)})
    End Sub

    Private Shared Function ColumnTexts(ByVal form As MainForm, ByVal column As Integer) As String()
        Return form.ListView1.Items.Cast(Of ListViewItem)().Select(Function(i) i.SubItems(column).Text).ToArray()
    End Function

End Class
