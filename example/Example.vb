''' <summary>
''' A grid with the six column styles and a DataGridComboBox, and the three input boxes below it.
''' </summary>
Public Module Example

    Public Sub Main()
        Dim orders As New DataTable("Orders")
        orders.Columns.Add("Action", GetType(String))
        orders.Columns.Add("Due", GetType(DateTime))
        orders.Columns.Add("Shipped", GetType(DateTime))
        orders.Columns.Add("Note", GetType(String))
        orders.Columns.Add("Amount", GetType(Decimal))
        orders.Columns.Add("Code", GetType(String))
        orders.Rows.Add("Open", New DateTime(2026, 12, 24), New DateTime(2026, 12, 20), "Gift wrap", 12.5D, "12/ABC")
        orders.Rows.Add("Open", New DateTime(2027, 1, 15), DBNull.Value, "Call first", 300D, "34/DEF")

        Dim style As New DataGridTableStyle With {.MappingName = "Orders"}
        Dim picker As New DataGridDateTimePicker()
        picker.picker.Format = DateTimePickerFormat.Custom
        picker.picker.CustomFormat = "dd.MM.yyyy"
        Dim code As New DataGridTextFractionsColumn()
        code.txtBox.box.FractionsCode = New Object(5, 2) {{"N", 2, Nothing}, {"L", 3, Nothing}, {Nothing, Nothing, Nothing}, {Nothing, Nothing, Nothing}, {Nothing, Nothing, Nothing}, {Nothing, Nothing, Nothing}}
        Dim columns As DataGridColumnStyle() = {New DataGridButtonColumn(), New DataGridDateTimeColumn(DateTimeTextBox.Stencils.DDMMYYYY, Nothing, "."), picker, New DataGridMemoColumn(), New DataGridNumericColumn(), code}
        For i As Integer = 0 To columns.Length - 1
            columns(i).MappingName = orders.Columns(i).ColumnName
            columns(i).HeaderText = orders.Columns(i).ColumnName
            columns(i).Width = 90
            style.GridColumnStyles.Add(columns(i))
        Next

        Dim grid As New DataGrid With {.Dock = DockStyle.Top, .Height = 200, .CaptionText = "Orders"}
        grid.TableStyles.Add(style)
        grid.DataSource = orders

        Dim cities As New DataTable("Cities")
        cities.Columns.Add("Id", GetType(Integer))
        cities.Columns.Add("Name", GetType(String))
        For Each city As String In {"Amsterdam", "Berlin", "Bern", "Lisbon", "Madrid"}
            cities.Rows.Add(cities.Rows.Count + 1, city)
        Next
        Dim combo As New DataGridComboBox With {.DataSource = cities, .DisplayMember = "Name", .ValueMember = "Id", .Location = New Point(440, 0), .Width = 140}
        grid.Controls.Add(combo)

        Dim number As New NumericBox With {.Location = New Point(10, 215), .Size = New Size(120, 20)}
        Dim dateBox As New DateTimeBox With {.Location = New Point(150, 215), .Size = New Size(120, 20)}
        dateBox.box.Stencil = DateTimeTextBox.Stencils.DDMMYYYY
        dateBox.box.DelimiterChar = "."
        Dim fraction As New FractionBox With {.Location = New Point(290, 215), .Size = New Size(120, 20)}
        fraction.box.FractionsCode = code.txtBox.box.FractionsCode

        Dim form As New Form With {.Text = "DataGridColumns example", .ClientSize = New Size(600, 250)}
        form.Controls.AddRange(New Control() {number, dateBox, fraction, grid})
        Application.Run(form)
    End Sub

End Module
