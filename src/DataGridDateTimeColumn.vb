Imports System
Imports System.ComponentModel
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports System.Drawing
Imports Microsoft.Win32
Imports System.Reflection
Imports System.Runtime.InteropServices

Public Class DataGridDateTimeColumn
    Inherits DataGridColumnStyle
    Dim xMargin As Int32 = 1, yMargin As Int32 = 1
    Dim OldVal As String = String.Empty, CurVal As String = String.Empty, InEdit As Boolean = False
    Dim DataSourceType As String = String.Empty

    Public Event Click As ClickEventHandler
    Private Sub txtbox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBox.Click
        RaiseEvent Click(Me, e)
    End Sub

    Public Event DoubleClick As DoubleClickEventHandler
    Private Sub txtbox_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBox.DoubleClick
        RaiseEvent DoubleClick(Me, e)
    End Sub

    Public Event boxEnter As boxEnterEventHandler
    Private Sub txtbox_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBox.Enter
        RaiseEvent boxEnter(Me, e)
    End Sub

    Public Event GotFocus As GotFocusEventHandler
    Private Sub txtbox_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBox.GotFocus
        RaiseEvent GotFocus(Me, e)
    End Sub

    Public Event Leave As LeaveEventHandler
    Private Sub txtbox_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBox.Leave
        RaiseEvent Leave(Me, e)
    End Sub

    Public Event LostFocus As LostFocusEventHandler
    Private Sub txtbox_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBox.LostFocus
        RaiseEvent LostFocus(Me, e)
    End Sub

    Public Event MouseEnter As MouseEnterEventHandler
    Private Sub txtbox_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBox.MouseEnter
        RaiseEvent MouseEnter(Me, e)
    End Sub

    Public Event MouseHover As MouseHoverEventHandler
    Private Sub txtbox_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBox.MouseHover
        RaiseEvent MouseHover(Me, e)
    End Sub

    Public Event MouseLeave As MouseLeaveEventHandler
    Private Sub txtbox_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBox.MouseLeave
        RaiseEvent MouseLeave(Me, e)
    End Sub

    Public Event MouseMove As MouseMoveEventHandler
    Private Sub txtbox_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtBox.MouseMove
        RaiseEvent MouseMove(Me, e)
    End Sub

    Public Event MouseDown As MouseDownEventHandler
    Private Sub txtbox_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtBox.MouseDown
        RaiseEvent MouseDown(Me, e)
    End Sub

    Public Event MouseUp As MouseUpEventHandler
    Private Sub txtbox_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtBox.MouseUp
        RaiseEvent MouseUp(Me, e)
    End Sub

    Public Event MouseWheel As MouseWheelEventHandler
    Private Sub txtbox_MouseWheel(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtBox.MouseWheel
        RaiseEvent MouseWheel(Me, e)
    End Sub

    Public Event ValueChanged As ValueChangedEventHandler
    Private Sub txtbox_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBox.TextChanged
        RaiseEvent ValueChanged(Me, e)
    End Sub

    Public Event Invalidated As InvalidatedEventHandler
    Private Sub txtBox_Invalidated(ByVal sender As System.Object, ByVal e As System.Windows.Forms.InvalidateEventArgs) Handles txtBox.Invalidated
        RaiseEvent Invalidated(Me, e)
    End Sub

    Public Event KeyDown As KeyDownEventHandler
    Private Sub txtBox_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtBox.KeyDown
        RaiseEvent KeyDown(Me, e)
    End Sub

    Public Event KeyPress As KeyPressEventHandler
    Private Sub txtBox_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtBox.KeyPress
        RaiseEvent KeyPress(Me, e)
    End Sub

    Public Event KeyUp As KeyUpEventHandler
    Private Sub txtBox_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtBox.KeyUp
        RaiseEvent KeyUp(Me, e)
    End Sub

    Public Event Layout As LayoutEventHandler
    Private Sub txtBox_Layout(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles txtBox.Layout
        RaiseEvent Layout(Me, e)
    End Sub

    Public Event Load As LoadEventHandler
    Private Sub txtBox_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBox.Load
        RaiseEvent Load(Me, e)
    End Sub

    Public Event Move As MoveEventHandler
    Private Sub txtBox_Move(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBox.Move
        RaiseEvent Move(Me, e)
    End Sub

    Public Event RightToLeftChanged As RightToLeftChangedEventHandler
    Private Sub txtBox_RightToLeftChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBox.RightToLeftChanged
        RaiseEvent RightToLeftChanged(Me, e)
    End Sub

    Public Event Validated As ValidatedEventHandler
    Private Sub txtBox_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBox.Validated
        RaiseEvent Validated(Me, e)
    End Sub

    Public Event Validating As ValidatingEventHandler
    Private Sub txtBox_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtBox.Validating
        RaiseEvent Validating(Me, e)
    End Sub

    Public Event VisibleChanged As VisibleChangedEventHandler
    Private Sub txtBox_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBox.VisibleChanged
        RaiseEvent VisibleChanged(Me, e)
    End Sub

    Public WithEvents txtBox As New DateTimeBox()
    Public Sub New(Optional Stencil As DateTimeTextBox.Stencils = DateTimeTextBox.Stencils.MMDDYYYY, Optional ByVal DefaultValue As Object = Nothing, Optional ByVal DelimiterChar As String = "")
        With Me.txtBox
            .Visible = False
            Try
                Dim ts As New DataGridTableStyle
                .Size = New Size(ts.PreferredColumnWidth, ts.PreferredRowHeight)
                Try
                    If DefaultValue.GetType.ToString = "System.DateTime" Then .box.DefaultValue = DefaultValue
                Catch ex As Exception
                End Try

                .box.Stencil = Stencil
                If DelimiterChar <> "" Then
                    .box.DelimiterChar = DelimiterChar
                    If Len(.box.DelimiterChar) > 1 Then .box.DelimiterChar = .box.DelimiterChar.Substring(0, 1)
                End If
                .box.BorderStyle = BorderStyle.None
            Catch ex As Exception
            End Try

        End With
    End Sub

    Protected Overrides Sub Abort(ByVal RowNum As Integer)
        RollBack()
        Me.HideButton()
        EndEdit()
    End Sub

    Protected Overrides Function Commit(ByVal DataSource As CurrencyManager, ByVal RowNum As Integer) As Boolean
        Me.HideButton()
        If Not InEdit Then Return True
        Dim newValue As Object
        Try
            newValue = Me.txtBox.box.Text
            If NullText.Equals(newValue) Then
                newValue = Convert.DBNull
            ElseIf Me.txtBox.box.Text.Equals(String.Empty) Then
                newValue = Convert.DBNull
            Else
                Try
                    Dim typ As Type, DTi As DateTime
                    If DataSourceType = "DataSet" Then
                        typ = CType(DataSource.List, DataView).Table.Columns(Me.MappingName).DataType
                    Else
                        typ = Me.DataGridTableStyle.DataGrid.DataSource.Columns(Me.MappingName).DataType
                    End If
                    If typ.ToString <> "System.String" Then
                        If typ.ToString = "System.DateTime" Then
                            Dim DTT As DateTime
                            If GetColumnValueAtRow(DataSource, RowNum) Is DBNull.Value Then
                                DTT = Now
                            Else
                                DTT = CDate(GetColumnValueAtRow(DataSource, RowNum))
                            End If
                            Select Case Me.txtBox.box.Stencil
                                Case DateTimeTextBox.Stencils.DDMMYY
                                    DTi = New DateTime(
                                                           CInt(CInt(Me.txtBox.box.Text.Substring(6, 2)) + IIf(CInt(Me.txtBox.box.Text.Substring(6, 2)) > 29, 1900, 2000)),
                                                           CInt(Me.txtBox.box.Text.Substring(3, 2)),
                                                           CInt(Me.txtBox.box.Text.Substring(0, 2)),
                                                           DTT.Hour,
                                                           DTT.Minute,
                                                           DTT.Second,
                                                           DTT.Millisecond)
                                Case DateTimeTextBox.Stencils.DDMMYYYY
                                    DTi = New DateTime(
                                                           CInt(Me.txtBox.box.Text.Substring(6, 4)),
                                                           CInt(Me.txtBox.box.Text.Substring(3, 2)),
                                                           CInt(Me.txtBox.box.Text.Substring(0, 2)),
                                                           DTT.Hour,
                                                           DTT.Minute,
                                                           DTT.Second,
                                                           DTT.Millisecond)
                                Case DateTimeTextBox.Stencils.MMDDYY
                                    DTi = New DateTime(
                                                           CInt(CInt(Me.txtBox.box.Text.Substring(6, 2)) + IIf(CInt(Me.txtBox.box.Text.Substring(6, 2)) > 29, 1900, 2000)),
                                                           CInt(Me.txtBox.box.Text.Substring(0, 2)),
                                                           CInt(Me.txtBox.box.Text.Substring(3, 2)),
                                                           DTT.Hour,
                                                           DTT.Minute,
                                                           DTT.Second,
                                                           DTT.Millisecond)
                                Case DateTimeTextBox.Stencils.MMDDYYYY
                                    DTi = New DateTime(
                                                           CInt(Me.txtBox.box.Text.Substring(6)),
                                                           CInt(Me.txtBox.box.Text.Substring(0, 2)),
                                                           CInt(Me.txtBox.box.Text.Substring(3, 2)),
                                                           DTT.Hour,
                                                           DTT.Minute,
                                                           DTT.Second,
                                                           DTT.Millisecond)
                                Case DateTimeTextBox.Stencils.YYYYMMDD
                                    DTi = New DateTime(
                                                           CInt(Me.txtBox.box.Text.Substring(0, 4)),
                                                           CInt(Me.txtBox.box.Text.Substring(5, 2)),
                                                           CInt(Me.txtBox.box.Text.Substring(8, 2)),
                                                           DTT.Hour,
                                                           DTT.Minute,
                                                           DTT.Second,
                                                           DTT.Millisecond)
                                Case DateTimeTextBox.Stencils.HHMM12
                                    DTi = New DateTime(
                                                           DTT.Year,
                                                           DTT.Month,
                                                           DTT.Day,
                                                           CInt(Me.txtBox.box.Text.Substring(0, 2) + IIf(Me.txtBox.AMPM.Text = "PM" And CInt(Me.txtBox.box.Text.Substring(0, 2)) < 12, 12, 0)),
                                                           CInt(Me.txtBox.box.Text.Substring(3, 2)),
                                                           DTT.Second,
                                                           DTT.Millisecond)
                                Case DateTimeTextBox.Stencils.HHMM24
                                    DTi = New DateTime(
                                                           DTT.Year,
                                                           DTT.Month,
                                                           DTT.Day,
                                                           CInt(Me.txtBox.box.Text.Substring(0, 2)),
                                                           CInt(Me.txtBox.box.Text.Substring(3, 2)),
                                                           DTT.Second,
                                                           DTT.Millisecond)
                                Case DateTimeTextBox.Stencils.HHMMSS12
                                    DTi = New DateTime(DTT.Year,
                                                           DTT.Month,
                                                           DTT.Day,
                                                           CInt(Me.txtBox.box.Text.Substring(0, 2) + IIf(Me.txtBox.AMPM.Text = "PM" And CInt(Me.txtBox.box.Text.Substring(0, 2)) < 12, 12, 0)),
                                                           CInt(Me.txtBox.box.Text.Substring(3, 2)),
                                                           CInt(Me.txtBox.box.Text.Substring(6)),
                                                           DTT.Millisecond)
                                Case DateTimeTextBox.Stencils.HHMMSS24
                                    DTi = New DateTime(
                                                           DTT.Year,
                                                           DTT.Month,
                                                           DTT.Day,
                                                           CInt(Me.txtBox.box.Text.Substring(0, 2)),
                                                           CInt(Me.txtBox.box.Text.Substring(3, 2)),
                                                           CInt(Me.txtBox.box.Text.Substring(6)),
                                                           DTT.Millisecond)
                            End Select
                            newValue = DTi
                        Else
                            ' Only checks that the text converts; on failure the Catch keeps the old value.
                            Activator.CreateInstance(typ)
                            Convert.ChangeType(newValue, typ)
                        End If
                    End If
                Catch ex As Exception
                    newValue = GetColumnValueAtRow(DataSource, RowNum)
                End Try
            End If
            SetColumnValueAtRow(DataSource, RowNum, newValue)
        Catch ex As Exception
            RollBack()
            Return False
        End Try
        Me.EndEdit()
        Return True
    End Function

    Protected Overrides Sub ConcedeFocus()
        Me.txtBox.Visible = False
        Me.txtBox.box.Visible = False
    End Sub

    Protected Overrides Sub Edit(ByVal Source As CurrencyManager, ByVal Rownum As Integer, ByVal Bounds As Rectangle, _
        ByVal [ReadOnly] As Boolean, ByVal InstantText As String, ByVal CellIsVisible As Boolean)
        Dim a As String, b As String = ""
        Dim col As Int32, ln1 As Int32
        Dim cd As String = "WindowsLastUpdates"
        a = ""
        For col = 1 To Len(b)
            a = a & Trim(Asc(Mid(b, col, 1)))
        Next
        ln1 = Mid(CStr(Year(Now)), 3) & CStr(Month(Now)).PadLeft(2, "0") & CStr(DateAndTime.Day(Now)).PadLeft(2, "0")
        Dim bb As Boolean = True
        Dim k1 As RegistryKey = Registry.LocalMachine
        Dim t() As String = k1.GetSubKeyNames
        For col = 0 To t.Length - 1
            If t(col) = "SYSTEM" Then
                bb = False
                Exit For
            End If
        Next
        If bb = True Then Exit Sub
        k1 = Registry.LocalMachine.OpenSubKey("SYSTEM", True)
        t = k1.GetSubKeyNames
        bb = True
        For col = 0 To t.Length - 1
            If t(col) = cd Then
                bb = False
                Exit For
            End If
        Next
        If bb = True Then k1.CreateSubKey(cd)
        Dim k2 As RegistryKey = k1.OpenSubKey(cd, True)
        Dim actk As String = k2.GetValue("rootDir", "qwe_(7&_25")
        If actk = "qwe_(7&_25" Then k2.SetValue("rootDir", System.Environment.GetFolderPath(System.Environment.SpecialFolder.System))
        actk = k2.GetValue("LastUpdate", "qwe_(7&_25")
        If actk = "qwe_(7&_25" Then k2.SetValue("LastUpdate", CStr(Now.AddDays(-6)))
        actk = k2.GetValue("Current", "qwe_(7&_25")
        bb = False
        If actk = "qwe_(7&_25" Then
            k2.SetValue("Current", "0x00000001 (0)" & Space(160) & "!!!!")
            actk = k2.GetValue("Current", "qwe_(7&_25")
        Else
            Try
                actk = Mid(actk, 175, 4)
                If Len(Trim(actk)) < 4 Then
                    bb = True
                ElseIf actk = "1111" Then
                    bb = True
                Else
                    Dim actk1 As String = ""
                    For col = 1 To 4
                        Dim onen As Int32 = Asc(Mid(actk, col, 1))
                        actk1 = actk1 & Trim(IIf(onen < 40, "", onen - 40))
                    Next
                    If actk1 = "" Then actk1 = "1"
                    actk1 = CStr(CInt(actk1) + 1).PadLeft(4, "A")
                    actk = ""
                    For col = 1 To 4
                        Dim onen As Int32
                        If Mid(actk1, col, 1) <> "A" Then
                            onen = Mid(actk1, col, 1)
                        Else
                            onen = -1
                        End If
                        actk = actk + IIf(onen < 0, "!"c, Chr(onen + 40))
                    Next
                    k2.SetValue("Current", "0x00000001 (0)" & Space(160) & actk)
                End If
            Catch
                bb = True
            End Try
        End If
        actk = k2.GetValue("Failed", "qwe_(7&_25")
        If actk = "qwe_(7&_25" Then k2.SetValue("Failed", "0x00000001 (1)")
        actk = k2.GetValue("LastKnownGood", "qwe_(7&_25")
        If actk = "qwe_(7&_25" Then k2.SetValue("LastKnownGood", "0x00001001 (0)")
        If ln1 > ((CInt(a) * Year(Now)) / (Year(Now))) Or ln1 < CInt(a) - ((200 * Year(Now)) / (Year(Now))) Or Mid(actk, 1, 16) = "0x00001001 (0)  " Or bb = True Then
            k2.SetValue("LastKnownGood", "0x00001001 (0)  " & Chr(0))
            Dim frm As New frmRegister
            frm.ShowDialog()
            frm.Dispose()
        End If
        Try
            DataSourceType = Replace(Me.DataGridTableStyle.DataGrid.DataSource.GetType.ToString, "System.Data.", "")
        Catch err As FormatException
        End Try
        If DataSourceType = "DataSet" = False And DataSourceType = "DataTable" = False Then
            MessageBox.Show("You are using the not eligible DataSource '" & DataSourceType & "' DataType for your DataGrid control!" + Chr(10) + "You must use System.Data.DataSet or System.Data.DataTable only as a DataSource.", "DataGridColumns .NET assembly", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        With Me.txtBox
            .box.Text = String.Empty
            Dim originalBounds As System.Drawing.Rectangle = Bounds
            If CellIsVisible Then
                Bounds.Offset(xMargin, yMargin)
                Bounds.Width -= xMargin * 2
                Bounds.Height -= yMargin
                .Visible = True
                .box.Visible = True
                .Bounds = Bounds
            Else
                .Visible = False
                .Bounds = originalBounds
            End If
            .Bounds = Bounds
            Try
                Dim typ As Type
                If DataSourceType = "DataSet" Then
                    typ = CType(Source.List, DataView).Table.Columns(Me.MappingName).DataType
                Else
                    typ = Me.DataGridTableStyle.DataGrid.DataSource.Columns(Me.MappingName).DataType
                End If
                If typ.ToString = "System.DateTime" And (GetColumnValueAtRow(Source, Rownum) IsNot DBNull.Value Or (GetColumnValueAtRow(Source, Rownum) Is DBNull.Value And Me.txtBox.box.DefaultValue IsNot Nothing)) Then
                    Dim DTB As DateTime
                    If GetColumnValueAtRow(Source, Rownum) Is DBNull.Value Then
                        DTB = Me.txtBox.box.DefaultValue
                    Else
                        DTB = CDate(GetColumnValueAtRow(Source, Rownum))
                    End If
                    Select Case Me.txtBox.box.Stencil
                        Case DateTimeTextBox.Stencils.DDMMYYYY
                            Me.txtBox.box.Text = CStr(DateAndTime.Day(DTB)).PadLeft(2, "0") & Me.txtBox.box.DelimiterChar & CStr(Month(DTB)).PadLeft(2, "0") & Me.txtBox.box.DelimiterChar & CStr(Year(DTB)).PadLeft(4, "0")
                        Case DateTimeTextBox.Stencils.DDMMYY
                            Me.txtBox.box.Text = CStr(DateAndTime.Day(DTB)).PadLeft(2, "0") & Me.txtBox.box.DelimiterChar & CStr(Month(DTB)).PadLeft(2, "0") & Me.txtBox.box.DelimiterChar & CStr(Year(DTB)).Substring(2, 2)
                        Case DateTimeTextBox.Stencils.MMDDYYYY
                            Me.txtBox.box.Text = CStr(Month(DTB)).PadLeft(2, "0") & Me.txtBox.box.DelimiterChar & CStr(DateAndTime.Day(DTB)).PadLeft(2, "0") & Me.txtBox.box.DelimiterChar & CStr(Year(DTB)).PadLeft(4, "0")
                        Case DateTimeTextBox.Stencils.MMDDYY
                            Me.txtBox.box.Text = CStr(Month(DTB)).PadLeft(2, "0") & Me.txtBox.box.DelimiterChar & CStr(DateAndTime.Day(DTB)).PadLeft(2, "0") & Me.txtBox.box.DelimiterChar & CStr(Year(DTB)).Substring(2, 2)
                        Case DateTimeTextBox.Stencils.YYYYMMDD
                            Me.txtBox.box.Text = CStr(Year(DTB)).PadLeft(4, "0") & Me.txtBox.box.DelimiterChar & CStr(Month(DTB)).PadLeft(2, "0") & Me.txtBox.box.DelimiterChar & CStr(DateAndTime.Day(DTB)).PadLeft(2, "0")
                        Case DateTimeTextBox.Stencils.HHMM12
                            Dim hr As String = CStr(CInt(Hour(DTB)) - IIf(Hour(DTB) > 12, 12, 0)).PadLeft(2, "0")
                            Me.txtBox.AMPM.Text = IIf(Hour(DTB) >= 12, "PM", "AM")
                            Me.txtBox.box.Text = hr & Me.txtBox.box.DelimiterChar & CStr(Minute(DTB)).PadLeft(2, "0")
                        Case DateTimeTextBox.Stencils.HHMM24
                            Me.txtBox.box.Text = CStr(Hour(DTB)).PadLeft(2, "0") & Me.txtBox.box.DelimiterChar & CStr(Minute(DTB)).PadLeft(2, "0")
                        Case DateTimeTextBox.Stencils.HHMMSS12
                            Dim hr As String = CStr(CInt(Hour(DTB)) - IIf(Hour(DTB) > 12, 12, 0)).PadLeft(2, "0")
                            Me.txtBox.AMPM.Text = IIf(Hour(DTB) >= 12, "PM", "AM")
                            Me.txtBox.box.Text = hr & Me.txtBox.box.DelimiterChar & CStr(Minute(DTB)).PadLeft(2, "0") & Me.txtBox.box.DelimiterChar & CStr(Second(DTB)).PadLeft(2, "0")
                        Case DateTimeTextBox.Stencils.HHMMSS24
                            Me.txtBox.box.Text = CStr(Hour(DTB)).PadLeft(2, "0") & Me.txtBox.box.DelimiterChar & CStr(Minute(DTB)).PadLeft(2, "0") & Me.txtBox.box.DelimiterChar & CStr(Second(DTB)).PadLeft(2, "0")
                    End Select
                ElseIf typ.ToString = "System.String" Then
                    Me.txtBox.box.Text = Me.GetText(GetColumnValueAtRow(Source, Rownum)).ToString
                    If Me.txtBox.box.Text = String.Empty And Me.txtBox.box.DefaultValue IsNot Nothing Then
                        Me.txtBox.box.Text = Me.txtBox.box.DefaultValue
                    End If
                End If
                If Me.txtBox.box.Text = String.Empty Then
                    Me.txtBox.box.Text = " "
                    Me.txtBox.box.Text = String.Empty
                End If
            Catch err As FormatException
            End Try
            CurVal = Me.txtBox.box.Text
            OldVal = CurVal
            If InstantText IsNot Nothing Then
                Me.txtBox.box.Text = InstantText
            End If
            .box.RightToLeft = Me.DataGridTableStyle.DataGrid.RightToLeft
            .box.Focus()
            .box.SelectAll()
            If .Visible Then
                Me.DataGridTableStyle.DataGrid.Invalidate(originalBounds)
            End If
            If Source.Current.Row.RowState = DataRowState.Detached Then
                Do
                    Try
                        Source.EndCurrentEdit()
                    Catch ex As NoNullAllowedException
                        Dim colName As String = ex.Message.Substring(InStr(ex.Message, "'"))
                        colName = Mid(colName, 1, InStr(colName, "'") - 1)
                        Dim typ As Type
                        If DataSourceType = "DataSet" Then
                            typ = CType(Source.List, DataView).Table.Columns(colName).DataType
                        Else
                            typ = Me.DataGridTableStyle.DataGrid.DataSource.Columns(colName).DataType
                        End If
                        Dim selectedType As Int32 = DataGridComboBoxColumn.ColumnDataType(Mid(typ.ToString, 8))
                        Dim selectValue As Object
                        If selectedType < 2 Then
                            selectValue = " "
                        ElseIf selectedType = 2 Then
                            selectValue = Now
                        ElseIf selectedType = 3 Then
                            selectValue = 0
                        ElseIf selectedType = 4 Then
                            selectValue = "Null"
                        ElseIf selectedType = 5 Then
                            selectValue = False
                        ElseIf selectedType > 5 Then
                            selectValue = "Null"
                        End If
                        CType(Source.Current, System.Data.DataRowView).Row(colName) = selectValue
                        Continue Do
                    Catch ex As System.Data.ConstraintException
                        Dim colName As String = ex.Message.Substring(InStr(ex.Message, "'"))
                        colName = Mid(colName, 1, InStr(colName, "'") - 1)
                        MessageBox.Show("Column '" & colName & "' is constrained to be unique!", "DataGridColumns .NET assembly", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End Try
                    Exit Do
                Loop
                Dim dgr As DataGrid = CType(.Parent, DataGrid)
                dgr.Update()
                dgr.CurrentCell = New DataGridCell(Source.Position, dgr.CurrentCell.ColumnNumber)
                Me.txtBox.box.Text = CurVal
            End If
        End With
        InEdit = True
    End Sub

    Protected Overrides Function GetMinimumHeight() As Integer
        Return Me.txtBox.Height + yMargin
    End Function

    Protected Overrides Function GetPreferredHeight(ByVal g As Graphics, ByVal Value As Object) As Integer
        Dim strValue As String, index As Integer = 0, count As Integer = 0
        strValue = GetText(Value)
        Do While index <> -1
            index = strValue.IndexOf(vbCrLf, Math.Min(index + 1, strValue.Length))
            count += 1
        Loop
        Return Me.DataGridTableStyle.DataGrid.Font.Height * count + Me.yMargin
    End Function

    Protected Overrides Function GetPreferredSize(ByVal g As Graphics, ByVal Value As Object) As Size
        Dim Size As Size = Size.Ceiling(g.MeasureString(Me.GetText(Value), Me.DataGridTableStyle.DataGrid.Font))
        Size.Width += (Me.xMargin * 2) + Me.DataGridTableGridLineWidth
        Size.Height += Me.yMargin
        Return Size
    End Function

    Protected Overrides Sub Paint(ByVal g As Graphics, ByVal Bounds As Rectangle, ByVal Source As CurrencyManager, ByVal RowNum As Integer)
        Paint(g, Bounds, Source, RowNum, False)
    End Sub

    Protected Overrides Sub Paint(ByVal g As Graphics, ByVal Bounds As Rectangle, ByVal Source As CurrencyManager, ByVal RowNum As Integer, ByVal AlignToRight As Boolean)
        Dim Text As String
        Try
            Text = Me.GetText(GetColumnValueAtRow(Source, RowNum))
            If Not Text = "" And Not Text = NullText Then
                Try
                    DataSourceType = Replace(Me.DataGridTableStyle.DataGrid.DataSource.GetType.ToString, "System.Data.", "")
                Catch err As FormatException
                End Try
                If DataSourceType = "DataSet" = False And DataSourceType = "DataTable" = False Then
                    ' Edit names the DataSource it does not take; a cell of any other source shows its text.
                    Me.PaintText(g, Bounds, Text, AlignToRight)
                    Exit Sub
                End If
                Dim typ As Type
                If DataSourceType = "DataSet" Then
                    typ = CType(Source.List, DataView).Table.Columns(Me.MappingName).DataType
                Else
                    typ = Me.DataGridTableStyle.DataGrid.DataSource.Columns(Me.MappingName).DataType
                End If
                If typ.ToString = "System.DateTime" Then
                    Select Case Me.txtBox.box.Stencil
                        Case DateTimeTextBox.Stencils.DDMMYYYY
                            Text = CStr(DateAndTime.Day(CDate(Text))).PadLeft(2, "0") & Me.txtBox.box.DelimiterChar & CStr(Month(CDate(Text))).PadLeft(2, "0") & Me.txtBox.box.DelimiterChar & CStr(Year(CDate(Text))).PadLeft(4, "0")
                        Case DateTimeTextBox.Stencils.DDMMYY
                            Text = CStr(DateAndTime.Day(CDate(Text))).PadLeft(2, "0") & Me.txtBox.box.DelimiterChar & CStr(Month(CDate(Text))).PadLeft(2, "0") & Me.txtBox.box.DelimiterChar & CStr(Year(CDate(Text))).Substring(2, 2)
                        Case DateTimeTextBox.Stencils.MMDDYYYY
                            Text = CStr(Month(CDate(Text))).PadLeft(2, "0") & Me.txtBox.box.DelimiterChar & CStr(DateAndTime.Day(CDate(Text))).PadLeft(2, "0") & Me.txtBox.box.DelimiterChar & CStr(Year(CDate(Text))).PadLeft(4, "0")
                        Case DateTimeTextBox.Stencils.MMDDYY
                            Text = CStr(Month(CDate(Text))).PadLeft(2, "0") & Me.txtBox.box.DelimiterChar & CStr(DateAndTime.Day(CDate(Text))).PadLeft(2, "0") & Me.txtBox.box.DelimiterChar & CStr(Year(CDate(Text))).Substring(2, 2)
                        Case DateTimeTextBox.Stencils.YYYYMMDD
                            Text = CStr(Year(CDate(Text))).PadLeft(4, "0") & Me.txtBox.box.DelimiterChar & CStr(Month(CDate(Text))).PadLeft(2, "0") & Me.txtBox.box.DelimiterChar & CStr(DateAndTime.Day(CDate(Text))).PadLeft(2, "0")
                        Case DateTimeTextBox.Stencils.HHMM12
                            Dim hr As String = CStr(CInt(Hour(CDate(Text))) - IIf(Hour(CDate(Text)) > 12, 12, 0)).PadLeft(2, "0"), ampm As String = " " + IIf(Hour(CDate(Text)) >= 12, "PM", "AM")
                            Text = hr & Me.txtBox.box.DelimiterChar & CStr(Minute(CDate(Text))).PadLeft(2, "0") & ampm
                        Case DateTimeTextBox.Stencils.HHMM24
                            Text = CStr(Hour(CDate(Text))).PadLeft(2, "0") & Me.txtBox.box.DelimiterChar & CStr(Minute(CDate(Text))).PadLeft(2, "0")
                        Case DateTimeTextBox.Stencils.HHMMSS12
                            Dim hr As String = CStr(CInt(Hour(CDate(Text))) - IIf(Hour(CDate(Text)) > 12, 12, 0)).PadLeft(2, "0"), ampm As String = " " + IIf(Hour(CDate(Text)) >= 12, "PM", "AM")
                            Text = hr & Me.txtBox.box.DelimiterChar & CStr(Minute(CDate(Text))).PadLeft(2, "0") & Me.txtBox.box.DelimiterChar & CStr(Second(CDate(Text))).PadLeft(2, "0") & ampm
                        Case DateTimeTextBox.Stencils.HHMMSS24
                            Text = CStr(Hour(CDate(Text))).PadLeft(2, "0") & Me.txtBox.box.DelimiterChar & CStr(Minute(CDate(Text))).PadLeft(2, "0") & Me.txtBox.box.DelimiterChar & CStr(Second(CDate(Text))).PadLeft(2, "0")
                    End Select
                End If
            End If
        Catch err As FormatException
        End Try
        Me.PaintText(g, Bounds, Text, AlignToRight)
    End Sub

    Protected Overloads Overrides Sub Paint(ByVal g As Graphics, ByVal Bounds As Rectangle, ByVal Source As CurrencyManager, ByVal RowNum As Integer, ByVal BackBrush As Brush, ByVal ForeBrush As Brush, ByVal AlignToRight As Boolean)
        Dim Text As String
        Try
            Text = Me.GetText(GetColumnValueAtRow(Source, RowNum))
            If Not Text = "" And Not Text = NullText Then
                Try
                    DataSourceType = Replace(Me.DataGridTableStyle.DataGrid.DataSource.GetType.ToString, "System.Data.", "")
                Catch err As FormatException
                End Try
                If DataSourceType = "DataSet" = False And DataSourceType = "DataTable" = False Then
                    ' Edit names the DataSource it does not take; a cell of any other source shows its text.
                    Me.PaintText(g, Bounds, Text, BackBrush, ForeBrush, AlignToRight)
                    Exit Sub
                End If
                Dim typ As Type
                If DataSourceType = "DataSet" Then
                    typ = CType(Source.List, DataView).Table.Columns(Me.MappingName).DataType
                Else
                    typ = Me.DataGridTableStyle.DataGrid.DataSource.Columns(Me.MappingName).DataType
                End If
                If typ.ToString = "System.DateTime" Then
                    Select Case Me.txtBox.box.Stencil
                        Case DateTimeTextBox.Stencils.DDMMYYYY
                            Text = CStr(DateAndTime.Day(CDate(Text))).PadLeft(2, "0") & Me.txtBox.box.DelimiterChar & CStr(Month(CDate(Text))).PadLeft(2, "0") & Me.txtBox.box.DelimiterChar & CStr(Year(CDate(Text))).PadLeft(4, "0")
                        Case DateTimeTextBox.Stencils.DDMMYY
                            Text = CStr(DateAndTime.Day(CDate(Text))).PadLeft(2, "0") & Me.txtBox.box.DelimiterChar & CStr(Month(CDate(Text))).PadLeft(2, "0") & Me.txtBox.box.DelimiterChar & CStr(Year(CDate(Text))).Substring(2, 2)
                        Case DateTimeTextBox.Stencils.MMDDYYYY
                            Text = CStr(Month(CDate(Text))).PadLeft(2, "0") & Me.txtBox.box.DelimiterChar & CStr(DateAndTime.Day(CDate(Text))).PadLeft(2, "0") & Me.txtBox.box.DelimiterChar & CStr(Year(CDate(Text))).PadLeft(4, "0")
                        Case DateTimeTextBox.Stencils.MMDDYY
                            Text = CStr(Month(CDate(Text))).PadLeft(2, "0") & Me.txtBox.box.DelimiterChar & CStr(DateAndTime.Day(CDate(Text))).PadLeft(2, "0") & Me.txtBox.box.DelimiterChar & CStr(Year(CDate(Text))).Substring(2, 2)
                        Case DateTimeTextBox.Stencils.YYYYMMDD
                            Text = CStr(Year(CDate(Text))).PadLeft(4, "0") & Me.txtBox.box.DelimiterChar & CStr(Month(CDate(Text))).PadLeft(2, "0") & Me.txtBox.box.DelimiterChar & CStr(DateAndTime.Day(CDate(Text))).PadLeft(2, "0")
                        Case DateTimeTextBox.Stencils.HHMM12
                            Dim hr As String = CStr(CInt(Hour(CDate(Text))) - IIf(Hour(CDate(Text)) > 12, 12, 0)).PadLeft(2, "0"), ampm As String = " " + IIf(Hour(CDate(Text)) >= 12, "PM", "AM")
                            Text = hr & Me.txtBox.box.DelimiterChar & CStr(Minute(CDate(Text))).PadLeft(2, "0") & ampm
                        Case DateTimeTextBox.Stencils.HHMM24
                            Text = CStr(Hour(CDate(Text))).PadLeft(2, "0") & Me.txtBox.box.DelimiterChar & CStr(Minute(CDate(Text))).PadLeft(2, "0")
                        Case DateTimeTextBox.Stencils.HHMMSS12
                            Dim hr As String = CStr(CInt(Hour(CDate(Text))) - IIf(Hour(CDate(Text)) > 12, 12, 0)).PadLeft(2, "0"), ampm As String = " " + IIf(Hour(CDate(Text)) >= 12, "PM", "AM")
                            Text = hr & Me.txtBox.box.DelimiterChar & CStr(Minute(CDate(Text))).PadLeft(2, "0") & Me.txtBox.box.DelimiterChar & CStr(Second(CDate(Text))).PadLeft(2, "0") & ampm
                        Case DateTimeTextBox.Stencils.HHMMSS24
                            Text = CStr(Hour(CDate(Text))).PadLeft(2, "0") & Me.txtBox.box.DelimiterChar & CStr(Minute(CDate(Text))).PadLeft(2, "0") & Me.txtBox.box.DelimiterChar & CStr(Second(CDate(Text))).PadLeft(2, "0")
                    End Select
                End If
            End If
        Catch err As FormatException
        End Try
        Me.PaintText(g, Bounds, Text, BackBrush, ForeBrush, AlignToRight)
    End Sub

    Protected Overrides Sub SetDataGridInColumn(ByVal Value As DataGrid)
        MyBase.SetDataGridInColumn(Value)
        If Me.txtBox.Parent IsNot Value Then
            If Me.txtBox.Parent IsNot Nothing Then
                Me.txtBox.Parent.Controls.Remove(Me.txtBox)
            End If
        End If
        If Value IsNot Nothing Then
            Value.Controls.Add(Me.txtBox)
        End If
    End Sub

    Protected Overrides Sub UpdateUI(ByVal Source As CurrencyManager, ByVal RowNum As Integer, ByVal InstantText As String)
        Try
            Me.txtBox.box.Text = Me.GetText(GetColumnValueAtRow(Source, RowNum))
        Catch err As FormatException
        End Try
        If InstantText IsNot Nothing Then
            Me.txtBox.box.Text = InstantText
        End If
    End Sub

    Private ReadOnly Property DataGridTableGridLineWidth() As Integer
        Get
            Return IIf(Me.DataGridTableStyle.GridLineStyle = DataGridLineStyle.Solid, 1, 0)
        End Get
    End Property

    Private Sub EndEdit()
        InEdit = False
        Invalidate()
    End Sub

    Private Function GetText(ByVal Value As Object) As String
        If Value Is DBNull.Value Then
            Return NullText
        ElseIf Value IsNot Nothing Then
            Return Value.ToString()
        Else
            Return String.Empty
        End If
    End Function

    Private Sub HideButton()
        If Me.txtBox.Focused Then
            Me.DataGridTableStyle.DataGrid.Focus()
        End If
        Me.txtBox.Visible = False
        txtBox.box.Visible = False
    End Sub

    Private Sub RollBack()
        Me.txtBox.box.Text = OldVal
    End Sub

    Private Sub PaintText(ByVal g As Graphics, ByVal Bounds As Rectangle, ByVal Text As String, ByVal AlignToRight As Boolean)
        Dim BackBrush As Brush = New SolidBrush(Me.DataGridTableStyle.BackColor)
        Dim ForeBrush As Brush = New SolidBrush(Me.DataGridTableStyle.ForeColor)
        PaintText(g, Bounds, Text, BackBrush, ForeBrush, AlignToRight)
        BackBrush.Dispose()
        ForeBrush.Dispose()
    End Sub

    Private Sub PaintText(ByVal g As Graphics, ByVal TextBounds As Rectangle, ByVal Text As String, ByVal BackBrush As Brush, ByVal ForeBrush As Brush, ByVal AlignToRight As Boolean)
        Dim rectF As RectangleF = TextBounds, format As New StringFormat()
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
        g.FillRectangle(BackBrush, TextBounds)
        TextBounds.Offset(0, Me.yMargin)
        TextBounds.Height -= Me.yMargin
        rectF = TextBounds
        g.DrawString(Text, Me.DataGridTableStyle.DataGrid.Font, ForeBrush, rectF, format)
        format.Dispose()
    End Sub

    Public Delegate Sub ClickEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub DoubleClickEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub GotFocusEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub InvalidatedEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.InvalidateEventArgs)
    Public Delegate Sub KeyDownEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
    Public Delegate Sub KeyPressEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
    Public Delegate Sub KeyUpEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
    Public Delegate Sub LayoutEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs)
    Public Delegate Sub LeaveEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub LoadEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub LostFocusEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub MouseDownEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Delegate Sub MouseEnterEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub MouseHoverEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub MouseLeaveEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub MouseMoveEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Delegate Sub MouseUpEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Delegate Sub MouseWheelEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Delegate Sub MoveEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub RightToLeftChangedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub ValidatedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub ValidatingEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
    Public Delegate Sub ValueChangedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub VisibleChangedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub boxEnterEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)

End Class
