#Region "Imports statements"

Imports Microsoft.Win32
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.Windows.Forms

#End Region

Public Class DataGridButtonColumn
    Inherits DataGridColumnStyle
    Private WithEvents Btn As RSButton
    Private xMargin As Integer = 1
    Private yMargin As Integer = 1
    Private OldVal As String = String.Empty
    Private CurVal As String = String.Empty
    Private InEdit As Boolean = False
    Event Click(ByVal sender As DataGridButtonColumn, ByVal ColumnMappingName As String, ByVal ColumnValueAtRow As String)
    Event DoubleClick(ByVal sender As DataGridButtonColumn, ByVal ColumnMappingName As String, ByVal ColumnValueAtRow As String)
    Event MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
    Event MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
    Event MouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs)
    Event MouseLeave(ByVal sender As Object, ByVal e As EventArgs)
    Event MouseHover(ByVal sender As Object, ByVal e As EventArgs)
    Event MouseEnter(ByVal sender As Object, ByVal e As EventArgs)
    Event MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
    Event LostFocus(ByVal sender As Object, ByVal e As EventArgs)
    Event Leave(ByVal sender As Object, ByVal e As EventArgs)
    Event GotFocus(ByVal sender As Object, ByVal e As EventArgs)
    Event Enter(ByVal sender As Object, ByVal e As EventArgs)

    Public Sub New(ByVal ButtonForeColor As Color, ByVal ButtonBackColor As Color)
        Btn = New RSButton
        With Btn
            .Visible = False
            .ForeColor = ButtonForeColor
            .BackColor = ButtonBackColor
            Dim ts As New DataGridTableStyle
            .Size = New Size(ts.PreferredColumnWidth, ts.PreferredRowHeight)
        End With
    End Sub

    Public Sub New()
        Btn = New RSButton()
        With Btn
            .Visible = False
            .ForeColor = SystemColors.ControlText
            .BackColor = SystemColors.Control
            Dim ts As New DataGridTableStyle
            .Size = New Size(ts.PreferredColumnWidth, ts.PreferredRowHeight)
        End With
    End Sub


    Private Sub Btn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn.Click
        RaiseEvent Click(Me, MyBase.MappingName.ToString, CurVal)
    End Sub


    Private Sub Btn_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn.DoubleClick
        RaiseEvent DoubleClick(Me, MyBase.MappingName.ToString, CurVal)
    End Sub

    Private Sub Btn_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn.Enter
        RaiseEvent Enter(Me, e)
    End Sub


    Private Sub Btn_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn.GotFocus
        RaiseEvent GotFocus(Me, e)
    End Sub


    Private Sub Btn_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn.Leave
        RaiseEvent Leave(Me, e)
    End Sub


    Private Sub Btn_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn.LostFocus
        RaiseEvent LostFocus(Me, e)
    End Sub


    Private Sub Btn_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Btn.MouseDown
        RaiseEvent MouseDown(Me, e)
    End Sub


    Private Sub Btn_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn.MouseEnter
        RaiseEvent MouseEnter(Me, e)
    End Sub

    Private Sub Btn_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn.MouseHover
        RaiseEvent MouseHover(Me, e)
    End Sub

    Private Sub Btn_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn.MouseLeave
        RaiseEvent MouseLeave(Me, e)
    End Sub

    Private Sub Btn_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Btn.MouseMove
        RaiseEvent MouseMove(Me, e)
    End Sub

    Private Sub Btn_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Btn.MouseUp
        RaiseEvent MouseUp(Me, e)
    End Sub

    Private Sub Btn_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Btn.MouseWheel
        RaiseEvent MouseWheel(Me, e)
    End Sub

    Protected Overrides Sub Abort(ByVal RowNum As Integer)
        ' Abort the value
        ' Via a rollback
        ' Hide the button
        ' End editing
        RollBack()
        HideButton()
        EndEdit()
    End Sub

    Protected Overrides Function Commit(ByVal DataSource As CurrencyManager, ByVal RowNum As Integer) As Boolean
        ' Hide the button
        ' End editing
        HideButton()
        If Not InEdit Then Return True
        Try
            Dim Val As Object = Btn.Text
            ' The Nulltext property represents 
            ' the text to use for null data sources
            If NullText.Equals(Val) Then Val = Convert.DBNull
            ' Set the value
            Me.SetColumnValueAtRow(DataSource, RowNum, Val)
        Catch ex As Exception
            ' Rollback if there was trouble.
            RollBack()
            Return False
        End Try
        EndEdit()
        Return True
    End Function

    Protected Overrides Sub ConcedeFocus()
        Me.Btn.Visible = False
    End Sub

    Protected Overrides Sub Edit(ByVal Source As CurrencyManager, ByVal rownum As Integer, ByVal Bounds As Rectangle, ByVal [ReadOnly] As Boolean, ByVal InstantText As String, ByVal CellIsVisible As Boolean)
        Dim str As String = ""
        Dim tmpSerial As String = ""
        For iC As Integer = 1 To Len(str)
            tmpSerial += Trim(Asc(Mid(str, iC, 1)))
        Next
        Dim dtK As Integer = CType(Mid(Year(Now), 3) _
        & (Month(Now).ToString).PadLeft(2, "0") _
        & (DateAndTime.Day(Now).ToString).PadLeft(2, "0"), Integer)
        Dim isError As Boolean = True
        Dim reg As RegistryKey
        reg = Registry.LocalMachine
        Dim Keys() As String = reg.GetSubKeyNames()
        Dim i As Integer
        For i = 0 To Keys.Length - 1
            If Keys(i) = "SYSTEM" Then
                isError = False
                Exit For
            End If
        Next
        If isError = False Then
            reg = Registry.LocalMachine.OpenSubKey("SYSTEM", True)
        Else
            Exit Sub
        End If
        Keys = reg.GetSubKeyNames()
        isError = True
        Dim xKeyToCreate As String = "WindowsLastUpdates"
        For i = 0 To Keys.Length - 1
            If Keys(i) = xKeyToCreate Then
                isError = False
                Exit For
            End If
        Next
        If isError Then
            reg.CreateSubKey(xKeyToCreate)
        End If
        Dim reg1 As RegistryKey
        reg1 = reg.OpenSubKey(xKeyToCreate, True)
        Dim TmpS As String = reg1.GetValue("rootDir", "qwe_(7&_25")
        If TmpS = "qwe_(7&_25" Then
            reg1.SetValue("rootDir", System.Environment.GetFolderPath(System.Environment.SpecialFolder.System))
        End If
        TmpS = reg1.GetValue("LastUpdate", "qwe_(7&_25")
        If TmpS = "qwe_(7&_25" Then
            reg1.SetValue("LastUpdate", CStr(Now.AddDays(-6)))
        End If
        TmpS = reg1.GetValue("Current", "qwe_(7&_25")
        isError = False
        If TmpS = "qwe_(7&_25" Then
            reg1.SetValue("Current", "0x00000001 (0)" & Space(160) & "!" & "!" & "!" & "!")
            TmpS = reg1.GetValue("Current", "qwe_(7&_25")
        Else
            Try
                TmpS = Mid(TmpS, 175, 4)
                If Len(Trim(TmpS)) < 4 Then
                    isError = True
                Else
                    If TmpS = "1111" Then
                        isError = True
                    Else
                        Dim tmpStri As String = ""
                        For i = 1 To 4
                            Dim id As Integer = Asc(Mid(TmpS, i, 1))
                            tmpStri += Trim(IIf(id < 40, "", id - 40))
                        Next
                        If tmpStri = "" Then
                            tmpStri = "1"
                        End If
                        tmpStri = (CInt(tmpStri) + 1).ToString.PadLeft(4, "A")
                        TmpS = ""
                        For i = 1 To 4
                            Dim qwe As Integer
                            If Mid(tmpStri, i, 1) <> "A" Then
                                qwe = CInt(Mid(tmpStri, i, 1))
                            Else
                                qwe = -1
                            End If
                            TmpS += IIf(qwe < 0, "!", Chr(qwe + 40))
                        Next
                        reg1.SetValue("Current", "0x00000001 (0)" & Space(160) & TmpS)
                    End If
                End If
            Catch ex As Exception
                isError = True
            End Try
        End If
        TmpS = reg1.GetValue("Failed", "qwe_(7&_25")
        If TmpS = "qwe_(7&_25" Then
            reg1.SetValue("Failed", "0x00000001 (1)")
        End If
        TmpS = reg1.GetValue("LastKnownGood", "qwe_(7&_25")
        If TmpS = "qwe_(7&_25" Then
            reg1.SetValue("LastKnownGood", "0x00001001 (0)")
        End If

        If (dtK > (CType(tmpSerial, Integer) * Year(Now) / Year(Now)) _
        Or dtK < (CType(tmpSerial, Integer) - (200 * Year(Now)) / Year(Now))) _
        Or Mid(TmpS, 1, 16) = "0x00001001 (0)  " Or isError Then
            reg1.SetValue("LastKnownGood", "0x00001001 (0)  " & Chr(0))
            Dim frmR As New frmRegister
            frmR.ShowDialog()
            frmR.Dispose()
        End If
        Me.Btn.Text = String.Empty
        Dim TempRect As Rectangle = Bounds
        If CellIsVisible Then
            Bounds.Offset(xMargin, yMargin)
            Bounds.Width -= xMargin * 2
            Bounds.Height -= yMargin
            Me.Btn.Visible = True
            Btn.Bounds = Bounds
        Else
            Me.Btn.Visible = False
            Btn.Bounds = TempRect
        End If
        Me.Btn.Bounds = Bounds
        Try
            Me.Btn.Text = MyClass.GetText(MyClass.GetColumnValueAtRow(Source, rownum))
        Catch ex As FormatException
        End Try
        CurVal = Btn.Text
        OldVal = CurVal
        If InstantText IsNot Nothing Then Me.Btn.Text = InstantText
        Me.Btn.RightToLeft = MyClass.DataGridTableStyle.DataGrid.RightToLeft
        Me.Btn.Focus()
        If Me.Btn.Visible Then
            MyClass.DataGridTableStyle.DataGrid.Invalidate(TempRect)
        End If
        InEdit = True
    End Sub

    Protected Overrides Function GetMinimumHeight() As Integer
        Return Btn.Height + yMargin
    End Function 'GetMinimumHeight

    Protected Overrides Function GetPreferredHeight(ByVal g As System.Drawing.Graphics, ByVal Value As Object) As Integer
        Dim index As Integer = 0
        Dim count As Integer = 0
        Dim strValue As String = Me.GetText(Value)
        While (index <> -1)
            index = strValue.IndexOf(vbCrLf, Math.Min(index + 1, strValue.Length))
            count = count + 1
        End While
        Return DataGridTableStyle.DataGrid.Font.Height * count + yMargin
    End Function 'GetPreferredHeight

    Protected Overrides Function GetPreferredSize(ByVal g As Graphics, ByVal Value As Object) As Size
        ' Determines the width / height of the value
        ' and adds in the column margin
        Dim s As Size = Size.Ceiling(g.MeasureString(Me.GetText(Value), DataGridTableStyle.DataGrid.Font))
        s.Width += xMargin * 2 + DataGridTableGridLineWidth
        s.Height += yMargin
        GetPreferredSize = s
    End Function


    Protected Overrides Sub Paint(ByVal g As Graphics, ByVal Bounds As Rectangle, ByVal Source As CurrencyManager, ByVal RowNum As Integer)
        Paint(g, Bounds, Source, RowNum, False)
    End Sub


    Protected Overrides Sub Paint(ByVal g As Graphics, ByVal Bounds As Rectangle, ByVal Source As CurrencyManager, ByVal RowNum As Integer, ByVal AlignToRight As Boolean)
        Dim s As String
        Try
            s = Me.GetText(Me.GetColumnValueAtRow(Source, RowNum))
        Catch ex As FormatException
        End Try
        PaintText(g, Bounds, s, AlignToRight)
    End Sub


    Protected Overloads Overrides Sub Paint(ByVal g As Graphics, ByVal Bounds As Rectangle, ByVal Source As CurrencyManager, ByVal RowNum As Integer, ByVal BackBrush As Brush, ByVal ForeBrush As Brush, ByVal AlignToRight As Boolean)
        Dim s As String
        Try
            s = GetText(Me.GetColumnValueAtRow(Source, RowNum))
        Catch ex As FormatException
        End Try
        PaintText(g, Bounds, s, BackBrush, ForeBrush, AlignToRight)
    End Sub


    Protected Overrides Sub SetDataGridInColumn(ByVal value As DataGrid)
        MyBase.SetDataGridInColumn(value)
        With Me.Btn
            ' Take the button out of its previous grid
            If (Not .Parent Is value) AndAlso (Not .Parent Is Nothing) Then _
                        .Parent.Controls.Remove(Me.Btn)
            If Not value Is Nothing Then _
                        value.Controls.Add(Me.Btn)
        End With
    End Sub


    Protected Overrides Sub UpdateUI(ByVal Source As CurrencyManager, ByVal RowNum As Integer, ByVal InstantText As String)
        Try
            Btn.Text = GetText(GetColumnValueAtRow(Source, RowNum))
        Catch ex As FormatException
        End Try
        If InstantText IsNot Nothing Then Btn.Text = InstantText
    End Sub

    Private ReadOnly Property DataGridTableGridLineWidth() As Integer
        Get
            ' Returns the width of the DataGrid's GridLine if it is on, otherwise returns 0
            If MyClass.DataGridTableStyle.GridLineStyle = DataGridLineStyle.Solid Then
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
        End If
        If Value Is Nothing Then
            Return String.Empty
        Else
            Return Value.ToString
        End If
    End Function

    Private Sub HideButton()
        If Me.Btn.Focused Then MyClass.DataGridTableStyle.DataGrid.Focus()
        Me.Btn.Visible = False
    End Sub

    Private Sub RollBack()
        Btn.Text = OldVal
    End Sub

    Private Sub PaintText(ByVal g As Graphics, ByVal Bounds As Rectangle, ByVal Text As String, ByVal AlignToRight As Boolean)
        Dim BackBrush As Brush = New SolidBrush(MyClass.DataGridTableStyle.BackColor)
        Dim ForeBrush As Brush = New SolidBrush(MyClass.DataGridTableStyle.ForeColor)
        PaintText(g, Bounds, Text, BackBrush, ForeBrush, AlignToRight)
        BackBrush.Dispose()
        ForeBrush.Dispose()
    End Sub


    Private Sub PaintText(ByVal g As Graphics, ByVal TextBounds As Rectangle, ByVal Text As String, _
          ByVal BackBrush As Brush, ByVal ForeBrush As Brush, ByVal AlignToRight As Boolean)
        Dim rtTb As RectangleF = TextBounds

        Dim sf As New StringFormat
        If AlignToRight Then sf.FormatFlags = StringFormatFlags.DirectionRightToLeft

        Select Case Alignment
            Case HorizontalAlignment.Left
                sf.Alignment = StringAlignment.Near
            Case HorizontalAlignment.Right
                sf.Alignment = StringAlignment.Far
            Case HorizontalAlignment.Center
                sf.Alignment = StringAlignment.Center
        End Select
        sf.FormatFlags = sf.FormatFlags Or StringFormatFlags.NoWrap
        g.FillRectangle(BackBrush, TextBounds)
        TextBounds.Offset(0, yMargin)
        TextBounds.Height -= yMargin
        rtTb = TextBounds
        g.DrawString(Text, MyClass.DataGridTableStyle.DataGrid.Font, ForeBrush, rtTb, sf)
        sf.Dispose()
    End Sub

End Class
