Imports Stencils = DrareRen.DataGridColumns.DateTimeTextBox.Stencils

''' <summary>
''' Editing a cell. Each column's Edit begins with the trial check, which stays in force, so these
''' tests set up the editing state that Edit leaves and go on from there through the column's own
''' Commit, Abort and editing control on a real DataGrid.
''' </summary>
Public Class ColumnEditTests

    Private Shared ReadOnly Old As New DateTime(2020, 5, 6, 7, 8, 9)

    ''' <summary>
    ''' Shows a grid with column over a one-row table holding value, puts the column in edit the way
    ''' Edit leaves it, and runs act with the grid's CurrencyManager. With inDataSet, the grid shows
    ''' the table through a DataSet whose first table is another one.
    ''' </summary>
    Private Shared Sub Editing(ByVal column As DataGridColumnStyle, ByVal type As Type, ByVal value As Object, ByVal act As Action(Of DataTable, CurrencyManager), Optional ByVal inDataSet As Boolean = False)
        Dim table As New DataTable("T")
        table.Columns.Add("V", type)
        table.Rows.Add(value)
        column.MappingName = "V"
        Dim style As New DataGridTableStyle With {.MappingName = "T"}
        style.GridColumnStyles.Add(column)
        Dim grid As New DataGrid With {.Dock = DockStyle.Fill}
        grid.TableStyles.Add(style)
        Dim source As Object = table
        If inDataSet Then
            source = New DataSet
            source.Tables.Add(Names("First"))
            source.Tables.Add(table)
        End If
        grid.SetDataBinding(source, If(inDataSet, "T", ""))
        Ui.Host(grid, Sub()
                          Ui.SetField(column, "InEdit", True)
                          If column.GetType().GetField("DataSourceType", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic) IsNot Nothing Then Ui.SetField(column, "DataSourceType", If(inDataSet, "DataSet", "DataTable"))
                          act(table, DirectCast(grid.BindingContext(source, If(inDataSet, "T", "")), CurrencyManager))
                      End Sub)
    End Sub

    Private Shared Function Commit(ByVal column As DataGridColumnStyle, ByVal cm As CurrencyManager) As Boolean
        Return CBool(Ui.Invoke(column, "Commit", cm, 0))
    End Function

    <Fact>
    Public Sub EditStopsAtTheTrialCheckOnThisMachine()
        Dim column As New DataGridNumericColumn()
        Editing(column, GetType(Decimal), 1D, Sub(table, cm)
                                                  Ui.SetField(column, "InEdit", False)
                                                  Ui.Invoke(column, "Edit", cm, 0, New Rectangle(0, 0, 80, 20), False, Nothing, True)
                                                  Assert.False(column.txtBox.Visible)
                                                  Assert.False(CBool(Ui.GetField(column, "InEdit")))
                                              End Sub)
    End Sub

    <Fact>
    Public Sub DateColumnCommitsTheTypedDate()
        ' Also through a DataSet whose first table is not the one the grid shows.
        For Each inDataSet As Boolean In {False, True}
            Dim column As New DataGridDateTimeColumn(Stencils.DDMMYYYY, Nothing, ".")
            Editing(column, GetType(DateTime), Old, Sub(table, cm)
                                                        column.txtBox.box.Text = "24.12.2026"
                                                        Assert.True(Commit(column, cm))
                                                        Assert.Equal(New DateTime(2026, 12, 24, 7, 8, 9), table.Rows(0)(0))
                                                    End Sub, inDataSet)
        Next
    End Sub

    <Fact>
    Public Sub DateColumnParsesEachStencilFamily()
        ' Stencil, typed text, AM/PM label, and the value it gives in a cell that held Old.
        Dim cases As Object()() = {
            New Object() {Stencils.MMDDYYYY, "12/24/2026", "AM", New DateTime(2026, 12, 24, 7, 8, 9)},
            New Object() {Stencils.DDMMYY, "24/12/29", "AM", New DateTime(2029, 12, 24, 7, 8, 9)},
            New Object() {Stencils.MMDDYY, "12/24/30", "AM", New DateTime(1930, 12, 24, 7, 8, 9)},
            New Object() {Stencils.YYYYMMDD, "2026/12/24", "AM", New DateTime(2026, 12, 24, 7, 8, 9)},
            New Object() {Stencils.HHMM24, "21/45", "AM", New DateTime(2020, 5, 6, 21, 45, 9)},
            New Object() {Stencils.HHMMSS24, "21/45/30", "AM", New DateTime(2020, 5, 6, 21, 45, 30)},
            New Object() {Stencils.HHMM12, "09/45", "PM", New DateTime(2020, 5, 6, 21, 45, 9)},
            New Object() {Stencils.HHMMSS12, "09/45/30", "AM", New DateTime(2020, 5, 6, 9, 45, 30)},
            New Object() {Stencils.DDMMYYYY, "31/02/2026", "AM", Old}}
        For Each c As Object() In cases
            Dim column As New DataGridDateTimeColumn(CType(c(0), Stencils))
            Editing(column, GetType(DateTime), Old, Sub(table, cm)
                                                        column.txtBox.box.Text = CStr(c(1))
                                                        column.txtBox.AMPM.Text = CStr(c(2))
                                                        Assert.True(Commit(column, cm))
                                                        Assert.Equal(c(3), table.Rows(0)(0))
                                                    End Sub)
        Next
    End Sub

    <Fact>
    Public Sub EmptyTextOrNullTextCommitsDBNull()
        For Each text As String In {"", "(null)"}
            Dim column As New DataGridDateTimeColumn()
            Editing(column, GetType(DateTime), Old, Sub(table, cm)
                                                        column.txtBox.box.Text = text
                                                        Assert.True(Commit(column, cm))
                                                        Assert.Equal(DBNull.Value, table.Rows(0)(0))
                                                    End Sub)
            Dim numeric As New DataGridNumericColumn()
            Editing(numeric, GetType(Decimal), 1D, Sub(table, cm)
                                                       numeric.txtBox.box.Text = text
                                                       Assert.True(Commit(numeric, cm))
                                                       Assert.Equal(DBNull.Value, table.Rows(0)(0))
                                                   End Sub)
        Next
    End Sub

    <Fact>
    Public Sub NumericColumnConvertsOrKeepsTheOldValue()
        ' Also through a DataSet whose first table is not the one the grid shows.
        For Each inDataSet As Boolean In {False, True}
            Dim column As New DataGridNumericColumn()
            Editing(column, GetType(Decimal), 1D, Sub(table, cm)
                                                      column.txtBox.box.Text = "12.5"
                                                      Assert.True(Commit(column, cm))
                                                      Assert.Equal(12.5D, table.Rows(0)(0))
                                                      Ui.SetField(column, "InEdit", True)
                                                      column.txtBox.box.Text = "1.2.3"
                                                      Assert.True(Commit(column, cm))
                                                      Assert.Equal(12.5D, table.Rows(0)(0))
                                                  End Sub, inDataSet)
        Next
    End Sub

    <Fact>
    Public Sub FractionsColumnCommitsItsText()
        Dim column As New DataGridTextFractionsColumn()
        Editing(column, GetType(String), "12/ABC", Sub(table, cm)
                                                       column.txtBox.box.Text = "34/DEF"
                                                       Assert.True(Commit(column, cm))
                                                       Assert.Equal("34/DEF", table.Rows(0)(0))
                                                   End Sub)
    End Sub

    <Fact>
    Public Sub PickerCommitsItsValueAndARightClickClearsIt()
        Dim column As New DataGridDateTimePicker()
        Editing(column, GetType(DateTime), Old, Sub(table, cm)
                                                    column.picker.Value = New DateTime(2026, 12, 24)
                                                    Assert.True(Commit(column, cm))
                                                    Assert.Equal(New DateTime(2026, 12, 24), table.Rows(0)(0))
                                                    Ui.SetField(column, "InEdit", True)
                                                    Ui.Invoke(column.picker, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, 2, 2, 0))
                                                    Assert.Equal(column.picker.MinDate, column.picker.Value)
                                                    Assert.True(Commit(column, cm))
                                                    Assert.Equal(DBNull.Value, table.Rows(0)(0))
                                                End Sub)
    End Sub

    <Fact>
    Public Sub AbortRollsTheEditingControlBack()
        Dim column As New DataGridNumericColumn()
        Editing(column, GetType(Decimal), 1D, Sub(table, cm)
                                                  column.txtBox.Visible = True
                                                  column.txtBox.box.Text = "99"
                                                  Ui.Invoke(column, "Abort", 0)
                                                  Assert.Equal("", column.txtBox.box.Text)
                                                  Assert.False(column.txtBox.Visible)
                                                  Assert.True(Commit(column, cm))
                                                  Assert.Equal(1D, table.Rows(0)(0))
                                              End Sub)
    End Sub

    <Fact>
    Public Sub ButtonColumnRaisesClickWithItsCell()
        Dim column As New DataGridButtonColumn()
        Dim clicked As String = Nothing
        AddHandler column.Click, Sub(sender, mappingName, value) clicked = If(sender Is column, mappingName & "=" & value, "other")
        Editing(column, GetType(String), "Open", Sub(table, cm)
                                                     Ui.SetField(column, "CurVal", "Open")
                                                     Ui.Click(DirectCast(Ui.GetField(column, "_Btn"), Control))
                                                     Assert.Equal("V=Open", clicked)
                                                 End Sub)
    End Sub

    <Fact>
    Public Sub MemoButtonEditsTheCellInFrmMemoBox()
        Dim column As New DataGridMemoColumn("Note")
        Editing(column, GetType(String), "Gift", Sub(table, cm)
                                                     Ui.SetField(column, "DataSource", cm)
                                                     Ui.SetField(column, "SourceRowNum", 0)
                                                     Ui.WhenShown(Of frmMemoBox)(Sub(f)
                                                                                     Assert.Equal("Note", f.Text)
                                                                                     Assert.Equal("Gift", f.rchtbMemo.Text)
                                                                                     f.rchtbMemo.Text = "Don't wrap"
                                                                                     Ui.Click(f.btnOk)
                                                                                 End Sub)
                                                     Ui.Click(DirectCast(Ui.GetField(column, "_Btn"), Control))
                                                     Assert.Equal("Don’t wrap", table.Rows(0)(0))
                                                 End Sub)
    End Sub

    <Fact>
    Public Sub ColumnDataTypeGivesEachDefaultItsCode()
        ' The columns' Edit turns below 2 into " ", 2 into Now, 3 into 0, 5 into False and above 5
        ' into "Null" for a new row's non-null columns.
        Assert.True(DataGridComboBoxColumn.ColumnDataType("String") < 2)
        Assert.True(DataGridComboBoxColumn.ColumnDataType("Char") < 2)
        Assert.Equal(2, DataGridComboBoxColumn.ColumnDataType("DateTime"))
        For Each number As String In {"Int32", "Int64", "Decimal", "Double"}
            Assert.Equal(3, DataGridComboBoxColumn.ColumnDataType(number))
        Next
        Assert.Equal(5, DataGridComboBoxColumn.ColumnDataType("Boolean"))
        Assert.True(DataGridComboBoxColumn.ColumnDataType("Guid") > 5)
    End Sub

End Class
