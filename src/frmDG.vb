' Shows a DataTable in a grid so the user can pick a row, and hands the chosen row index back
' through public fields. Before showing the form, the caller fills Tbl, StartRow and a layout
' choice: DisplayMember/ValueMember, allDictionaryColumns with ChildFields, or a ready DGColumns
' collection with the DG* styling values. On Load, one table style is built from that choice, the
' form is sized, and the Ok/Cancel buttons are placed, moving to the left edge when the form would
' run past the virtual screen. Ok stores the current row in ReturnRow, while Cancel and Escape
' restore StartRow. The label tracks "row of count", and both buttons swap images on mouse hover.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data
Imports System.XML
Imports System.Windows.Forms


Partial Public Class frmDG

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Source table shown in the grid; Load and the position label both read it as the grid's
    ''' DataSource, so it must be set before the form loads.
    ''' </summary>
    Public Tbl As DataTable
    Public DisplayMember As String
    Public ValueMember As String
    ''' <summary>
    ''' StartRow is the row selected on load and is also what ReturnRow becomes on Cancel or Escape,
    ''' so the caller can tell "no change" by comparing the two.
    ''' </summary>
    Public StartRow As Integer = 0
    Public ReturnRow As Integer = 0
    ''' <summary>
    ''' Zero selects the one- or two-column DisplayMember/ValueMember layout, and any positive value
    ''' shows every table column. The value 2 additionally hides the column names listed in
    ''' ChildFields. It is ignored when DGColumns is set.
    ''' </summary>
    Public allDictionaryColumns As Integer = 0
    ''' <summary>
    ''' Column names to hide when allDictionaryColumns is 2; the list ends at the first empty or
    ''' unset entry, because an unset VB string compares equal to "".
    ''' </summary>
    Public ChildFields(256) As String
    ''' <summary>
    ''' When not Nothing, this caller-built collection replaces the generated columns, and only in
    ''' that case are the DG* values below applied to the grid.
    ''' </summary>
    Public DGColumns As GridColumnStylesCollection
    ''' <summary>
    ''' DGWidth and DGHeight override the form size only when greater than zero; otherwise the width
    ''' comes from the summed column widths and the height is left as designed.
    ''' </summary>
    Public DGWidth As Integer
    Public DGHeight As Integer
    Public DGBackgroundColor As Color
    Public DGForeColor As Color
    Public DGCaptionVisible As Boolean
    Public DGCaptionText As String
    Public DGCaptionBackColor As Color
    Public DGCaptionFont As Font
    Public DGCaptionForeColor As Color
    Public DGAllowSorting As Boolean
    Public DGBorderStyle As BorderStyle
    Public DGColumnHeadersVisible As Boolean
    Public DGRowHeadersVisible As Boolean
    Public DGGridLineStyle As DataGridLineStyle
    Public DGHeaderFont As Font
    Public DGFont As Font
    Public DGEnabled As Boolean
    Public DGReadOnly As Boolean
    Public DGSelectionBackColor As Color
    Public DGSelectionForeColor As Color
    Public DGParentRowsBackColor As Color
    Public DGParentRowsForeColor As Color
    Public DGRowsBackColor As Color
    Public DGRowsForeColor As Color
    Public DGGridLineColor As Color
    Public DGColumnsHeaderBackColor As Color
    Public DGColumnsHeaderForeColor As Color
    Public DGAlternatingBackColor As Color
    Public DGRowHeaderWidth As Integer
    ''' <summary>
    ''' Single table style reused across loads; Load clears and repopulates it before attaching it
    ''' to the grid.
    ''' </summary>
    Private TblStyle As DataGridTableStyle = New DataGridTableStyle
    Private ds As DataSet = New DataSet
    ''' <summary>
    ''' Shared character sequences spliced into the image strings below: g145 and g255 feed the two
    ''' Up images, gEnd closes them, and g179 opens the two Down images.
    ''' </summary>
    Private g145 As String = Chr(0) & Chr(13) & Chr(0) & Chr(145) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(255) & Chr(255) & Chr(255)
    Private g179 As String = Chr(0) & Chr(13) & Chr(0) & Chr(179) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(255) & Chr(255) & Chr(255)
    Private g255 As String = Chr(255) & Chr(255) & Chr(255) & Chr(33) & Chr(249) & Chr(4) & Chr(1) & Chr(0) & Chr(0) & Chr(3) & Chr(0) & "," & Chr(0) & Chr(0) & Chr(0) & Chr(0) & " " & Chr(0) & Chr(13) & Chr(0) & Chr(0) & Chr(2)
    Private gEnd As String = Chr(0) & Chr(59)

    'Up Image
    Private gifC0 As String = "GIF89a " & g145 & Chr(255) & Chr(0) & Chr(0) & g255 & " " & Chr(156) & Chr(143) & Chr(169) & Chr(203) & Chr(237) & Chr(15) & Chr(163) & Chr(156) & Chr(20) & Chr(9) & "a" & "q" & "]" & Chr(215) & Chr(244) & Chr(205) & "\" & Chr(31) & Chr(24) & "j" & "$" & "'" & Chr(158) & Chr(202) & "7" & Chr(170) & "m" & Chr(171) & Chr(198) & Chr(242) & "Q" & Chr(0) & gEnd
    'Down Image
    Private gifC1 As String = "GIF89a " & g179 & Chr(226) & Chr(4) & Chr(27) & Chr(225) & Chr(4) & Chr(28) & Chr(224) & Chr(4) & Chr(29) & Chr(223) & Chr(4) & Chr(30) & Chr(222) & Chr(5) & Chr(31) & Chr(222) & Chr(5) & " " & Chr(206) & Chr(7) & "." & Chr(203) & Chr(7) & "1" & "z" & Chr(138) & Chr(166) & Chr(168) & Chr(184) & Chr(212) & Chr(166) & Chr(182) & Chr(210) & Chr(167) & Chr(183) & Chr(210) & Chr(168) & Chr(184) & Chr(210) & Chr(0) & Chr(128) & Chr(255) & "," & Chr(0) & Chr(0) & Chr(0) & Chr(0) & " " & Chr(0) & Chr(13) & Chr(0) & Chr(0) & Chr(4) & "]" & Chr(240) & Chr(201) & "I" & Chr(171) & Chr(189) & Chr(213) & Chr(233) & Chr(173) & Chr(153) & Chr(255) & Chr(160) & Chr(215) & "p" & Chr(164) & "D" & "n" & Chr(204) & "1" & Chr(128) & Chr(130) & Chr(0) & Chr(158) & Chr(155) & Chr(9) & "{" & Chr(132) & Chr(203) & Chr(180) & Chr(203) & Chr(194) & Chr(192) & Chr(156) & "|" & "~" & "-" & Chr(220) & "B" & Chr(161) & Chr(224) & Chr(197) & Chr(30) & "<" & Chr(150) & " " & "G" & Chr(220) & Chr(25) & Chr(29) & ">" & Chr(18) & "0" & Chr(216) & "t" & Chr(26) & Chr(163) & Chr(28) & Chr(143) & Chr(129) & Chr(144) & "k" & "}" & Chr(158) & "P" & Chr(228) & "," & Chr(129) & "`" & "*" & Chr(6) & Chr(5) & Chr(29) & Chr(24) & Chr(139) & "b" & Chr(152) & Chr(221) & Chr(205) & Chr(181) & Chr(248) & Chr(231) & Chr(169) & Chr(214) & Chr(139) & "O" & "v" & Chr(199) & Chr(10) & ">" & "a" & Chr(254) & Chr(128) & Chr(22) & Chr(17) & Chr(0) & Chr(59)

    'Up Image / Over
    Private gifO0 As String = "GIF89a " & g145 & Chr(0) & Chr(0) & Chr(255) & g255 & "%" & Chr(156) & Chr(143) & Chr(169) & Chr(203) & Chr(237) & Chr(15) & Chr(163) & Chr(156) & Chr(20) & Chr(137) & "{" & "D" & "]" & Chr(218) & Chr(244) & Chr(190) & "Y" & Chr(153) & "G" & Chr(134) & Chr(3) & Chr(248) & Chr(157) & "f" & Chr(169) & Chr(158) & Chr(216) & Chr(138) & Chr(150) & "`" & "x" & Chr(197) & Chr(237) & Chr(138) & Chr(231) & "J" & Chr(1) & gEnd
    'Down Image / Over
    Private gifO1 As String = "GIF89a " & g179 & Chr(21) & Chr(23) & Chr(249) & Chr(50) & Chr(55) & Chr(241) & "z" & Chr(138) & Chr(164) & Chr(168) & Chr(184) & Chr(210) & Chr(169) & Chr(185) & Chr(211) & Chr(172) & Chr(184) & Chr(203) & Chr(171) & Chr(183) & Chr(202) & Chr(0) & Chr(128) & Chr(255) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & "," & Chr(0) & Chr(0) & Chr(0) & Chr(0) & " " & Chr(0) & Chr(13) & Chr(0) & Chr(0) & Chr(4) & "d" & "0" & Chr(201) & "I" & Chr(171) & Chr(189) & Chr(213) & Chr(232) & Chr(205) & Chr(187) & Chr(255) & Chr(154) & Chr(4) & Chr(26) & "C" & Chr(185) & Chr(9) & "c" & "'" & "~" & "C" & "a" & Chr(20) & Chr(131) & Chr(134) & Chr(166) & Chr(219) & Chr(234) & Chr(197) & Chr(6) & "1" & Chr(16) & Chr(6) & "J" & Chr(204) & Chr(7) & Chr(196) & Chr(199) & Chr(214) & Chr(137) & Chr(241) & Chr(140) & Chr(168) & Chr(153) & "!" & "8" & "L" & Chr(128) & Chr(140) & Chr(164) & Chr(156) & "`" & Chr(186) & "a" & "z" & Chr(136) & Chr(156) & Chr(22) & Chr(1) & "&" & Chr(237) & Chr(18) & Chr(172) & "*" & Chr(231) & Chr(211) & Chr(228) & Chr(21) & Chr(240) & Chr(192) & Chr(28) & "l" & Chr(135) & Chr(167) & "a" & "o" & Chr(11) & "_" & Chr(225) & "U" & "<" & Chr(34) & Chr(216) & "7" & "n" & "t" & Chr(141) & Chr(254) & "A" & " " & Chr(14) & Chr(128) & Chr(129) & Chr(130) & "r" & "a" & Chr(24) & Chr(134) & Chr(135) & Chr(20) & Chr(17) & Chr(0) & Chr(59)

#Region " Form Events "

    ''' <summary>
    ''' Any exception during setup is caught and discarded, so the form still opens with whatever
    ''' was applied before the failure.
    ''' </summary>
    Private Sub frmDG_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            btnCancel.Image = StringImage(gifC0)
            btnOk.Image = StringImage(gifO0)
            With DataGrid1
                .DataSource = Tbl
                .BackgroundColor = Color.Lavender
                .CaptionVisible = False
                .ParentRowsBackColor = Color.Lavender
                .ParentRowsForeColor = Color.SlateBlue
                Try
                    ' Detaches the style and empties its columns first so the Add at the end
                    ' attaches a freshly built style rather than meeting a leftover copy; failure
                    ' here is ignored.
                    .TableStyles.Remove(TblStyle)
                    TblStyle.GridColumnStyles.Clear()
                Catch ex As Exception
                End Try
                ' The CurrencyManager for Tbl supplies the property descriptors, looked up by
                ' column name, that each DataGridTextBoxColumn is bound to.
                Dim cm As CurrencyManager = CType(Me.BindingContext(Tbl), CurrencyManager)
                If DGColumns Is Nothing Then
                    ' No GridColumnStyleCollection initiated outside
                    Dim ColumnWidth As Integer
                    ' Generates one text column per table column rather than the
                    ' DisplayMember/ValueMember pair.
                    If allDictionaryColumns > 0 Then
                        With TblStyle
                            .MappingName = Tbl.TableName
                            .BackColor = Color.White
                            .ForeColor = Color.DarkSlateBlue
                            .GridLineColor = Color.MediumSlateBlue
                            .HeaderBackColor = Color.Lavender
                            .HeaderForeColor = Color.MediumSlateBlue
                            .AlternatingBackColor = Color.LightGray
                            .RowHeaderWidth = 10
                            ' Width left for columns after the row header, borders, scrollbar and
                            ' a 10-pixel margin, e.g. a 300-wide form with border 1, scrollbar 17
                            ' and 3D border 2 gives 300-10-1-17-2-10 = 260; zero or less falls
                            ' back to 35.
                            ColumnWidth = Me.Width - .RowHeaderWidth
                            ColumnWidth = ColumnWidth - SystemInformation.BorderSize.Width - SystemInformation.VerticalScrollBarWidth
                            ColumnWidth = ColumnWidth - SystemInformation.Border3DSize.Width - 10
                            If ColumnWidth <= 0 Then ColumnWidth = 35
                            With .GridColumnStyles
                                Dim tmpDataColumn As DataColumn
                                Dim cnt As Integer = 0
                                For Each tmpDataColumn In Tbl.Columns
                                    Dim OKToAdd As Boolean = True
                                    ' The exclusion check runs only in mode 2 with a non-empty
                                    ' first entry; the scan stops at the first empty entry or at
                                    ' the first match, which sets OKToAdd to False.
                                    If allDictionaryColumns = 2 And ChildFields(0) <> "" Then
                                        Dim i As Integer
                                        For i = 0 To ChildFields.Length - 1
                                            If ChildFields(i) = "" Then Exit For
                                            OKToAdd = Not (ChildFields(i) = tmpDataColumn.ColumnName)
                                            If OKToAdd = False Then Exit For
                                        Next
                                    End If
                                    If OKToAdd = True Then
                                        ' cnt counts only the columns actually added, so Item(cnt)
                                        ' always addresses the style just appended even when
                                        ' earlier table columns were skipped.
                                        Dim tbts As New DataGridTextBoxColumn(cm.GetItemProperties()(tmpDataColumn.ColumnName))
                                        .Add(tbts)
                                        .Item(cnt).MappingName = tmpDataColumn.ColumnName
                                        .Item(cnt).HeaderText = tmpDataColumn.ColumnName
                                        .Item(cnt).NullText = String.Empty
                                        cnt = cnt + 1
                                    End If
                                Next tmpDataColumn
                            End With
                        End With
                        ' Inside the grid block, .Width is DataGrid1's width, so the form becomes
                        ' grid width plus border, scrollbar, 3D border and 10, e.g. 400+1+17+2+10
                        ' = 430.
                        Me.Width = .Width + SystemInformation.BorderSize.Width + SystemInformation.VerticalScrollBarWidth + SystemInformation.Border3DSize.Width + 10
                        btnCancel.Left = Me.Width - 70
                        btnOk.Left = Me.Width - 36
                        Dim ScreenRect As Rectangle = SystemInformation.VirtualScreen
                        ' If the form's right edge reaches the virtual screen width, the buttons
                        ' move to the left and the label is undocked and placed after Ok. Example:
                        ' screen 1920, Left 1700, Width 300 gives 220 <= 300, so they move.
                        If ScreenRect.Width - Me.Left <= Me.Width Then
                            btnCancel.Left = 2
                            btnOk.Left = 36
                            lbl.Dock = DockStyle.None
                            lbl.Left = btnOk.Left + btnOk.Width + 5
                        End If
                    Else
                        ' Default layout: an optional narrow ValueMember column followed by the
                        ' DisplayMember column filling the remaining width.
                        With TblStyle
                            .MappingName = Tbl.TableName
                            .BackColor = Color.White
                            .ForeColor = Color.DarkSlateBlue
                            .GridLineColor = Color.MediumSlateBlue
                            .HeaderBackColor = Color.Lavender
                            .HeaderForeColor = Color.MediumSlateBlue
                            .AlternatingBackColor = Color.LightGray
                            .RowHeaderWidth = 10
                            ColumnWidth = Me.Width - .RowHeaderWidth
                            ColumnWidth = ColumnWidth - SystemInformation.BorderSize.Width - SystemInformation.VerticalScrollBarWidth
                            ColumnWidth = ColumnWidth - SystemInformation.Border3DSize.Width - 10
                            If ColumnWidth <= 0 Then ColumnWidth = 35
                            With .GridColumnStyles
                                ' When both members name the same column, only one grid column is
                                ' created.
                                If DisplayMember <> ValueMember Then
                                    Dim tbts As New DataGridTextBoxColumn(cm.GetItemProperties()(ValueMember))
                                    .Add(tbts)
                                    With .Item(0)
                                        .MappingName = ValueMember
                                        .HeaderText = ValueMember
                                        .Width = 30
                                        .NullText = String.Empty
                                    End With
                                End If
                                Dim tbtsd As New DataGridTextBoxColumn(cm.GetItemProperties()(DisplayMember))
                                .Add(tbtsd)
                                ' The display column is at index 0 when it is alone and at index 1
                                ' after the value column. With a 260 width, ID and Name give ID at
                                ' width 30 and Name at 260-30 = 230.
                                With .Item(IIf(DisplayMember = ValueMember, 0, 1))
                                    .MappingName = DisplayMember
                                    .HeaderText = DisplayMember
                                    .Width = ColumnWidth - IIf(DisplayMember = ValueMember, 0, 30)
                                    .NullText = String.Empty
                                End With
                            End With
                        End With
                        ' In this layout the buttons are placed at the right only; there is no
                        ' off-screen check.
                        btnCancel.Left = Me.Width - 70
                        btnOk.Left = Me.Width - 36
                    End If 'allDictionaryColumns True/False
                Else

                    ' Caller-styled layout: the grid takes the DG* values and the columns in
                    ' DGColumns.
                    .BackgroundColor = DGBackgroundColor
                    .ForeColor = DGForeColor
                    .CaptionVisible = DGCaptionVisible
                    .CaptionText = DGCaptionText
                    .AllowSorting = DGAllowSorting
                    .ColumnHeadersVisible = DGColumnHeadersVisible
                    .RowHeadersVisible = DGRowHeadersVisible
                    Try
                        'Main Grid Properties
                        If DGCaptionBackColor.Equals(Color.Empty) = False Then .CaptionBackColor = DGCaptionBackColor 'exact name
                        If DGCaptionFont Is Nothing = False Then .CaptionFont = DGCaptionFont
                        If DGCaptionForeColor.Equals(Color.Empty) = False Then .CaptionForeColor = DGCaptionForeColor 'exact name
                        ' A zero border or grid-line style is treated as unset and left at the
                        ' grid's value.
                        If DGBorderStyle <> 0 Then .BorderStyle = DGBorderStyle 'Designing Border Style
                        If DGGridLineStyle <> 0 Then .GridLineStyle = DGGridLineStyle 'Designing GridLine Style
                        If DGHeaderFont Is Nothing = False Then .HeaderFont = DGHeaderFont
                        If DGFont Is Nothing = False Then .Font = DGFont
                        If DGSelectionBackColor.Equals(Color.Empty) = False Then .SelectionBackColor = DGSelectionBackColor
                        If DGSelectionForeColor.Equals(Color.Empty) = False Then .SelectionForeColor = DGSelectionForeColor
                    Catch ex As Exception
                    End Try
                    ' These four values are assigned unconditionally, so the caller must set
                    ' DGEnabled to True or the grid comes up disabled; unset parent-row colors are
                    ' passed as Color.Empty.
                    .Enabled = DGEnabled
                    .ReadOnly = DGReadOnly

                    .ParentRowsBackColor = DGParentRowsBackColor
                    .ParentRowsForeColor = DGParentRowsForeColor

                    'width should include only scrollbar and border

                    Dim w As Integer = SystemInformation.BorderSize.Width + SystemInformation.VerticalScrollBarWidth + SystemInformation.Border3DSize.Width + 20
                    With TblStyle
                        .MappingName = Tbl.TableName
                        .BackColor = DGRowsBackColor
                        .ForeColor = DGRowsForeColor
                        .GridLineColor = DGGridLineColor
                        .HeaderBackColor = DGColumnsHeaderBackColor
                        .HeaderForeColor = DGColumnsHeaderForeColor
                        .AlternatingBackColor = DGAlternatingBackColor
                        .RowHeaderWidth = DGRowHeaderWidth
                        Dim tmpColumnStyle As DataGridColumnStyle
                        ' The caller's column styles are added into TblStyle, so they end up
                        ' attached through this form's table style.
                        For Each tmpColumnStyle In DGColumns
                            .GridColumnStyles.Add(tmpColumnStyle)
                            w = w + tmpColumnStyle.Width
                        Next
                    End With
                    Dim ColumnWidth As Integer = Me.Width - TblStyle.RowHeaderWidth
                    ColumnWidth = ColumnWidth - SystemInformation.BorderSize.Width - SystemInformation.VerticalScrollBarWidth
                    ColumnWidth = ColumnWidth - SystemInformation.Border3DSize.Width - 10
                    If ColumnWidth <= 0 Then ColumnWidth = 35
                    ' An explicit DGWidth wins; otherwise the accumulated w is used. Height
                    ' changes only if DGHeight is positive.
                    Me.Width = IIf(DGWidth > 0, DGWidth, w)
                    Me.Height = IIf(DGHeight > 0, DGHeight, Me.Height)
                    btnCancel.Left = Me.Width - 70
                    btnOk.Left = Me.Width - 36
                    Dim ScreenRect As Rectangle = SystemInformation.VirtualScreen
                    If ScreenRect.Width - Me.Left <= Me.Width Then
                        btnCancel.Left = 2
                        btnOk.Left = 36
                        lbl.Dock = DockStyle.None
                        lbl.Left = btnOk.Left + btnOk.Width + 5
                    End If
                End If
                ' Attached last, after its columns are complete; the grid applies a style only
                ' when its MappingName matches the bound table's name, which every branch sets
                ' from Tbl.TableName.
                .TableStyles.Add(TblStyle)
                .Height = Me.Height - 20
                ' Selects the starting row; a StartRow outside the table's range raises, and the
                ' outer Catch swallows it.
                .CurrentRowIndex = StartRow
            End With
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The label shows a 1-based position, e.g. CurrentRowIndex 4 in a 10-row table reads "5 of
    ''' 10". Unlike the handler below, this one has no Try.
    ''' </summary>
    Private Sub DataGrid1_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGrid1.Enter
        Dim dt As DataTable = DataGrid1.DataSource
        lbl.Text = DataGrid1.CurrentRowIndex + 1 & " of " & dt.Rows.Count
        lbl.Refresh()
    End Sub

    Private Sub DataGrid1_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGrid1.CurrentCellChanged
        Try
            Dim dt As DataTable = DataGrid1.DataSource
            lbl.Text = DataGrid1.CurrentRowIndex + 1 & " of " & dt.Rows.Count
            lbl.Refresh()
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region " Keyboard Actions "

    ''' <summary>
    ''' Escape is handled both here and on the grid so it cancels whichever control receives the
    ''' key; both leave ReturnRow equal to StartRow.
    ''' </summary>
    Private Sub frmDG_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then
            ReturnRow = StartRow
            Me.Close()
        End If
    End Sub

    Private Sub DataGrid1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DataGrid1.KeyDown
        If e.KeyCode = Keys.Escape Then
            ReturnRow = StartRow
            Me.Close()
        End If
    End Sub

#End Region

#Region " Control Buttons "

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        ' The row is captured before the current cell is moved, so the value returned is the row
        ' the user was on.
        Dim Row As Integer = DataGrid1.CurrentRowIndex
        Try
            DataGrid1.Update()
            ' Moving the current cell to a neighbouring row (the next one from row 0, otherwise
            ' the previous) makes the grid end any edit in progress on the chosen row. In a
            ' one-row table the move fails and is ignored.
            DataGrid1.CurrentCell = New DataGridCell(Row + IIf(Row = 0, 1, -1), DataGrid1.CurrentCell.ColumnNumber)
        Catch ex As Exception
        End Try
        ReturnRow = Row
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ReturnRow = StartRow
        Me.Close()
    End Sub

    ''' <summary>
    ''' Hover swaps to the second image of each pair and MouseLeave restores the first, matching the
    ''' images set in Load.
    ''' </summary>
    Private Sub btnOk_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.MouseEnter
        btnOk.Image = StringImage(gifO1)
    End Sub

    Private Sub btnOk_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.MouseLeave
        btnOk.Image = StringImage(gifO0)
    End Sub

    Private Sub btnCancel_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.MouseEnter
        btnCancel.Image = StringImage(gifC1)
    End Sub

    Private Sub btnCancel_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.MouseLeave
        btnCancel.Image = StringImage(gifC0)
    End Sub

#End Region

#Region " String To Image "

    'Convert String to Image
    Private Function StringImage(ByVal ImgStr As String) As Image
        ' Each character of the string is encoded to bytes with the system default ANSI encoding,
        ' and the bytes are decoded as an image from an in-memory stream; a new Image is created
        ' on every call.
        Dim imageBytes() As Byte
        imageBytes = System.Text.Encoding.Default.GetBytes(ImgStr.ToCharArray)
        StringImage = Image.FromStream(New System.IO.MemoryStream(imageBytes))
    End Function

#End Region
End Class
