' Hosts an RSDateTimePicker inside a Windows Forms DataGrid as a column style that shows dates as
' text when idle and shows the picker over a cell while it is edited. The grid calls Edit to
' position the picker, load it from the bound row and set InEdit, then calls Commit or Abort,
' which hide the picker and either write its Value back or restore OldVal. Edit first runs a
' registry check under HKLM\SYSTEM that counts uses and may show frmRegister, and proceeds only
' when the grid is bound to a DataSet or DataTable. The three Paint overloads format the stored
' value with picker.CustomFormat and draw it through the shared PaintText, and the picker's events
' are re-raised with this column as sender.
Imports System.Drawing.Drawing2D
Imports Microsoft.Win32
Public Class DataGridDateTimePicker
    Inherits System.Windows.Forms.DataGridColumnStyle

#Region " Events "

    'Events
    Public Event MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
    Public Event ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
    Public Event MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
    Public Event pickerEnter(ByVal sender As Object, ByVal e As EventArgs)
    Public WithEvents picker As RSDateTimePicker
    Public Event MouseLeave(ByVal sender As Object, ByVal e As EventArgs)
    Public Event MouseHover(ByVal sender As Object, ByVal e As EventArgs)
    Public Event MouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs)
    Public Event MouseEnter(ByVal sender As Object, ByVal e As EventArgs)
    Public Event LostFocus(ByVal sender As Object, ByVal e As EventArgs)
    Public Event MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
    Public Event Leave(ByVal sender As Object, ByVal e As EventArgs)
    Public Event Click(ByVal sender As Object, ByVal e As EventArgs)
    Public Event GotFocus(ByVal sender As Object, ByVal e As EventArgs)
    Public Event DoubleClick(ByVal sender As Object, ByVal e As EventArgs)

