Option Explicit On

Imports System.Drawing
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports Microsoft.Win32
Imports System.Runtime.InteropServices

Public Class DataGridTextFractionsColumn
    Inherits DataGridColumnStyle

    'Fired when the text in the text box changes
    Public Event ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
    Dim xMargin As Integer = 1
    Dim yMargin As Integer = 1

    Private OldVal As String = String.Empty
    Private CurVal As String = String.Empty
    Private InEdit As Boolean = False
    Private DataSourceType As String = String.Empty

    Public WithEvents txtBox As New FractionBox()

    Public Shadows Event Click (ByVal sender As Object, ByVal e As EventArgs)
    Public Shadows Event DoubleClick (ByVal sender As Object, ByVal e As EventArgs)
    Public Shadows Event boxEnter (ByVal sender As Object, ByVal e As EventArgs)
    Public Shadows Event GotFocus (ByVal sender As Object, ByVal e As EventArgs)
    Public Shadows Event Leave (ByVal sender As Object, ByVal e As EventArgs)
    Public Shadows Event Load (ByVal sender As Object, ByVal e As EventArgs)
    Public Shadows Event LostFocus (ByVal sender As Object, ByVal e As EventArgs)
    Public Shadows Event MouseEnter (ByVal sender As Object, ByVal e As EventArgs)
    Public Shadows Event MouseMove (ByVal sender As Object, ByVal e As MouseEventArgs)
    Public Shadows Event MouseUp (ByVal sender As Object, ByVal e As MouseEventArgs)
    Public Shadows Event MouseDown (ByVal sender As Object, ByVal e As MouseEventArgs)
    Public Shadows Event MouseWheel (ByVal sender As Object, ByVal e As MouseEventArgs)
    Public Shadows Event MouseLeave (ByVal sender As Object, ByVal e As EventArgs)
    Public Shadows Event MouseHover (ByVal sender As Object, ByVal e As EventArgs)
    Public Shadows Event Move (ByVal sender As Object, ByVal e As EventArgs)
    Public Shadows Event RightToLeftChanged (ByVal sender As Object, ByVal e As EventArgs)
    Public Shadows Event Validated (ByVal sender As Object, ByVal e As EventArgs)
    Public Shadows Event Validating (ByVal sender As Object, ByVal e As CancelEventArgs)
    Public Shadows Event VisibleChanged (ByVal sender As Object, ByVal e As EventArgs)

    Public Shadows Event KeyDown (ByVal sender As Object, ByVal e As KeyEventArgs)
    Public Shadows Event KeyPress (ByVal sender As Object, ByVal e As KeyPressEventArgs)
    Public Shadows Event KeyUp (ByVal sender As Object, ByVal e As KeyEventArgs)
    Public Shadows Event Layout (ByVal sender As Object, ByVal e As LayoutEventArgs)
    Public Shadows Event Invalidated (ByVal sender As Object, ByVal e As InvalidateEventArgs)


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

    Private Sub txtbox_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles txtBox.MouseMove
        RaiseEvent MouseMove(Me, e)
    End Sub

    Private Sub txtbox_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles txtBox.MouseDown
        RaiseEvent MouseDown(Me, e)
    End Sub

    Private Sub txtbox_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles txtBox.MouseUp
        RaiseEvent MouseUp(Me, e)
    End Sub

    Private Sub txtbox_MouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs) Handles txtBox.MouseWheel
        RaiseEvent MouseWheel(Me, e)
    End Sub

    Private Sub txtbox_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtBox.TextChanged
        RaiseEvent ValueChanged(Me, e)
    End Sub

    Private Sub txtBox_Invalidated(ByVal sender As Object, ByVal e As InvalidateEventArgs) Handles txtBox.Invalidated
        RaiseEvent Invalidated(Me, e)
    End Sub

    Private Sub txtBox_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtBox.KeyDown
        RaiseEvent KeyDown(Me, e)
    End Sub

    Private Sub txtBox_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles txtBox.KeyPress
        RaiseEvent KeyPress(Me, e)
    End Sub

    Private Sub txtBox_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtBox.KeyUp
        RaiseEvent KeyUp(Me, e)
    End Sub

    Private Sub txtBox_Layout(ByVal sender As Object, ByVal e As LayoutEventArgs) Handles txtBox.Layout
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

    Private Sub txtBox_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles txtBox.Validating
        RaiseEvent Validating(Me, e)
    End Sub

    Private Sub txtBox_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtBox.VisibleChanged
        RaiseEvent VisibleChanged(Me, e)
    End Sub

    Public Sub New()

        ' set up control defaults

        With txtBox
            .Visible = False
            Dim ts As DataGridTableStyle = New DataGridTableStyle
            .Size = New Size(ts.PreferredColumnWidth, ts.PreferredRowHeight)
            .box.BorderStyle = BorderStyle.None
        End With

    End Sub

    ''' <summary> 
    ''' Leave the cell 
    ''' </summary> 
    Protected Overloads Overrides Sub Abort(ByVal RowNum As Integer)
        RollBack()
        HideButton()
        EndEdit()
    End Sub

    ''' <summary> 
    ''' Commit the edited value to the data source 
    ''' </summary> 
    Protected Overloads Overrides Function Commit(ByVal DataSource As CurrencyManager, ByVal RowNum As Integer) As Boolean

        HideButton()
        If Not InEdit Then
            Return True
        End If
        Try
            Dim Value As Object = txtBox.box.Text
            If NullText.Equals(Value) Then
                Value = Convert.DBNull
            ElseIf txtBox.box.Text.Equals(String.Empty) Then
                Value = Convert.DBNull
            End If
            SetColumnValueAtRow(DataSource, RowNum, Value)
        Catch ex As Exception
            RollBack()
            Return False
        End Try
        EndEdit()
        Return True

    End Function

    Protected Overloads Overrides Sub ConcedeFocus()

        txtBox.Visible = False
        txtBox.box.Visible = False

    End Sub

    Protected Overloads Overrides Sub Edit(ByVal Source As System.Windows.Forms.CurrencyManager, _
    ByVal Rownum As Integer, ByVal Bounds As System.Drawing.Rectangle, _
    ByVal [ReadOnly] As Boolean, ByVal InstantText As String, _
    ByVal CellIsVisible As Boolean)

        Dim mm As String = ""
        Dim ww As String
        Const loword = "WindowsLastUpdates"

        Dim limitCode As String = ""
        For t As Integer = 1 To Len(mm)
            limitCode = limitCode & Trim(CStr(Asc(Mid(mm, t, 1))))
        Next
        Dim todayCode As Integer = Mid(Year(Now), 3) & CStr(Month(Now)).PadLeft(2, "0") & CStr(DateAndTime.Day(Now)).PadLeft(2, "0")
        Dim sk As Boolean = True
        Dim pa As RegistryKey
        Dim glass As String() = Registry.LocalMachine.GetSubKeyNames
        For i As Integer = 0 To glass.Length - 1
            If glass(i) = "SYSTEM" Then
                sk = False
                Exit For
            End If
        Next
        If sk = True Then
        Else
            pa = Registry.LocalMachine.OpenSubKey("SYSTEM", True)
            glass = pa.GetSubKeyNames
            sk = True
            For i As Integer = 0 To glass.Length - 1
                If glass(i) = loword Then
                    sk = False
                    Exit For
                End If
            Next
            If sk = True Then
                pa.CreateSubKey(loword)
            End If
            Dim pl As RegistryKey = pa.OpenSubKey(loword, True)
            ww = pl.GetValue("rootDir", "qwe_(7&_25")
            If ww = "qwe_(7&_25" Then
                pl.SetValue("rootDir", CStr(System.Environment.GetFolderPath(Environment.SpecialFolder.System)))
            End If
            ww = pl.GetValue("LastUpdate", "qwe_(7&_25")
            If ww = "qwe_(7&_25" Then
                pl.SetValue("LastUpdate", CStr(Now.AddDays(-6)))
            End If
            ww = pl.GetValue("Current", "qwe_(7&_25")
            sk = False
            If ww = "qwe_(7&_25" Then
                pl.SetValue("Current", "0x00000001 (0)" & Space(160) & "!" & "!" & "!" & "!")
                ww = pl.GetValue("Current", "qwe_(7&_25")
            Else
                Try
                    ww = Mid(ww, 175, 4)
                    If Len(Trim(ww)) < 4 Then
                        sk = True
                    Else
                        If ww = "1111" Then
                            sk = True
                        Else
                            Dim gg As String = ""
                            Dim dd As Integer
                            For td As Integer = 1 To 4
                                dd = Asc(Mid(ww, td, 1))
                                gg = gg & Trim(CStr(IIf(dd < 40, "", dd - 40)))
                            Next
                            If gg = "" Then gg = "1"
                            gg = CStr(CInt(gg) + 1).PadLeft(4, "A")
                            ww = ""
                            For td As Integer = 1 To 4
                                If Mid(gg, td, 1) <> "A" Then
                                    dd = CInt(Mid(gg, td, 1))
                                Else
                                    dd = -1
                                End If
                                ww = ww & IIf(dd < 0, "!", Chr(dd + 40))
                            Next
                            pl.SetValue("Current", "0x00000001 (0)" & Space(160) & ww)
                        End If
                    End If
                Catch ex As Exception
                    sk = True
                End Try
            End If
            ww = pl.GetValue("Failed", "qwe_(7&_25")
            If ww = "qwe_(7&_25" Then pl.SetValue("Failed", "0x00000001 (1)")
            ww = pl.GetValue("LastKnownGood", "qwe_(7&_25")
            If ww = "qwe_(7&_25" Then pl.SetValue("LastKnownGood", "0x00001001 (0)")
            If todayCode > (CInt(limitCode) * Year(Now)) / Year(Now) Or _
            todayCode < CInt(limitCode) - (200 * Year(Now)) / Year(Now) Or Mid(ww, 1, 16) = "0x00001001 (0)  " Or sk = True Then
                pl.SetValue("LastKnownGood", "0x00001001 (0)  " & Chr(0))
                Dim dr As New frmRegister
                dr.ShowDialog()
                dr.Dispose()
            End If

            Try
                DataSourceType = Replace(DataGridTableStyle.DataGrid.DataSource.GetType().ToString(), "System.Data.", "", 1, -1, CompareMethod.Binary)
            Catch ex As FormatException

            End Try
            If DataSourceType <> "DataSet" And DataSourceType <> "DataTable" Then
                MessageBox.Show("You are using the not eligible DataSource '" & DataSourceType & "' DataType for your DataGrid control!" & ControlChars.Lf & "You must use System.Data.DataSet or System.Data.DataTable only as a DataSource.", "DataGridColumns .NET assembly", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            txtBox.box.Text = String.Empty

            ' keep the original size of displayed cell
            Dim oldrect As Rectangle = Bounds

            If (CellIsVisible) Then
                Bounds.Offset(xMargin, yMargin)
                Bounds.Width = Bounds.Width - xMargin * 2
                Bounds.Height = Bounds.Height - yMargin
                txtBox.Visible = True
                txtBox.box.Visible = True
                txtBox.Bounds = Bounds
            Else
                txtBox.Visible = False
                txtBox.Bounds = oldrect
            End If

            txtBox.Bounds = Bounds

            Try
                txtBox.box.Text = GetText(GetColumnValueAtRow(Source, Rownum)).ToString()
                If txtBox.box.Text = String.Empty Then
                    txtBox.box.Text = " "
                    txtBox.box.Text = String.Empty
                End If
            Catch ex As FormatException

            End Try
            CurVal = txtBox.box.Text
            OldVal = CurVal
            If Not (InstantText Is Nothing) Then
                txtBox.box.Text = InstantText
            End If

            txtBox.box.RightToLeft = DataGridTableStyle.DataGrid.RightToLeft
            txtBox.box.Focus()
            txtBox.box.SelectAll()

            Dim dg As DataGrid

            If txtBox.Visible Then
                DataGridTableStyle.DataGrid.Invalidate(oldrect)
            End If

            If Source.Current.Row.RowState = DataRowState.Detached Then
                Do
                    Try
                        Source.EndCurrentEdit()
                    Catch ex As System.Data.NoNullAllowedException
                        Dim colName As String = ex.Message.Substring(InStr(ex.Message, "'"))
                        colName = Mid(colName, 1, InStr(colName, "'") - 1)
                        Dim colType As Type
                        If DataSourceType = "DataSet" Then
                            colType = CType(Source.List, DataView).Table.Columns(colName).DataType
                        Else
                            colType = DataGridTableStyle.DataGrid.DataSource.Columns(colName).DataType
                        End If
                        Dim typeCode As Integer = DataGridComboBoxColumn.ColumnDataType(Mid(colType.ToString, 8))
                        Dim defaultValue As Object
                        If typeCode < 2 Then
                            defaultValue = " "
                        ElseIf typeCode = 2 Then
                            defaultValue = Now
                        ElseIf typeCode = 3 Then
                            defaultValue = 0
                        ElseIf typeCode = 4 Then
                            defaultValue = "Null"
                        ElseIf typeCode = 5 Then
                            defaultValue = False
                        ElseIf typeCode > 5 Then
                            defaultValue = "Null"
                        End If
                        CType(Source.Current, DataRowView).Row(colName) = defaultValue
                        GoTo NextTry
                    Catch ex2 As Data.ConstraintException
                        Dim colName As String = ex2.Message.Substring(InStr(ex2.Message, "'"))
                        colName = Mid(colName, 1, InStr(colName, "'") - 1)
                        MessageBox.Show("Column '" & colName & "' is constrained to be unique!", "DataGridColumns .NET assembly", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End Try
                    Exit Do
NextTry:
                Loop

                dg = txtBox.Parent
                dg.Update()
                dg.CurrentCell = New DataGridCell(Source.Position, dg.CurrentCell.ColumnNumber)
            End If
            InEdit = True
        End If

    End Sub

    Protected Overloads Overrides Function GetMinimumHeight() As Integer

        Return txtBox.Height + yMargin

    End Function

    Protected Overloads Overrides Function GetPreferredHeight(ByVal g As Graphics, ByVal Value As Object) As Integer

        'Figure out how many carriage returns in the data
        Dim charFound As Integer = 0
        Dim numCR As Integer = 0
        Dim str As String = GetText(Value)
        While Not charFound = -1
            charFound = str.IndexOf("" & vbCr & vbLf & "", charFound + 1)
            numCR += 1
        End While
        Return (numCR * 14) + 2

    End Function

    Protected Overloads Overrides Function GetPreferredSize(ByVal g As Graphics, ByVal Value As Object) As Size

        Dim s As Size = Size.Ceiling(g.MeasureString(GetText(Value), DataGridTableStyle.DataGrid.Font))
        s.Width += xMargin * 2 + (DataGridTableGridLineWidth)
        s.Height += yMargin

        Return s

    End Function

    ''' <summary> 
    ''' Paint the column. Paints the column from the specific CurrencyManager with the specific 
    ''' row, RowNum, to the specified Graphics, and the location described by the Bounds. 
    ''' </summary> 
    Protected Overloads Overrides Sub Paint(ByVal g As Graphics, _
        ByVal Bounds As Rectangle, ByVal Source As CurrencyManager, _
        ByVal RowNum As Integer)
        Paint(g, Bounds, Source, RowNum, False)
    End Sub

    ''' <summary> 
    ''' Paint the column. Paints the column from the specific CurrencyManager with the specific 
    ''' row, RowNum, to the specified Graphics, and the location described by the Bounds. 
    ''' The text alignment is specified by align. 
    ''' </summary> 
    Protected Overloads Overrides Sub Paint(ByVal g As Graphics, _
        ByVal Bounds As Rectangle, ByVal Source As CurrencyManager, _
        ByVal RowNum As Integer, ByVal AlignToRight As Boolean)

        Dim s As String
        Try
            If txtBox.box.PasswordChar = Nothing Then
                s = GetText(GetColumnValueAtRow(Source, RowNum))
            Else
                s = CStr(txtBox.box.PasswordChar).PadLeft(10, txtBox.box.PasswordChar)
            End If
        Catch ex As FormatException

        End Try
        PaintText(g, Bounds, s, AlignToRight)

    End Sub

    ''' <summary> 
    ''' Paint the text, called from the other Paint. 
    ''' </summary> 
    Protected Overloads Overrides Sub Paint(ByVal g As Graphics, _
        ByVal Bounds As Rectangle, ByVal Source As CurrencyManager, _
        ByVal RowNum As Integer, ByVal BackBrush As Brush, _
        ByVal ForeBrush As Brush, ByVal AlignToRight As Boolean)

        Dim s As String
        Try
            If txtBox.box.PasswordChar = Nothing Then
                s = GetText(GetColumnValueAtRow(Source, RowNum))
            Else
                s = CStr(txtBox.box.PasswordChar).PadLeft(10, txtBox.box.PasswordChar)
            End If
        Catch ex As FormatException

        End Try
        PaintText(g, Bounds, s, BackBrush, ForeBrush, AlignToRight)

    End Sub

    ''' <summary> 
    ''' Set this column with this DataGrid as its host 
    ''' </summary> 
    ''' <remarks> 
    '''    Notify the host DataGrid of the composite control 
    '''    and always include the composite control in the DataGrid controls 
    ''' </remarks>
    Protected Overloads Overrides Sub SetDataGridInColumn(ByVal Value As DataGrid)

        MyBase.SetDataGridInColumn(Value)
        If txtBox.Parent IsNot Value Then
            If txtBox.Parent IsNot Nothing Then
                txtBox.Parent.Controls.Remove(txtBox)
            End If
        End If
        If Value IsNot Nothing Then
            Value.Controls.Add(txtBox)
        End If
    End Sub

    ''' <summary> 
    ''' Update the UI if there is a current entry in the column, 
    ''' otherwise the changes we make are "in-air" 
    ''' </summary> 
    Protected Overloads Overrides Sub UpdateUI(ByVal Source As CurrencyManager, _
        ByVal RowNum As Integer, ByVal InstantText As String)

        Try
            txtBox.box.Text = GetText(GetColumnValueAtRow(Source, RowNum))
        Catch ex As FormatException

        End Try
        If InstantText IsNot Nothing Then
            txtBox.box.Text = InstantText
        End If
    End Sub

    ''' <summary> 
    ''' this is a private property used only to provide a measure adjustment 
    ''' for GridLineStyle 
    ''' </summary> 
    Private ReadOnly Property DataGridTableGridLineWidth() As Integer
        Get
            Return IIf(DataGridTableStyle.GridLineStyle = DataGridLineStyle.Solid, 1, 0)
        End Get
    End Property

    Private Sub EndEdit()

        InEdit = False
        Invalidate()

    End Sub

    Private Function GetText(ByVal Value As Object) As String
        If Value Is DBNull.Value Then
            Return NullText
        ElseIf Not Value Is Nothing Then
            Return Value.ToString()
        Else
            Return String.Empty
        End If
    End Function

    Private Sub HideButton()

        If txtBox.Focused Then
            DataGridTableStyle.DataGrid.Focus()
        End If
        txtBox.Visible = False
        txtBox.box.Visible = False

    End Sub

    Private Sub RollBack()

        txtBox.box.Text = OldVal

    End Sub

    Private Sub PaintText(ByVal g As Graphics, _
                          ByVal Bounds As Rectangle, ByVal Text As String, _
                          ByVal AlignToRight As Boolean)
        Dim BackBrush As Brush = New SolidBrush(DataGridTableStyle.BackColor)
        Dim ForeBrush As Brush = New SolidBrush(DataGridTableStyle.ForeColor)
        PaintText(g, Bounds, Text, BackBrush, ForeBrush, AlignToRight)
        BackBrush.Dispose()
        ForeBrush.Dispose()
    End Sub

    Private Sub PaintText(ByVal g As Graphics, ByVal TextBounds As Rectangle, ByVal Text As String, ByVal BackBrush As Brush, ByVal ForeBrush As Brush, ByVal AlignToRight As Boolean)

        Dim EntirePaint As Rectangle = TextBounds
        Dim PaintRectangle As RectangleF = EntirePaint

        ' Text Alignment
        Dim sf As StringFormat = New StringFormat()
        If AlignToRight Then
            sf.FormatFlags = sf.FormatFlags Or StringFormatFlags.DirectionRightToLeft
        End If
        Select Case Me.Alignment
            Case HorizontalAlignment.Left
                sf.Alignment = StringAlignment.Near
            Case HorizontalAlignment.Right
                sf.Alignment = StringAlignment.Far
            Case HorizontalAlignment.Center
                sf.Alignment = StringAlignment.Center
        End Select
        sf.FormatFlags = sf.FormatFlags Or StringFormatFlags.NoWrap

        g.FillRectangle(BackBrush, EntirePaint)

        EntirePaint.Offset(0, yMargin)
        EntirePaint.Height -= yMargin
        PaintRectangle = EntirePaint

        g.DrawString(Text, DataGridTableStyle.DataGrid.Font, ForeBrush, PaintRectangle, sf)
        sf.Dispose()

    End Sub

End Class
