''' <summary>
''' DataGridComboBox in a DataGrid: type-ahead completion and the Insert pick list. Each box is
''' clicked with the X pointer, then typed into; the pick-list tests press Insert through the box's
''' own KeyDown.
''' </summary>
Public Class ComboBoxTests

    ''' <summary>Hosts a combo box listing cities in a grid bound to a DataSet of countries.</summary>
    Private Shared Sub InGrid(ByVal combo As DataGridComboBox, ByVal act As Action(Of DataGrid))
        Dim countries As New DataSet
        countries.Tables.Add(Names("Netherlands", "Germany", "Portugal"))
        Dim grid As New DataGrid With {.Size = New Size(380, 250), .DataSource = countries, .DataMember = "Names"}
        Dim cities As DataTable = Names("Amsterdam", "Berlin", "Bern", "Lisbon")
        cities.Columns.Add("CountryId", GetType(Integer))
        combo.DataSource = cities
        combo.DisplayMember = "Name"
        combo.ValueMember = "Id"
        combo.SetBounds(200, 0, 150, 20)
        grid.Controls.Add(combo)
        Ui.Host(grid, Sub()
                          Ui.ClickOnScreen(combo)
                          combo.SelectAll()
                          act(grid)
                      End Sub)
    End Sub

    Private Shared Sub PressInsert(ByVal combo As DataGridComboBox)
        Ui.Invoke(combo, "OnKeyDown", New KeyEventArgs(Keys.Insert))
    End Sub

    <Fact>
    Public Sub TypingCompletesToTheFirstMatchingEntry()
        Dim combo As New DataGridComboBox
        InGrid(combo, Sub(grid)
                          Ui.Type("be")
                          Assert.Equal("Berlin", combo.Text)
                          Assert.Equal(2, combo.SelectionStart)
                          Ui.Type("x")
                          Assert.Equal("Berlin", combo.Text)
                          Assert.Equal(2, combo.SelectionStart)
                      End Sub)
        combo = New DataGridComboBox With {.CaseSensitiveSearch = True}
        InGrid(combo, Sub(grid)
                          Ui.Type("b")
                          Assert.Equal("", combo.Text)
                          Ui.Type("Bern")
                          Assert.Equal("Bern", combo.Text)
                      End Sub)
    End Sub

    <Fact>
    Public Sub InsertOpensThePickListAtTheCurrentEntry()
        Dim combo As New DataGridComboBox
        InGrid(combo, Sub(grid)
                          combo.Text = "Bern"
                          Ui.WhenShown(Of frmDG)(Sub(f)
                                                     Assert.Equal(2, f.DataGrid1.CurrentRowIndex)
                                                     f.DataGrid1.CurrentRowIndex = 3
                                                     Ui.Click(f.btnOk)
                                                 End Sub)
                          PressInsert(combo)
                          Assert.Equal("Lisbon", combo.Text)
                          Ui.WhenShown(Of frmDG)(Sub(f)
                                                     f.DataGrid1.CurrentRowIndex = 0
                                                     Ui.Click(f.btnCancel)
                                                 End Sub)
                          PressInsert(combo)
                          Assert.Equal("Lisbon", combo.Text)
                          Ui.WhenShown(Of frmDG)(Sub(f)
                                                     f.DataGrid1.CurrentRowIndex = 0
                                                     Ui.Invoke(f.DataGrid1, "OnKeyDown", New KeyEventArgs(Keys.Escape))
                                                 End Sub)
                          PressInsert(combo)
                          Assert.Equal("Lisbon", combo.Text)
                      End Sub)
    End Sub

    <Fact>
    Public Sub RowsChangedInThePickListTakeTheGridsMasterValues()
        Dim combo As New DataGridComboBox
        combo.ChildFields(0) = "CountryId"
        combo.MasterFields(0) = "Id"
        InGrid(combo, Sub(grid)
                          grid.CurrentRowIndex = 1
                          Dim cities As DataTable = DirectCast(combo.DataSource, DataTable)
                          Ui.WhenShown(Of frmDG)(Sub(f)
                                                     Assert.Equal("Id,Name", String.Join(",", From c As DataGridColumnStyle In f.DataGrid1.TableStyles(0).GridColumnStyles Select c.HeaderText))
                                                     f.Tbl.Rows(1)("Name") = "Bonn"
                                                     f.DataGrid1.CurrentRowIndex = 1
                                                     Ui.Click(f.btnOk)
                                                 End Sub)
                          PressInsert(combo)
                          Assert.Equal("Bonn", combo.Text)
                          Assert.Equal(2, cities.Rows(1)("CountryId"))
                          Assert.Null(cities.GetChanges())
                          ' Sorted by name, the grid's second row is Netherlands.
                          DirectCast(grid.BindingContext(grid.DataSource, grid.DataMember).Current, DataRowView).DataView.Sort = "Name"
                          grid.CurrentRowIndex = 1
                          Ui.WhenShown(Of frmDG)(Sub(f)
                                                     f.Tbl.Rows(3)("Name") = "Porto"
                                                     f.DataGrid1.CurrentRowIndex = 3
                                                     Ui.Click(f.btnOk)
                                                 End Sub)
                          PressInsert(combo)
                          Assert.Equal("Porto", combo.Text)
                          Assert.Equal(1, cities.Rows(3)("CountryId"))
                      End Sub)
    End Sub

End Class