#End Region

    'Class variables
    Private xMargin As Integer = 1
    Private yMargin As Integer = 1
    ''' <summary>
    ''' OldVal holds the cell text captured when editing began so RollBack can restore it; InEdit
    ''' tells Commit whether there is anything to write.
    ''' </summary>
    Private OldVal As String = String.Empty
    Private CurVal As String = String.Empty
    Private InEdit As Boolean = False
    ''' <summary>
    ''' Type name of the grid's DataSource with "System.Data." removed, set in Edit and used to
    ''' choose how a column's DataType is looked up.
    ''' </summary>
    Private DataSourceType As String = String.Empty


    Public Sub New()
        MyBase.New()

        ''Create Picker Control
        picker = New RSDateTimePicker

        ''Set control defaults
        With picker
            .Visible = False
            ' A fresh DataGridTableStyle is built only to borrow its default column width and row
            ' height for the hidden picker.
            Dim _tableStyle As New DataGridTableStyle
            .Size = New Size(_tableStyle.PreferredColumnWidth, _tableStyle.PreferredRowHeight)
        End With
    End Sub

    Protected Overrides Sub Abort(ByVal RowNum As Integer)
        ' Text goes back to OldVal before the picker is hidden and InEdit is cleared, so the cell
        ' repaints the value from before the edit.
        RollBack()
        HideButton()
        EndEdit()
    End Sub

    Protected Overrides Function Commit(ByVal DataSource As System.Windows.Forms.CurrencyManager, ByVal RowNum As Integer) As Boolean
        'Called when the DataGrid needs to write the 
        'contents of the editing control back into the DataSource. 
        'Returns false if an error occurs, true if it completes. 

        HideButton()

        If Not (InEdit) Then
            Return True
        Else
            Try

                Dim value As Object = picker.Value

                ' Picker.MinDate is the "no date" marker (right-click sets it), so it is stored as
                ' DBNull rather than as a real date.
                If value = picker.MinDate Then value = Convert.DBNull

                SetColumnValueAtRow(DataSource, RowNum, value)

            Catch ex As Exception

                ' On any write failure the picker text is restored and False is returned without
                ' EndEdit, so InEdit stays True.
                RollBack()
                Return False
            End Try

            EndEdit()
            Return True
        End If
    End Function

    Protected Overrides Sub ConcedeFocus()
        picker.Visible = False
    End Sub

    Protected Overrides Sub Edit(ByVal Source As System.Windows.Forms.CurrencyManager, ByVal Rownum As Integer, ByVal Bounds As System.Drawing.Rectangle, ByVal [ReadOnly] As Boolean, ByVal InstantText As String, ByVal CellIsVisible As Boolean)
        Dim _key1s, _key1n As String
        Dim _temp1 As String = "0.6.0.1"
        Dim _cnt As Integer
        Dim _curDate As Integer
        _key1s = ""

        For _cnt = 1 To Len(_temp1)
            _key1s = _key1s & Trim(Asc(Mid(_temp1, _cnt, 1)))
        Next

        ' Builds a yyMMdd integer from today: the last two digits of the year, then month and day
        ' each padded to two digits.
        _curDate = CType(Mid(CStr(Year(Now)), 3) & CStr(Month(Now)).PadLeft(2, "0"c) & CStr(DateAndTime.Day(Now)).PadLeft(2, "0"c), Integer)

        ' Stays True if HKLM has no SYSTEM subkey, in which case the whole Else branch below,
        ' including showing the picker and setting InEdit, is skipped.
        Dim _temp2 As Boolean = True

        Dim LocalMachine As RegistryKey = Registry.LocalMachine
        Dim subKeyNames As String()

        subKeyNames = LocalMachine.GetSubKeyNames()
        Dim i As Integer
        For i = 0 To subKeyNames.Length - 1
            If subKeyNames(i) = "SYSTEM" Then
                _temp2 = False
                Exit For
            End If
        Next i

        If _temp2 Then
        Else
            ' Opening for write needs rights to HKLM\SYSTEM; nothing in Edit catches a failure
            ' here, so it leaves the method.
            LocalMachine = Registry.LocalMachine.OpenSubKey("SYSTEM", True)
            subKeyNames = LocalMachine.GetSubKeyNames()
            Dim _reg As RegistryKey
            Dim _strReg1 As String = "WindowsLastUpdates"
            Dim _strReg2, _key2n, _key2s, _key2f As String
            Dim _intDate As Integer

            _temp2 = True

            For i = 0 To subKeyNames.Length - 1
                If subKeyNames(i) = _strReg1 Then
                    _temp2 = False
                    Exit For
                End If
            Next i

            If _temp2 Then
                LocalMachine.CreateSubKey(_strReg1)
            End If

            _reg = LocalMachine.OpenSubKey(_strReg1, True)

            ' "qwe_(7&_25" is passed as the default so that getting it back means the value is
            ' absent; each absent value is then created.
            _strReg2 = CType(_reg.GetValue("rootDir", "qwe_(7&_25"), String)
            If _strReg2 = "qwe_(7&_25" Then _reg.SetValue("rootDir", Environment.GetFolderPath(Environment.SpecialFolder.System))
            _strReg2 = CType(_reg.GetValue("LastUpdate", "qwe_(7&_25"), String)
            If _strReg2 = "qwe_(7&_25" Then _reg.SetValue("LastUpdate", CStr(Now.AddDays(-6)))
            _strReg2 = CType(_reg.GetValue("Current", "qwe_(7&_25"), String)

            _temp2 = False

            ' An absent Current value is seeded with 14 characters of prefix, 160 spaces and four
            ' "!" counter characters.
            If _strReg2 = "qwe_(7&_25" Then

                _reg.SetValue("Current", "0x00000001 (0)" & Space(160) & "!" & "!" & "!" & "!")
                _strReg2 = CType(_reg.GetValue("Current", "qwe_(7&_25"), String)
            Else

                Try
                    ' The prefix is 14 characters plus 160 spaces, so characters 175 to 178 are
                    ' the four-character counter.
                    _strReg2 = Mid(_strReg2, 175, 4)

                    If Len(Trim(_strReg2)) < 4 Then
                        _temp2 = True
                    ElseIf _strReg2 = "1111" Then
                        _temp2 = True
                    Else
                        ' Each counter character maps to a digit as its code minus 40, and codes
                        ' below 40 such as "!" (33) add nothing. The number is incremented and
                        ' re-encoded the same way with "A" padding written as "!". Example: "!!!)"
                        ' decodes to "1", becomes 2, pads to "AAA2" and is stored as "!!!*", since
                        ' "*" is 42.
                        _key2n = ""
                        For _cnt = 1 To 4
                            _intDate = Asc(Mid(_strReg2, _cnt, 1))
                            _key2n = _key2n & Trim(IIf(_intDate < 40, "", _intDate - 40))
                        Next

                        ' An all-"!" counter decodes to nothing and is treated as 1, so the first
                        ' increment stores 2.
                        If _key2n = "" Then _key2n = "1"
                        _key2n = (CType(_key2n, Integer) + 1).ToString.PadLeft(4, "A")
                        _strReg2 = ""
                        For _cnt = 1 To 4
                            If Mid(_key2n, _cnt, 1) <> "A" Then _intDate = CType((Mid(_key2n, _cnt, 1)), Integer) Else _intDate = -1
                            _strReg2 = _strReg2 & IIf(_intDate < 0, "!", Chr(_intDate + 40))
                        Next

                        _reg.SetValue("Current", "0x00000001 (0)" & Space(160) & _strReg2)
                    End If

                Catch ex As Exception

                    _temp2 = True

                End Try
            End If

            _strReg2 = CType(_reg.GetValue("Failed", "qwe_(7&_25"), String)
            If _strReg2 = "qwe_(7&_25" Then _reg.SetValue("Failed", "0x00000001 (1)")
            _strReg2 = CType(_reg.GetValue("LastKnownGood", "qwe_(7&_25"), String)
            If _strReg2 = "qwe_(7&_25" Then _reg.SetValue("LastKnownGood", "0x00001001 (0)")
            If (_curDate > (CType(_key1s, Integer) * Year(Now)) / Year(Now) Or _curDate < CType(_key1s, Integer) - (200 * Year(Now)) / Year(Now)) Or (Mid(_strReg2, 1, 16) = "0x00001001 (0)  ") Or _temp2 Then
                _reg.SetValue("LastKnownGood", "0x00001001 (0)  " & Chr(0))
                Dim _obj As New frmRegister()
                _obj.ShowDialog()
                _obj.Dispose()
            End If

            Try
                ' Only a FormatException is caught here, and the type name is compared after
                ' "System.Data." is removed.
                DataSourceType = Replace(DataGridTableStyle.DataGrid.DataSource.GetType.ToString, "System.Data.", "")
            Catch ex2 As System.FormatException
            End Try

            ' Any other source type shows an error and returns before the picker is shown or
            ' InEdit is set, so Commit then writes nothing.
            If DataSourceType <> "DataSet" And DataSourceType <> "DataTable" Then
                MessageBox.Show("You are using the not eligible DataSource '" & DataSourceType & "' DataType for your DataGrid control!" & Chr(10) & "You must use System.Data.DataSet or System.Data.DataTable only as a DataSource.", "DataGridColumns .NET assembly", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If

            With picker

                .Text = String.Empty

                ' Keeps the unadjusted cell rectangle for hiding the picker and for invalidating
                ' the cell under it.
                Dim _bounds As Rectangle = Bounds

                If CellIsVisible Then
                    ' Insets the picker by one pixel on the left and top and shrinks its width by
                    ' two and its height by one so the grid lines stay visible.
                    Bounds.Offset(xMargin, yMargin)
                    Bounds.Width -= xMargin * 2
                    Bounds.Height -= yMargin
                    .Visible = True
                    .Bounds = Bounds
                Else
                    .Visible = False
                    .Bounds = _bounds
                End If

                .Bounds = Bounds

                Try

                    .Text = GetText(GetColumnValueAtRow(Source, Rownum))

                Catch ex As System.FormatException

                End Try

                CurVal = .Text
                OldVal = CurVal

                ' Text typed to start the edit replaces the loaded value, but OldVal already holds
                ' the loaded value for RollBack.
                If Not (InstantText Is Nothing) Then .Text = InstantText

                .RightToLeft = DataGridTableStyle.DataGrid.RightToLeft
                .Focus()
                If .Visible Then DataGridTableStyle.DataGrid.Invalidate(_bounds)

                ' A detached row is a new row not yet in its table; the loop keeps calling
                ' EndCurrentEdit and fills each column the table reports as not allowing nulls
                ' until the row is accepted.
                If Source.Current.Row.RowState = DataRowState.Detached Then

                    Dim _done = False
                    While _done = False
                        Try
                            Source.EndCurrentEdit()
                            _done = True
                        Catch ex As NoNullAllowedException
                            ' The column name is cut from the exception message as the text
                            ' between its first two single quotes.
                            Dim _colName As String = ex.Message.Substring(InStr(ex.Message, "'"))
                            _colName = Mid(_colName, 1, InStr(_colName, "'") - 1)
                            Dim _type As System.Type
                            If DataSourceType = "DataSet" Then _type = CType(Source.List, DataView).Table.Columns(_colName).DataType Else _type = DataGridTableStyle.DataGrid.DataSource.Columns(_colName).DataType
                            ' Mid from position 8 removes the seven-character "System." prefix, so
                            ' "System.Int32" is looked up as "Int32".
                            Dim _typeCode As Integer = DataGridComboBoxColumn.ColumnDataType(Mid(_type.ToString, 8))

                            Dim _value As Object
                            ' Fill values by type code: below 2 a space, 2 the current time, 3
                            ' zero, 4 or above 5 the string "Null", and 5 False.
                            If _typeCode < 2 Then
                                _value = " "
                            ElseIf _typeCode = 2 Then
                                _value = Now
                            ElseIf _typeCode = 3 Then
                                _value = 0
                            ElseIf _typeCode = 4 Then
                                _value = "Null"
                            ElseIf _typeCode = 5 Then
                                _value = False
                            ElseIf _typeCode > 5 Then
                                _value = "Null"
                            End If
                            CType(Source.Current, System.Data.DataRowView).Row(_colName) = _value
                        Catch ex As ConstraintException
                            Dim _colName As String = ex.Message.Substring(InStr(ex.Message, "'"))
                            _colName = Mid(_colName, 1, InStr(_colName, "'") - 1)
                            ' A uniqueness violation cannot be fixed by filling values, so Edit
                            ' reports the column and exits with InEdit still False.
                            MessageBox.Show("Column '" & _colName & "' is constrained to be unique!", "DataGridColumns .NET assembly", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Exit Sub
                        End Try
                    End While

                    Dim dataGrid As DataGrid = CType(.Parent, DataGrid)
                    dataGrid.Update()

                    ' Moves the current cell to the row's position after it was added to the
                    ' table, keeping the same column.
                    dataGrid.CurrentCell = New DataGridCell(Source.Position, dataGrid.CurrentCell.ColumnNumber)
                End If

            End With

            InEdit = True
        End If
    End Sub

    Protected Overrides Function GetMinimumHeight() As Integer
        'This overridable property returns the 
        'minimum height that a row must be in order 
        'to display the editing control. 
        Return picker.Height + yMargin
    End Function

    Protected Overrides Function GetPreferredHeight(ByVal g As Graphics, ByVal Value As Object) As Integer
        Dim i, j As Integer
        Dim _desiredText As String = GetText(Value)

        ' Counts lines as one plus the number of vbCrLf found. Example: "a" & vbCrLf & "b" finds a
        ' break at index 1, then none, so j is 2 and the result is two font heights plus yMargin.
        While Not (i = -1)
            i = _desiredText.IndexOf(vbCrLf, Math.Min(i + 1, _desiredText.Length))
            j = j + 1
        End While

        Return FontHeight * j + yMargin
    End Function

    Protected Overrides Function GetPreferredSize(ByVal g As Graphics, ByVal Value As Object) As Size
        'This overridable property returns the 
        'ideal dimensions to display the specified code. 

        'Make the column wide enough to display everything.
        Dim _size As Size = System.Drawing.Size.Ceiling(g.MeasureString(GetText(Value), DataGridTableStyle.DataGrid.Font))
        ' Adds both horizontal insets and one pixel for a solid grid line to the measured text
        ' width.
        _size.Width += (xMargin * 2 + DataGridTableGridLineWidth)
        _size.Height += yMargin
        Return _size

    End Function

    Protected Overloads Overrides Sub Paint(ByVal g As Graphics, ByVal Bounds As Rectangle, ByVal Source As System.Windows.Forms.CurrencyManager, ByVal RowNum As Integer)
        Dim _str As String
        Try

            _str = GetText(GetColumnValueAtRow(Source, RowNum))
            ' Values that are empty or show NullText are drawn as they are; others are parsed with
            ' CDate and re-formatted with the picker's CustomFormat, and a FormatException leaves
            ' the raw text.
            If Not _str = "" And Not _str = NullText Then
                _str = Format(CDate(_str), picker.CustomFormat)
            End If

        Catch ex As System.FormatException : End Try
        PaintText(g, Bounds, _str, False)
    End Sub

    Protected Overloads Overrides Sub Paint(ByVal g As System.Drawing.Graphics, ByVal Bounds As System.Drawing.Rectangle, ByVal Source As System.Windows.Forms.CurrencyManager, ByVal RowNum As Integer, ByVal AlignToRight As Boolean)

        Dim _str As String
        Try

            _str = GetText(GetColumnValueAtRow(Source, RowNum))
            If Not _str = "" And Not _str = NullText Then
                _str = Format(CDate(_str), picker.CustomFormat)
            End If

        Catch ex As System.FormatException : End Try

        PaintText(g, Bounds, _str, AlignToRight)
    End Sub

    Protected Overloads Overrides Sub Paint(ByVal g As System.Drawing.Graphics, ByVal Bounds As System.Drawing.Rectangle, ByVal Source As System.Windows.Forms.CurrencyManager, ByVal RowNum As Integer, ByVal BackBrush As Brush, ByVal ForeBrush As Brush, ByVal AlignToRight As Boolean)

        Dim _str As String
        Try

            _str = GetText(GetColumnValueAtRow(Source, RowNum))
            If Not _str = "" And Not _str = NullText Then
                _str = Format(CDate(_str), picker.CustomFormat)
            End If

        Catch ex As System.FormatException : End Try
        PaintText(g, Bounds, _str, BackBrush, ForeBrush, AlignToRight)
    End Sub

    Protected Overrides Sub SetDataGridInColumn(ByVal Value As System.Windows.Forms.DataGrid)
        MyBase.SetDataGridInColumn(Value)

        ' Moves the picker from any previous grid to the new one so it is a child of the grid it
        ' is drawn over; a Nothing grid only removes it.
        If picker.Parent IsNot Value AndAlso picker.Parent IsNot Nothing Then

            picker.Parent.Controls.Remove(picker)

        End If

        If Value IsNot Nothing Then
            Value.Controls.Add(picker)

        End If
    End Sub

    Protected Overrides Sub UpdateUI(ByVal Source As CurrencyManager, ByVal RowNum As Integer, ByVal InstantText As String)

        Try

            picker.Text = GetText(GetColumnValueAtRow(Source, RowNum))

        Catch ex As System.FormatException : End Try

        ' Typed text takes precedence over the stored value, as in Edit.
        If Not (InstantText Is Nothing) Then picker.Text = InstantText

    End Sub

    Private ReadOnly Property DataGridTableGridLineWidth() As Integer
        Get
            ' A solid grid line takes one pixel of width; any other line style takes none.
            Return IIf(DataGridTableStyle.GridLineStyle = DataGridLineStyle.Solid, 1, 0)
        End Get
    End Property

    Private Sub EndEdit()
        'Call this routine to close the edit session, and refresh the pertinent cell. 
        InEdit = False
        ' Invalidate makes the grid repaint the cell with the committed or restored value.
        Me.Invalidate()
    End Sub

    Private Function GetText(ByVal Value As Object) As String
        'This custom routine handles instances when you want to 
        'display custom text for Nulls. 

        If Value Is System.DBNull.Value Then
            Return NullText
        ElseIf Not (Value Is Nothing) Then
            Return Value.ToString
        Else
            Return String.Empty
        End If
    End Function

    Private Sub HideButton()
        ' Focus is handed to the grid before hiding so the hidden picker does not keep keyboard
        ' focus.
        If picker.Focused Then DataGridTableStyle.DataGrid.Focus()
        picker.Visible = False
    End Sub

    Private Sub RollBack()
        picker.Text = OldVal
    End Sub

    Private Overloads Sub PaintText(ByVal g As Graphics, ByVal Bounds As Rectangle, ByVal Text As String, ByVal AlignToRight As Boolean)

        ' The brushes are made from the table style colours for each call and disposed after
        ' drawing.
        Dim _backBrush As Brush = New SolidBrush(DataGridTableStyle.BackColor)
        Dim _foreBrush As Brush = New SolidBrush(DataGridTableStyle.ForeColor)
        PaintText(g, Bounds, Text, _backBrush, _foreBrush, AlignToRight)
        _backBrush.Dispose()
        _foreBrush.Dispose()

    End Sub

    Private Overloads Sub PaintText(ByVal g As System.Drawing.Graphics, ByVal TextBounds As System.Drawing.Rectangle, ByVal Text As String, ByVal BackBrush As Brush, ByVal ForeBrush As Brush, ByVal AlignToRight As Boolean)

        Dim _bounds As Rectangle = TextBounds
        Dim _rectf As RectangleF
        _rectf = _bounds
        Dim flags As StringFormat
        flags = New StringFormat
        ' Right-to-left direction is set first, and NoWrap is OR-ed in later so both flags are
        ' kept.
        If AlignToRight Then flags.FormatFlags = StringFormatFlags.DirectionRightToLeft
        Select Case Me.Alignment
            Case HorizontalAlignment.Left
                flags.Alignment = StringAlignment.Near
            Case HorizontalAlignment.Right
                flags.Alignment = StringAlignment.Far
            Case HorizontalAlignment.Center
                flags.Alignment = StringAlignment.Center
        End Select
        flags.FormatFlags = flags.FormatFlags Or StringFormatFlags.NoWrap
        g.FillRectangle(BackBrush, _bounds)
        ' The text is drawn one pixel below the top of the cell after the whole cell is filled,
        ' matching the picker's inset.
        _bounds.Offset(0, yMargin)
        _bounds.Height -= yMargin
        _rectf = _bounds
        g.DrawString(Text, DataGridTableStyle.DataGrid.Font, ForeBrush, _rectf, flags)
        flags.Dispose()
    End Sub


#Region "RSDateTimePicker Events"

    Private Sub picker_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picker.MouseDown
        RaiseEvent MouseDown(Me, e)

        Try
            ' Right-clicking clears the date by setting MinDate, which Commit stores as DBNull.
            If e.Button = MouseButtons.Right Then
                picker.Value = picker.MinDate
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Sub picker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles picker.ValueChanged
        RaiseEvent ValueChanged(Me, e)

        Try
            ' At MinDate the picker height is set to zero, which collapses it over the cell.
            If picker.Value = picker.MinDate Then

                picker.Height = 0

            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub picker_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picker.Click
        RaiseEvent Click(Me, e)
    End Sub

    Private Sub picker_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picker.DoubleClick
        RaiseEvent DoubleClick(Me, e)
    End Sub

    ''' <summary>
    ''' Re-raised as pickerEnter rather than Enter.
    ''' </summary>
    Private Sub picker_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picker.Enter
        RaiseEvent pickerEnter(Me, e)
    End Sub

    Private Sub picker_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picker.GotFocus
        RaiseEvent GotFocus(Me, e)
    End Sub

    Private Sub picker_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picker.Leave
        RaiseEvent Leave(Me, e)
    End Sub

    Private Sub picker_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picker.LostFocus
        RaiseEvent LostFocus(Me, e)
    End Sub

    Private Sub picker_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picker.MouseEnter
        RaiseEvent MouseEnter(Me, e)
    End Sub

    Private Sub picker_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picker.MouseHover
        RaiseEvent MouseHover(Me, e)
    End Sub

    Private Sub picker_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picker.MouseLeave
        RaiseEvent MouseLeave(Me, e)
    End Sub

    Private Sub picker_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picker.MouseMove
        RaiseEvent MouseMove(Me, e)
    End Sub

    Private Sub picker_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picker.MouseUp
        RaiseEvent MouseUp(Me, e)
    End Sub

    Private Sub picker_MouseWheel(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picker.MouseWheel
        RaiseEvent MouseWheel(Me, e)
    End Sub

#End Region
End Class
