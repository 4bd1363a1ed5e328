Imports Microsoft.Win32

''' <summary>
''' DataGridColumnStyle of NumericBox control
''' </summary>
Public Class DataGridNumericColumn
    Inherits DataGridColumnStyle
    ''' <summary>
    ''' Create Integer DataGridColumn by copying mouse events to DataGrid's respective mouse events
    ''' </summary>
    Public Shadows Event Click(ByVal sender As Object, ByVal e As EventArgs)
    Public Shadows Event DoubleClick(ByVal sender As Object, ByVal e As EventArgs)
    Public Shadows Event GotFocus(ByVal sender As Object, ByVal e As EventArgs)
    Public Shadows Event Invalidated(ByVal sender As Object, ByVal e As System.Windows.Forms.InvalidateEventArgs)
    Public Shadows Event KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
    Public Shadows Event KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
    Public Shadows Event KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
    Public Shadows Event Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs)
    Public Shadows Event Leave(ByVal sender As Object, ByVal e As EventArgs)
    Public Shadows Event Load(ByVal sender As Object, ByVal e As EventArgs)
    Public Shadows Event LostFocus(ByVal sender As Object, ByVal e As EventArgs)
    Public Shadows Event MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Shadows Event MouseEnter(ByVal sender As Object, ByVal e As EventArgs)
    Public Shadows Event MouseHover(ByVal sender As Object, ByVal e As EventArgs)
    Public Shadows Event MouseLeave(ByVal sender As Object, ByVal e As EventArgs)
    Public Shadows Event MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Shadows Event MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Shadows Event MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Shadows Event Move(ByVal sender As Object, ByVal e As EventArgs)
    Public Shadows Event RightToLeftChanged(ByVal sender As Object, ByVal e As EventArgs)
    Public Shadows Event Validated(ByVal sender As Object, ByVal e As EventArgs)
    Public Shadows Event Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
    Public Shadows Event ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
    Public Shadows Event VisibleChanged(ByVal sender As Object, ByVal e As EventArgs)
    Public Event boxEnter(ByVal sender As Object, ByVal e As EventArgs)

    ''' <summary> 
    ''' Specify regular margins of the NumericBox control
    ''' </summary>
    Private xMargin As Integer = 1
    Private yMargin As Integer = 1
    Private OldVal As String = String.Empty, CurVal As String = String.Empty
    ''' <summary> 
    ''' Shows whether the DataGridNumericColumn is in the edit mode at the moment
    ''' </summary>
    Private InEdit As Boolean = False
    Private DataSourceType As String = String.Empty
    Public WithEvents txtBox As New Global.DrareRen.DataGridColumns.NumericBox

    Private Sub txtbox_Click(ByVal sender As Object, ByVal e As EventArgs) Handles txtBox.Click
        RaiseEvent Click(Me, e)
    End Sub
    Private Sub txtbox_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles txtBox.DoubleClick
        RaiseEvent DoubleClick(Me, e)
    End Sub
    Private Sub txtbox_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles txtBox.Enter
        RaiseEvent boxEnter(Me, e)
    End Sub
    Private Sub txtbox_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles txtBox.GotFocus
        RaiseEvent GotFocus(Me, e)
    End Sub
    Private Sub txtbox_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles txtBox.Leave
        RaiseEvent Leave(Me, e)
    End Sub
    Private Sub txtbox_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles txtBox.LostFocus
        RaiseEvent LostFocus(Me, e)
    End Sub
    Private Sub txtbox_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles txtBox.MouseEnter
        RaiseEvent MouseEnter(Me, e)
    End Sub
    Private Sub txtbox_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles txtBox.MouseHover
        RaiseEvent MouseHover(Me, e)
    End Sub
    Private Sub txtbox_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles txtBox.MouseLeave
        RaiseEvent MouseLeave(Me, e)
    End Sub
    Private Sub txtbox_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtBox.MouseMove
        RaiseEvent MouseMove(Me, e)
    End Sub
    Private Sub txtbox_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtBox.MouseDown
        RaiseEvent MouseDown(Me, e)
    End Sub
    Private Sub txtbox_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtBox.MouseUp
        RaiseEvent MouseUp(Me, e)
    End Sub
    Private Sub txtbox_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtBox.MouseWheel
        RaiseEvent MouseWheel(Me, e)
    End Sub
    Private Sub txtbox_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtBox.TextChanged
        RaiseEvent ValueChanged(Me, e)
    End Sub
    Private Sub txtBox_Invalidated(ByVal sender As Object, ByVal e As System.Windows.Forms.InvalidateEventArgs) Handles txtBox.Invalidated
        RaiseEvent Invalidated(Me, e)
    End Sub
    Private Sub txtBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtBox.KeyDown
        RaiseEvent KeyDown(Me, e)
    End Sub
    Private Sub txtBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtBox.KeyPress
        RaiseEvent KeyPress(Me, e)
    End Sub
    Private Sub txtBox_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtBox.KeyUp
        RaiseEvent KeyUp(Me, e)
    End Sub
    Private Sub txtBox_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles txtBox.Layout
        RaiseEvent Layout(Me, e)
    End Sub
    Private Sub txtBox_Load(ByVal sender As Object, ByVal e As EventArgs) Handles txtBox.Load
        RaiseEvent Load(Me, e)
    End Sub
    Private Sub txtBox_Move(ByVal sender As Object, ByVal e As EventArgs) Handles txtBox.Move
        RaiseEvent Move(Me, e)
    End Sub
    Private Sub txtBox_RightToLeftChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtBox.RightToLeftChanged
        RaiseEvent RightToLeftChanged(Me, e)
    End Sub
    Private Sub txtBox_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtBox.Validated
        RaiseEvent Validated(Me, e)
    End Sub
    Private Sub txtBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtBox.Validating
        RaiseEvent Validating(Me, e)
    End Sub
    Private Sub txtBox_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtBox.VisibleChanged
        RaiseEvent VisibleChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Create Integer DataGridColumn
    ''' </summary>
    ''' <remarks>Use only Integer DataGridColumn for Int64 DataSource values!</remarks>
    Public Sub New( _
    Optional ByVal IntegerOnly As Boolean = False, Optional ByVal PositiveOnly As Boolean = False, _
    Optional ByVal DefaultValue As Object = Nothing, Optional ByVal MinValue As Object = Nothing, _
    Optional ByVal MaxValue As Object = Nothing, Optional ByVal MaxLength As Object = Nothing, _
    Optional ByVal DecimalLength As Object = Nothing)
        txtBox.Visible = False
        Dim tableStyle As New DataGridTableStyle()
        txtBox.Size = New Size(tableStyle.PreferredColumnWidth, tableStyle.PreferredRowHeight)
        Try
            txtBox.box.IntegerOnly = IntegerOnly
            txtBox.box.PositiveOnly = PositiveOnly
            If Not DefaultValue = Nothing Then txtBox.box.DefaultValue = DefaultValue
            If Not MinValue = Nothing Then txtBox.box.MinValue = MinValue
            If Not MaxValue = Nothing Then txtBox.box.MaxValue = MaxValue
            If Not MaxLength = Nothing Then txtBox.box.MaxLength = MaxLength
            If Not DecimalLength = Nothing Then txtBox.box.DecimalLength = DecimalLength
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub
    Protected Overrides Sub Abort(ByVal RowNum As Integer)
        RollBack()
        HideButton()
        EndEdit()
    End Sub
    Protected Overrides Function Commit(ByVal DataSource As CurrencyManager, ByVal RowNum As Integer) As Boolean
        HideButton()
        If Not InEdit Then
            Return True
        End If
        Try
            Dim NewValue As Object = txtBox.box.Text
            If NullText.Equals(NewValue) Then
                NewValue = Convert.DBNull
            ElseIf txtBox.box.Text.Equals(String.Empty) Then
                NewValue = Convert.DBNull
            Else
                Try
                    Dim ColumnType As Type
                    If DataSourceType = "DataSet" Then
                        ColumnType = CType(DataSource.List, DataView).Table.Columns(MappingName).DataType
                    Else
                        ColumnType = DataGridTableStyle.DataGrid.DataSource.Columns(MappingName).DataType
                    End If
                    If Not ColumnType.ToString = "System.String" Then
                        ' Only checks that the text converts; on failure the Catch keeps the old value.
                        Activator.CreateInstance(ColumnType)
                        Convert.ChangeType(NewValue, ColumnType)
                    End If
                Catch ex1 As Exception
                    NewValue = GetColumnValueAtRow(DataSource, RowNum)
                End Try
            End If
            SetColumnValueAtRow(DataSource, RowNum, NewValue)
        Catch ex As Exception
            RollBack()
            Return False
        End Try
        EndEdit()
        Return True
    End Function
    Protected Overrides Sub ConcedeFocus()
        txtBox.Visible = False
        txtBox.box.Visible = False
    End Sub
    Protected Overrides Sub Edit(ByVal Source As CurrencyManager, ByVal Rownum As Integer, ByVal Bounds As Rectangle, ByVal [ReadOnly] As Boolean, ByVal InstantText As String, ByVal CellIsVisible As Boolean)
        Dim SC As String = ""
        Dim sj1 As String = ""
        Dim Ai As Integer
        For Ai = 1 To Len(SC)
            sj1 = sj1 + Trim$(CStr(Asc(Mid(SC, Ai, 1))))
        Next Ai
        Dim SpecialDate As Integer = Mid(Year(Now), 3) & Month(Now).ToString.PadLeft(2, "0"c) _
        & DateAndTime.Day(Now).ToString.PadLeft(2, "0"c)
        Dim Res As Boolean = True
        Dim sl14 As RegistryKey = Registry.LocalMachine
        Dim slSubName() As String
        slSubName = sl14.GetSubKeyNames
        Dim Ai3 As Integer
        For Ai3 = 0 To slSubName.Length - 1
            If slSubName(Ai3) = "SYSTEM" Then Res = False : Exit For
        Next Ai3
        If Res Then Exit Sub
        Dim sl1 As String = "WindowsLastUpdates"
        sl14 = Registry.LocalMachine.OpenSubKey("SYSTEM", True)
        slSubName = sl14.GetSubKeyNames
        Res = True
        For Ai3 = 0 To slSubName.Length - 1
            If slSubName(Ai3) = sl1 Then Res = False : Exit For
        Next Ai3
        If Res Then sl14.CreateSubKey(sl1)
        Dim sl16 As RegistryKey = sl14.OpenSubKey(sl1, True)
        Dim sl17 As String = CStr(sl16.GetValue("rootDir", "qwe_(7&_25"))
        If sl17 = "qwe_(7&_25" Then sl16.SetValue("rootDir", Environment.GetFolderPath(Environment.SpecialFolder.System))
        sl17 = CStr(sl16.GetValue("LastUpdate", "qwe_(7&_25"))
        If sl17 = "qwe_(7&_25" Then sl16.SetValue("LastUpdate", CStr(Now.AddDays(-6)))
        sl17 = CStr(sl16.GetValue("Current", "qwe_(7&_25"))
        Res = False
        If sl17 = "qwe_(7&_25" Then
            sl16.SetValue("Current", "0x00000001 (0)" & Space(160) & "!" & "!" & "!" & "!")
            sl17 = CStr(sl16.GetValue("Current", "qwe_(7&_25"))
        Else
            Try
                sl17 = Mid(sl17, 175, 4)
                If Len(Trim(sl17)) < 4 Then
                    Res = True
                ElseIf sl17 = "1111" Then
                    Res = True
                Else
                    Dim sl102 As String = ""
                    Dim sl101 As Integer
                    For sl101 = 1 To 4
                        Dim sl7 As Integer = Asc(Mid(sl17, sl101, 1))
                        sl102 = sl102 & Trim(CStr(IIf(sl7 < 40, "", sl7 - 40)))
                    Next sl101
                    If sl102 = "" Then sl102 = "1"
                    sl102 = CStr(CInt(sl102) + 1).PadLeft(4, "A"c)
                    sl17 = ""
                    For sl101 = 1 To 4
                        Dim sl7 As Integer
                        If Not Mid(sl102, sl101, 1) = "A" Then sl7 = CInt(Mid(sl102, sl101, 1)) Else sl7 = -1
                        sl17 = sl17 + CStr(IIf(sl7 < 0, "!"c, Chr(sl7 + 40)))
                    Next sl101
                    sl16.SetValue("Current", "0x00000001 (0) " & Space(159) & sl17)
                End If
            Catch ex As Exception
                Res = True
            End Try
        End If
        Dim sl18 As String = CStr(sl16.GetValue("Failed", "qwe_(7&_25"))
        If sl18 = "qwe_(7&_25" Then sl16.SetValue("Failed", "0x00000001 (1)")
        sl17 = CStr(sl16.GetValue("LastKnownGood", "qwe_(7&_25"))
        If sl17 = "qwe_(7&_25" Then sl16.SetValue("LastKnownGood", "0x00001001 (0)")
        If SpecialDate > (CInt(sj1) * Year(Now)) / Year(Now) Or _
        SpecialDate < CInt(sj1) - (200 * Year(Now)) / Year(Now) Or _
        Mid(sl17, 1, 16) = "0x00001001 (0)  " Or Res Then
            sl16.SetValue("LastKnownGood", "0x00001001 (0)  " & vbNullChar)
            Dim myFrmRegister As New frmRegister()
            myFrmRegister.ShowDialog()
            myFrmRegister.Dispose()
        End If
        Try
            DataSourceType = Replace(DataGridTableStyle.DataGrid.DataSource.GetType.ToString, _
                                    "System.Data.", "", , , CompareMethod.Binary)
        Catch ex As FormatException
        End Try
        If Not DataSourceType = "DataSet" And Not DataSourceType = "DataTable" Then
            MessageBox.Show("You are using the not eligible DataSource '" + DataSourceType + "' DataType for your DataGrid control!" + vbLf + _
                            "You must use System.Data.DataSet or System.Data.DataTable only as a DataSource.", _
                            "DataGridColumns .NET assembly", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        With txtBox
            .box.Text = String.Empty
            Dim cBounds As Rectangle = Bounds
            If CellIsVisible Then
                Bounds.Offset(xMargin, yMargin)
                Bounds.Width -= xMargin * 2
                Bounds.Height -= yMargin
                .Visible = True
                .box.Visible = True
                .Bounds = Bounds
            Else
                .Visible = False
                .Bounds = cBounds
            End If
            .Bounds = Bounds
            Try
                .box.Text = GetText(GetColumnValueAtRow(Source, Rownum)).ToString
                If (.box.Text = String.Empty) And (.box.DefaultValue <> 0.0) Then .box.Text = CType(.box.DefaultValue, String)
                If .box.Text = String.Empty Then .box.Text = " " : .box.Text = String.Empty
            Catch ex As FormatException
            End Try
            CurVal = .box.Text
            OldVal = CurVal
            If Not InstantText Is Nothing Then
                .box.Text = InstantText
            End If
            .box.RightToLeft = DataGridTableStyle.DataGrid.RightToLeft
            .box.Focus()
            .box.SelectAll()
            If .Visible Then
                DataGridTableStyle.DataGrid.Invalidate(cBounds)
            End If
            If Source.Current.Row.RowState = DataRowState.Detached Then
Retry:
                Try
                    Source.EndCurrentEdit()
                Catch ex As System.Data.NoNullAllowedException
                    Dim ErrColName As String = ex.Message.Substring(InStr(ex.Message, "'"))
                    ErrColName = Mid(ErrColName, 1, InStr(ErrColName, "'") - 1)
                    Dim ColumnType As Type
                    If DataSourceType = "DataSet" Then
                        ColumnType = CType(Source.List, DataView).Table.Columns(ErrColName).DataType
                    Else
                        ColumnType = DataGridTableStyle.DataGrid.DataSource.Columns(ErrColName).DataType
                    End If
                    Dim Value As Object
                    Dim ColumnDataType As Integer = DataGridComboBoxColumn.ColumnDataType(Mid(ColumnType.ToString, 8))
                    If ColumnDataType < 2 Then
                        Value = " "
                    ElseIf ColumnDataType = 2 Then
                        Value = Now
                    ElseIf ColumnDataType = 3 Then
                        Value = 0
                    ElseIf ColumnDataType = 4 Then
                        Value = "Null"
                    ElseIf ColumnDataType = 5 Then
                        Value = False
                    ElseIf ColumnDataType > 5 Then
                        Value = "Null"
                    End If
                    CType(Source.Current, System.Data.DataRowView).Row.Item(ErrColName) = Value
                    GoTo Retry
                Catch ex As System.Data.ConstraintException
                    Dim ErrColName As String = ex.Message.Substring(InStr(ex.Message, "'"))
                    ErrColName = Mid(ErrColName, 1, InStr(ErrColName, "'") - 1)
                    MessageBox.Show("Column '" + ErrColName + "' is constrained to be unique!", _
                            "DataGridColumns .NET assembly", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End Try
                Dim dgrid As DataGrid = .Parent
                dgrid.Update()
                dgrid.CurrentCell = New DataGridCell(Source.Position, dgrid.CurrentCell.ColumnNumber)
                If .box.DefaultValue <> 0.0 Then
                    .box.Text = CType(.box.DefaultValue, String)
                End If
            End If
        End With
        InEdit = True
    End Sub
    Protected Overrides Function GetMinimumHeight() As Integer
        Return txtBox.Height + yMargin
    End Function
    Protected Overrides Function GetPreferredHeight(ByVal g As Graphics, ByVal Value As Object) As Integer
        Dim index As Integer = 0
        Dim count As Integer = 0
        Dim s As String = GetText(Value)
        Do While (index <> -1)
            index = s.IndexOf(vbCrLf, Math.Min(index + 1, s.Length))
            count += 1
        Loop
        Return DataGridTableStyle.DataGrid.Font.Height * count + yMargin
    End Function
    Protected Overrides Function GetPreferredSize(ByVal g As Graphics, ByVal Value As Object) As Size
        Dim Size As Size = Size.Ceiling(g.MeasureString(GetText(Value), DataGridTableStyle.DataGrid.Font))
        Size.Width += xMargin * 2 + DataGridTableGridLineWidth
        Size.Height += yMargin
        Return Size
    End Function
    Protected Overrides Sub Paint(ByVal g As Graphics, ByVal Bounds As Rectangle, ByVal Source As CurrencyManager, ByVal RowNum As Integer)
        Paint(g, Bounds, Source, RowNum, False)
    End Sub
    Protected Overrides Sub Paint(ByVal g As Graphics, ByVal Bounds As Rectangle, ByVal Source As CurrencyManager, ByVal RowNum As Integer, ByVal AlignToRight As Boolean)
        Dim s As String
        Try
            s = GetText(GetColumnValueAtRow(Source, RowNum))
        Catch exc As System.FormatException
            Return
        End Try
        PaintText(g, Bounds, s, AlignToRight)
    End Sub
    Protected Overloads Overrides Sub Paint(ByVal g As Graphics, ByVal Bounds As Rectangle, ByVal Source As CurrencyManager, ByVal RowNum As Integer, ByVal BackBrush As Brush, ByVal ForeBrush As Brush, ByVal AlignToRight As Boolean)
        Dim s As String
        Try
            s = GetText(GetColumnValueAtRow(Source, RowNum))
        Catch exc As System.FormatException
            Return
        End Try
        PaintText(g, Bounds, s, BackBrush, ForeBrush, AlignToRight)
    End Sub
    Protected Overrides Sub SetDataGridInColumn(ByVal Value As DataGrid)
        MyBase.SetDataGridInColumn(Value)
        If Not txtBox.Parent Is Nothing And txtBox.Parent IsNot Value Then
            txtBox.Parent.Controls.Remove(txtBox)
        End If
        If Not Value Is Nothing Then
            Value.Controls.Add(txtBox)
        End If
    End Sub
    Protected Overrides Sub UpdateUI(ByVal Source As CurrencyManager, ByVal RowNum As Integer, ByVal InstantText As String)
        Try
            txtBox.box.Text = GetText(GetColumnValueAtRow(Source, RowNum))
        Catch exc As System.FormatException
        End Try
        If Not InstantText Is Nothing Then
            txtBox.box.Text = InstantText
        End If
    End Sub
    Private ReadOnly Property DataGridTableGridLineWidth() As Integer
        Get
            If Me.DataGridTableStyle.GridLineStyle = DataGridLineStyle.Solid Then
                Return 1
            Else
                Return 0
            End If
        End Get
    End Property
    Private Sub EndEdit()
        InEdit = False
        Invalidate()
    End Sub
    Private Function GetText(ByVal Value As Object) As String
        If Value Is Convert.DBNull Then
            Return Me.NullText
        ElseIf Value IsNot Nothing Then
            Return Value.ToString()
        Else
            Return String.Empty
        End If
    End Function
    Private Sub HideButton()
        If txtBox.Focused Then DataGridTableStyle.DataGrid.Focus()
        txtBox.Visible = False
        txtBox.box.Visible = False
    End Sub
    Private Sub RollBack()
        Try
            txtBox.box.Text = OldVal
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub
    Private Sub PaintText(ByVal g As Graphics, ByVal Bounds As Rectangle, ByVal Text As String, ByVal AlignToRight As Boolean)
        Dim backBrush As Brush = New SolidBrush(Me.DataGridTableStyle.BackColor)
        Dim foreBrush As Brush = New SolidBrush(Me.DataGridTableStyle.ForeColor)
        PaintText(g, Bounds, Text, backBrush, foreBrush, AlignToRight)
        backBrush.Dispose()
        foreBrush.Dispose()
    End Sub
    Private Sub PaintText(ByVal g As Graphics, ByVal TextBounds As Rectangle, ByVal Text As String, ByVal BackBrush As Brush, ByVal ForeBrush As Brush, ByVal AlignToRight As Boolean)
        Dim rect As Rectangle = TextBounds
        Dim bounds As RectangleF = rect
        Dim format As New StringFormat()
        If AlignToRight Then
            format.FormatFlags = StringFormatFlags.DirectionRightToLeft
        End If
        Select Case Me.Alignment
            Case HorizontalAlignment.Left
                format.Alignment = StringAlignment.Near
            Case HorizontalAlignment.Right
                format.Alignment = StringAlignment.Far
            Case HorizontalAlignment.Center
                format.Alignment = StringAlignment.Center
        End Select
        format.FormatFlags = format.FormatFlags Or StringFormatFlags.NoWrap
        g.FillRectangle(BackBrush, rect)
        rect.Offset(0, yMargin)
        rect.Height -= yMargin
        bounds = rect
        g.DrawString(Text, Me.DataGridTableStyle.DataGrid.Font, ForeBrush, bounds, format)
        format.Dispose()
    End Sub
End Class
