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

End Class
