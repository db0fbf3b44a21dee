''' <summary>
''' Tests drive a shown MainForm to check its starting column widths and empty labels, how a
''' ListView column click sorts, and how Button3 recovers when its chosen file cannot be read.
''' ClickColumn raises a header click without a mouse, and ColumnTexts reads one column back in its
''' display order. The third test keeps the temp file open with FileShare.None and uses a timer to
''' answer the modal open-file dialog, because PerformClick does not return while that dialog is
''' open.
''' </summary>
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
            ' The order 9, 10, 100 shows that column 0 compares numbers, since a text sort would
            ' give 10, 100, 9.
            Assert.Equal({"9", "10", "100"}, ColumnTexts(form, 0))
            ClickColumn(form, 1)
            Assert.Equal({"a", "b", "c"}, ColumnTexts(form, 1))
            ClickColumn(form, 1)
            ' A second click on the same column reverses the order it just set.
            Assert.Equal({"c", "b", "a"}, ColumnTexts(form, 1))
        End Using
    End Sub

    <Fact>
    Public Sub Button3EnablesTheControlsAgainWhenTheChosenFileFailsToConvert()
        Dim path As String = IO.Path.GetTempFileName()
        ' With FileShare.None, any other open of the file fails while held stays open.
        Using form As New MainForm(), held As IO.FileStream = IO.File.Open(path, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.None), answer As New Timer With {.Interval = 500}
            form.Show()
            ' Answers the open file dialog with the locked file, as a user would.
            AddHandler answer.Tick, Sub()
                                        answer.Stop()
                                        ' The newest open form is taken to be the file dialog.
                                        Dim dialog As Form = Application.OpenForms(Application.OpenForms.Count - 1)
                                        ' The editable combo box is taken to be the file name box.
                                        dialog.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = path
                                        dialog.AcceptButton.PerformClick()
                                    End Sub
            answer.Start()

            Assert.ThrowsAny(Of Exception)(Sub() form.Button3.PerformClick())
            Assert.True(form.Button1.Enabled AndAlso form.Button3.Enabled AndAlso form.CheckBox1.Enabled AndAlso form.CheckBox2.Enabled)
            Assert.Equal(Cursors.Arrow, form.Cursor)
        End Using
    End Sub

    Private Shared Sub ClickColumn(ByVal form As MainForm, ByVal column As Integer)
        ' OnColumnClick is protected, so it is called through reflection to raise ColumnClick the
        ' way a header click would.
        GetType(ListView).GetMethod("OnColumnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(form.ListView1, {New ColumnClickEventArgs(column)})
    End Sub

    Private Shared Function ColumnTexts(ByVal form As MainForm, ByVal column As Integer) As String()
        Return form.ListView1.Items.Cast(Of ListViewItem)().Select(Function(i) i.SubItems(column).Text).ToArray()
    End Function

End Class
