Public Class DialogTests

    <Fact>
    Public Sub PickListOkReturnsTheCurrentRow()
        Dim f As New frmDG With {.Tbl = Names("Alpha", "Beta", "Gamma", "Delta"), .DisplayMember = "Name", .ValueMember = "Id", .StartRow = 1}
        Ui.ShowDialog(f, Sub()
                             Assert.Equal(1, f.DataGrid1.CurrentRowIndex)
                             Assert.Equal(2, f.DataGrid1.TableStyles(0).GridColumnStyles.Count)
                             Assert.NotNull(f.btnOk.Image)
                             f.DataGrid1.CurrentRowIndex = 2
                             Ui.Click(f.btnOk)
                         End Sub)
        Assert.Equal(2, f.ReturnRow)
    End Sub

End Class
