Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports Stencils = DrareRen.DataGridColumns.DateTimeTextBox.Stencils

''' <summary>
''' Reads what the six column styles paint in a real DataGrid: each cell is compared, pixel by
''' pixel, with the expected text drawn in the grid's font and colours.
''' </summary>
Public Class ColumnPaintTests

    Private Shared ReadOnly Morning As New DateTime(2026, 3, 7, 9, 5, 4)
    Private Shared ReadOnly Evening As New DateTime(1998, 11, 28, 21, 45, 30)

    ''' <summary>
    ''' Shows grid on a form bound to table (through its DataSet when it has one) or to view, runs
    ''' act, and closes the form.
    ''' </summary>
    Private Shared Sub ShowGrid(ByVal table As DataTable, ByVal columns As DataGridColumnStyle(), ByVal act As Action(Of DataGrid), Optional ByVal width As Integer = 120, Optional ByVal view As DataView = Nothing)
        Dim style As New DataGridTableStyle With {.MappingName = table.TableName}
        For i As Integer = 0 To columns.Length - 1
            columns(i).MappingName = table.Columns(i).ColumnName
            columns(i).Width = width
            style.GridColumnStyles.Add(columns(i))
        Next
        Dim grid As New DataGrid With {.Dock = DockStyle.Fill, .CaptionVisible = False}
        grid.TableStyles.Add(style)
        If view IsNot Nothing Then
            grid.DataSource = view
        ElseIf table.DataSet IsNot Nothing Then
            grid.SetDataBinding(table.DataSet, table.TableName)
        Else
            grid.DataSource = table
        End If
        Dim form As New Form With {.ClientSize = New Size(1000, 300)}
        form.Controls.Add(grid)
        Ui.ShowDialog(form, Sub()
                                grid.CurrentCell = New DataGridCell(table.Rows.Count - 1, 0)
                                Application.DoEvents()
                                act(grid)
                            End Sub)
    End Sub

    ''' <summary>Asserts that cell (row, col) of grid shows text, one pixel (the columns' margin) below its top.</summary>
    Private Shared Sub AssertCell(ByVal grid As DataGrid, ByVal row As Integer, ByVal col As Integer, ByVal text As String)
        Dim bounds As Rectangle = grid.GetCellBounds(row, col)
        Dim selected As Boolean = grid.IsSelected(row)
        Dim painted As New Bitmap(grid.Width, grid.Height)
        grid.DrawToBitmap(painted, New Rectangle(0, 0, grid.Width, grid.Height))
        Dim expected As New Bitmap(grid.Width, grid.Height)
        Using g As Graphics = Graphics.FromImage(expected), format As New StringFormat(StringFormatFlags.NoWrap)
            g.FillRectangle(New SolidBrush(If(selected, grid.SelectionBackColor, grid.BackColor)), bounds)
            g.DrawString(text, grid.Font, New SolidBrush(If(selected, grid.SelectionForeColor, grid.ForeColor)), New RectangleF(bounds.X, bounds.Y + 1, bounds.Width, bounds.Height - 1), format)
        End Using
        For y As Integer = bounds.Top To bounds.Bottom - 1
            For x As Integer = bounds.Left To bounds.Right - 1
                If painted.GetPixel(x, y) <> expected.GetPixel(x, y) Then
                    Assert.Fail(String.Format("cell ({0},{1}) does not show ""{2}"": pixel ({3},{4}) differs", row, col, text, x - bounds.X, y - bounds.Y))
                End If
            Next
        Next
    End Sub

    <Fact>
    Public Sub EachColumnStyleShowsItsValues()
        Dim t As New DataTable("Orders")
        t.Columns.Add("Action", GetType(String))
        t.Columns.Add("Due", GetType(DateTime))
        t.Columns.Add("Shipped", GetType(DateTime))
        t.Columns.Add("Note", GetType(String))
        t.Columns.Add("Amount", GetType(Decimal))
        t.Columns.Add("Code", GetType(String))
        t.Columns.Add("Pin", GetType(String))
        t.Rows.Add("Open", Morning, Evening, "Gift wrap", 12.5D, "12/ABC", "1234")
        t.Rows.Add(DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value)
        t.Rows.Add("last", Morning, Morning, "last", 1D, "last", "last")
        Dim picker As New DataGridDateTimePicker()
        picker.picker.CustomFormat = "yyyy-MM-dd HH:mm"
        Dim pin As New DataGridTextFractionsColumn()
        pin.txtBox.box.PasswordChar = "*"c
        ShowGrid(t, {New DataGridButtonColumn(), New DataGridDateTimeColumn(Stencils.DDMMYYYY, Nothing, "."), picker, New DataGridMemoColumn(), New DataGridNumericColumn(), New DataGridTextFractionsColumn(), pin},
                 Sub(grid)
                     Dim shown As String() = {"Open", "07.03.2026", "1998-11-28 21:45", "Gift wrap", "12.5", "12/ABC", "**********"}
                     For col As Integer = 0 To 6
                         AssertCell(grid, 0, col, shown(col))
                         AssertCell(grid, 1, col, If(col = 6, shown(6), "(null)"))
                     Next
                     grid.Select(0)
                     grid.Refresh()
                     For col As Integer = 0 To 6
                         AssertCell(grid, 0, col, shown(col))
                     Next
                 End Sub)
    End Sub

    <Fact>
    Public Sub DateColumnShowsEachStencilWithItsDelimiter()
        Dim t As New DataTable("Dates")
        Dim columns As New List(Of DataGridColumnStyle)
        For Each stencil As Stencils In [Enum].GetValues(GetType(Stencils))
            t.Columns.Add(stencil.ToString(), GetType(DateTime))
            columns.Add(New DataGridDateTimeColumn(stencil, Nothing, "-"))
        Next
        t.Rows.Add(Morning, Morning, Morning, Morning, Morning, Morning, Morning, Morning, Morning)
        t.Rows.Add(Evening, Evening, Evening, Evening, Evening, Evening, Evening, Evening, Evening)
        t.Rows.Add(Morning, Morning, Morning, Morning, Morning, Morning, Morning, Morning, Morning)
        ' In the order of the Stencils enum: MMDDYYYY, MMDDYY, DDMMYYYY, DDMMYY, YYYYMMDD,
        ' HHMMSS24, HHMMSS12, HHMM24, HHMM12.
        Dim morningText As String() = {"03-07-2026", "03-07-26", "07-03-2026", "07-03-26", "2026-03-07", "09-05-04", "09-05-04 AM", "09-05", "09-05 AM"}
        Dim eveningText As String() = {"11-28-1998", "11-28-98", "28-11-1998", "28-11-98", "1998-11-28", "21-45-30", "09-45-30 PM", "21-45", "09-45 PM"}
        ShowGrid(t, columns.ToArray(),
                 Sub(grid)
                     For col As Integer = 0 To 8
                         AssertCell(grid, 0, col, morningText(col))
                         AssertCell(grid, 1, col, eveningText(col))
                     Next
                 End Sub, 100)
    End Sub

    <Fact>
    Public Sub DateColumnShowsATableBehindAnotherInADataSetOrAView()
        Dim t As New DataTable("Dates")
        t.Columns.Add("Due", GetType(DateTime))
        t.Rows.Add(Morning)
        t.Rows.Add(Evening)
        Dim ds As New DataSet
        ds.Tables.Add(Names("First"))
        ds.Tables.Add(t)
        ShowGrid(t, {New DataGridDateTimeColumn(Stencils.DDMMYYYY, Nothing, ".")}, Sub(grid) AssertCell(grid, 0, 0, "07.03.2026"))
        ' Edit takes only a DataSet or a DataTable; painting shows a view's values as they are.
        ShowGrid(t, {New DataGridDateTimeColumn(Stencils.DDMMYYYY, Nothing, ".")}, Sub(grid) AssertCell(grid, 0, 0, Morning.ToString()), view:=t.DefaultView)
    End Sub

    <Fact>
    Public Sub DoubleClickOnARowBorderFitsTheRowToItsTallestCell()
        Dim t As New DataTable("Orders")
        For Each name As String In {"Action", "Due", "Shipped", "Note", "Amount", "Code"}
            t.Columns.Add(name, If(name = "Due" Or name = "Shipped", GetType(DateTime), If(name = "Amount", GetType(Decimal), GetType(String))))
        Next
        t.Rows.Add("Open", Morning, Evening, "Gift wrap" & vbCrLf & "by hand", 12.5D, "12/ABC")
        t.Rows.Add("last", Morning, Morning, "last", 1D, "last")
        ShowGrid(t, {New DataGridButtonColumn(), New DataGridDateTimeColumn(), New DataGridDateTimePicker(), New DataGridMemoColumn(), New DataGridNumericColumn(), New DataGridTextFractionsColumn()},
                 Sub(grid)
                     Dim border As Rectangle = grid.GetCellBounds(0, 0)
                     Dim hit As DataGrid.HitTestInfo = grid.HitTest(grid.RowHeaderWidth \ 2, border.Bottom)
                     Assert.Equal(DataGrid.HitTestType.RowResize, hit.Type)
                     Ui.Invoke(grid, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 2, grid.RowHeaderWidth \ 2, border.Bottom, 0))
                     ' The memo's two lines are the tallest: twice the font height plus its margin.
                     Assert.Equal(2 * grid.Font.Height + 1, grid.GetCellBounds(0, 0).Height)
                 End Sub)
        Dim amounts As New DataTable("Amounts")
        amounts.Columns.Add("Amount", GetType(Decimal))
        amounts.Rows.Add(12.5D)
        amounts.Rows.Add(1D)
        ShowGrid(amounts, {New DataGridNumericColumn()},
                 Sub(grid)
                     Ui.Invoke(grid, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 2, grid.RowHeaderWidth \ 2, grid.GetCellBounds(0, 0).Bottom, 0))
                     Assert.Equal(grid.Font.Height + 1, grid.GetCellBounds(0, 0).Height)
                 End Sub)
    End Sub

End Class
