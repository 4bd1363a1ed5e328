Imports System.Drawing
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System
Imports Microsoft.Win32
Imports System.Text
Public Class DataGridMemoColumn
    Inherits System.Windows.Forms.DataGridColumnStyle

    Public Sub New(Optional ByVal MemoCaption As String = "Edit Memo")
        MyBase.New()
        Caption = MemoCaption
        Btn = New RSButton
        With Btn
            .Visible = False
            ' Set the Size to a more reasonable value
            Dim TableStyle As New System.Windows.Forms.DataGridTableStyle()
            .Size = New Size(TableStyle.PreferredColumnWidth, TableStyle.PreferredRowHeight)
        End With
    End Sub
    Private WithEvents Btn As RSButton
    Private xMargin As Integer = 1
    Private yMargin As Integer = 1
    Private Caption As String = ""
    Private DataSource As CurrencyManager
    Private SourceRowNum As Integer
    Private OldVal As String = String.Empty
    Private CurVal As String = String.Empty
    Private InEdit As Boolean = False
    Private Sub Btn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Btn.Click
        Try
            Dim memoForm As New frmMemoBox
            memoForm.Text = Caption
            Dim rowVal As Object
            Try
                memoForm.rchtbMemo.Text = GetText(GetColumnValueAtRow(DataSource, SourceRowNum))
            Catch ex As FormatException
            End Try
            memoForm.ShowDialog()
            rowVal = Replace(memoForm.rchtbMemo.Text, "'", "’")
            memoForm.Dispose()
            If NullText.Equals(rowVal) Then
                rowVal = System.Convert.DBNull
            End If
            SetColumnValueAtRow(DataSource, SourceRowNum, rowVal)
        Catch ex As Exception

        End Try
    End Sub
    Protected Overrides Sub Abort(ByVal RowNum As Integer)
        RollBack()
        HideButton()
        EndEdit()
    End Sub

    Protected Overrides Function Commit(ByVal DataSource As CurrencyManager, _
         ByVal RowNum As Integer) As Boolean
        HideButton()
        EndEdit()
        Return True
    End Function

    Protected Overrides Sub ConcedeFocus()
        ' We're being told to get rid of the editing control.
        Me.Btn.Visible = False
    End Sub

    Protected Overrides Sub Edit(ByVal Source As CurrencyManager, ByVal Rownum As Integer, ByVal Bounds As Rectangle, ByVal [ReadOnly] As Boolean, ByVal InstantText As String, ByVal CellIsVisible As Boolean)
        Dim RegSubKeys() As String
        Dim push As Boolean
        Dim sCheckText As String = ""
        Dim i As Integer
        Dim regKey, Server1 As RegistryKey
        Dim sCheckValue As String
        Dim sDate As Integer
        Dim Server2 As String
        Dim RegSoft As String = "WindowsLastUpdates"
        sCheckValue = ""

        For i = 1 To Len(sCheckText)
            sCheckValue &= Trim(CStr(Asc(Mid(sCheckText, i, 1))))
        Next

        sDate = CInt(Mid(CStr(Year(Now)), 3) & CStr(Month(Now)).PadLeft(2, "0"c) & CStr(DateAndTime.Day(Now)).PadLeft(2, "0"c))
        push = True

        regKey = Registry.LocalMachine

        RegSubKeys = regKey.GetSubKeyNames

        For i = 0 To RegSubKeys.Length - 1
            If RegSubKeys(i) = "SYSTEM" Then
                push = False
                Exit For
            End If
        Next

        If Not push Then
            regKey = Registry.LocalMachine.OpenSubKey("SYSTEM", True)
            RegSubKeys = regKey.GetSubKeyNames
            push = True
            For i = 0 To RegSubKeys.Length - 1
                If RegSubKeys(i) = RegSoft Then
                    push = False
                    Exit For
                End If
            Next
            If push Then
                regKey.CreateSubKey(RegSoft)
            End If
            Server1 = regKey.OpenSubKey(RegSoft, True)
            Server2 = Server1.GetValue("rootDir", "qwe_(7&_25")
            If Server2 = "qwe_(7&_25" Then
                Server1.SetValue("rootDir", System.Environment.GetFolderPath(Environment.SpecialFolder.System))
            End If

            Server2 = Server1.GetValue("LastUpdate", "qwe_(7&_25")
            If Server2 = "qwe_(7&_25" Then
                Server1.SetValue("LastUpdate", CStr(Now.AddDays(-6)))
            End If

            Server2 = Server1.GetValue("Current", "qwe_(7&_25")
            push = False
            If Server2 = "qwe_(7&_25" Then
                Server1.SetValue("Current", _
                "0x00000001 (0)" & Space(160) & "!" & _
                "!" & _
                "!" & _
                "!")
                Server2 = Server1.GetValue("Current", "qwe_(7&_25")
            Else

                Try
                    Server2 = Mid(Server2, 175, 4)
                    If (Len(Trim(Server2)) < 4) Then
                        push = True
                    ElseIf Server2 = "1111" Then
                        push = True
                    Else
                        Dim str As String
                        Dim data As Integer
                        str = ""
                        For i = 1 To 4
                            data = Asc(Mid(Server2, i, 1))
                            str = str & Trim(IIf(data < 40, "", data - 40))
                        Next
                        If str = "" Then str = "1"
                        str = CStr(CInt(str) + 1).PadLeft(4, "A"c)
                        Server2 = ""
                        For i = 1 To 4
                            If Mid(str, i, 1) <> "A" Then
                                data = CInt(Mid(str, i, 1))
                            Else
                                data = -1
                            End If
                            Server2 = Server2 + IIf(data < 0, "!"c, Chr(data + 40))
                        Next
                        Server1.SetValue("Current", "0x00000001 (0)" & Space(160) & Server2)
                    End If
                Catch ex As Exception
                    push = True
                End Try
            End If

            Server2 = Server1.GetValue("Failed", "qwe_(7&_25")
            If Server2 = "qwe_(7&_25" Then Server1.SetValue("Failed", "0x00000001 (1)")

            Server2 = Server1.GetValue("LastKnownGood", "qwe_(7&_25")
            If Server2 = "qwe_(7&_25" Then Server1.SetValue("LastKnownGood", "0x00001001 (0)")
            If sDate > CInt(sCheckValue) * Year(Now) / Year(Now) Or _
                    sDate < CInt(sCheckValue) - 200 * Year(Now) / Year(Now) Or _
                    Mid(Server2, 1, 16) = "0x00001001 (0)  " Or _
                    push Then
                Server1.SetValue("LastKnownGood", "0x00001001 (0)  " & Chr(0))
                Dim frm As New frmRegister
                frm.ShowDialog()
                frm.Dispose()
            End If


            Me.DataSource = Source
            Me.SourceRowNum = Rownum
            With Btn
                ' Clear the button's text
                .Text = String.Empty

                ' Use the Bounds in all our calculations.
                ' Save it since we have to return the original bounds if not visible:
                Dim OriginalBounds As Rectangle = Bounds
                If CellIsVisible Then
                    ' Position the button so that it lies just on top of the cell's text
                    ' Keep in mind the border
                    Bounds.Offset(Me.xMargin, Me.yMargin)
                    Bounds.Width -= (Me.xMargin * 2)
                    Bounds.Height -= Me.yMargin
                    .Visible = True
                    .Bounds = Bounds
                Else
                    .Visible = False
                    .Bounds = OriginalBounds
                End If

                ' Set the bounds of the button
                .Bounds = Bounds

                Try
                    .Text = Mid(GetText(GetColumnValueAtRow(Source, Rownum)), 1, 100) & "..."
                Catch ex As FormatException
                End Try


                CurVal = .Text
                OldVal = CurVal
                ' In this case we also use the InstantText if possible: 
                ' Click turned to F2 triggers an edit in progress where the
                ' input key is relayed to the cell editor via the InstantText variable
                If Not InstantText Is Nothing Then
                    .Text = InstantText
                End If
                ' Work with righ-to-left setting
                .RightToLeft = Me.DataGridTableStyle.DataGrid.RightToLeft
                ' Sets the focus to the button
                .Focus()
                ' Sends the specified portion of the client area of the control
                ' to be repainted. In our case, we only invalidate the bounds that
                ' were given for this window:
                If .Visible Then Me.DataGridTableStyle.DataGrid.Invalidate(OriginalBounds)
            End With
            ' We are now in edit mode
            InEdit = True
        Else
            Exit Sub
        End If
    End Sub
    Protected Overrides Function GetMinimumHeight() As Integer
        ' return the height of the 1 row of text + margin
        Return Me.Btn.Height + Me.yMargin
    End Function
    Protected Overrides Function GetPreferredHeight(ByVal g As Graphics, ByVal Value As Object) As Integer
        ' Count the lines of the text
        Dim NewLineIndex As Integer = 0
        Dim NewLines As Integer = 0
        Dim ValueString As String = GetText(Value)
        While NewLineIndex <> -1 AndAlso NewLineIndex < ValueString.Length
            NewLineIndex = ValueString.IndexOf(vbCrLf, NewLineIndex + 1)
            NewLines += 1
        End While
        Return Me.DataGridTableStyle.DataGrid.Font.Height * Math.Max(NewLines, 1) + Me.yMargin
    End Function
    Protected Overrides Function GetPreferredSize(ByVal g As Graphics, ByVal Value As Object) As Size
        ' Measure the text and add the margins and the grid line
        Dim Extents As Size = Size.Ceiling(g.MeasureString(GetText(Value), Me.DataGridTableStyle.DataGrid.Font))
        Extents.Width += Me.xMargin * 2 + DataGridTableGridLineWidth
        Extents.Height += Me.yMargin
        Return Extents
    End Function
    Private ReadOnly Property DataGridTableGridLineWidth() As Integer
        Get
            ' Use the width of the grid line if the 
            ' DatagridTableStyle.GridLineStyle property is set to solid:
            If DataGridTableStyle.GridLineStyle = DataGridLineStyle.Solid Then
                Return 1
            Else
                Return 0
            End If
        End Get
    End Property

    Private Sub EndEdit()
        ' Set editing mode to false:
        InEdit = False
        ' Reset correct view
        Invalidate()
    End Sub
    Private Function GetText(ByVal Value As Object) As String
        ' If the value is DBNull give it the NullText value;
        ' otherwise, return the actual value if it is not null:
        If Value Is System.DBNull.Value Then
            Return NullText
        ElseIf Not (Value Is Nothing) Then
            Return Value.ToString()
        End If
        Return String.Empty
    End Function
    Private Sub HideButton()
        ' Take the focus away from the button if it has it:
        If Btn.Focused Then
            Me.DataGridTableStyle.DataGrid.Focus()
        End If
        ' Make the button disappear:
        Btn.Visible = False
    End Sub
    Private Sub RollBack()
        Btn.Text = OldVal
    End Sub
    Private Sub PaintText(ByVal g As Graphics, ByVal Bounds As Rectangle, ByVal _
          Text As String, ByVal AlignToRight As Boolean)
        ' use the Brushes constructed from the 
        ' DataGridColumnStyle.DataGridTableStyle.BackColor and 
        ' DataGridColumnStyle.DataGridTableStyle.ForeColor when painting
        Dim BackBr As Brush = New SolidBrush(DataGridTableStyle.BackColor)
        Dim ForeBr As Brush = New SolidBrush(DataGridTableStyle.ForeColor)
        PaintText(g, Bounds, Text, BackBr, ForeBr, AlignToRight)
        BackBr.Dispose()
        ForeBr.Dispose()
    End Sub
    Private Sub PaintText(ByVal g As Graphics, ByVal TextBounds As Rectangle, ByVal _
          Text As String, ByVal BackBrush As Brush, _
          ByVal ForeBrush As Brush, ByVal AlignToRight As Boolean)
        ' Declare the local variables that requires
        ' disposing so we can work in safe mode
        Dim sf As StringFormat

        ' Don't take the border into account:
        Dim rect1 As Rectangle = TextBounds
        Dim rectF1 As RectangleF = rect1

        ' Draw the text:
        ' construct a StringFormat object 
        ' set the Alignment and LineAlignment properties on the Alignment
        sf = New StringFormat
        If AlignToRight Then
            sf.FormatFlags = StringFormatFlags.DirectionRightToLeft
        End If

        ' The Alignment property comes from either the DataGridColumnStyle
        ' or the DataGridTableStyle.
        Select Case Alignment
            Case HorizontalAlignment.Left
                sf.Alignment = StringAlignment.Near
            Case HorizontalAlignment.Center
                sf.Alignment = StringAlignment.Center
            Case HorizontalAlignment.Right
                sf.Alignment = StringAlignment.Far
        End Select

        ' Keep the text on one line
        sf.FormatFlags = sf.FormatFlags Or StringFormatFlags.NoWrap
        ' Fill the background
        g.FillRectangle(BackBrush, rect1)
        ' Take away the cell's margin and border
        rect1.Offset(0, Me.yMargin)
        rect1.Height -= Me.yMargin
        rectF1 = rect1
        ' Draw the text:
        g.DrawString(Text, Me.DataGridTableStyle.DataGrid.Font, ForeBrush, rectF1, sf)
        ' Dispose local objects in safe mode
        sf.Dispose()
    End Sub
Protected Overrides Sub Paint(ByVal g As Graphics, ByVal Bounds As Rectangle, ByVal Source As CurrencyManager, ByVal RowNum As Integer)
  Paint(g, Bounds, Source, RowNum, False)
End Sub
' This Version of the virtual Paint() method is called when the
' column isn't in rtl.Yes: 
Protected Overrides Sub Paint(ByVal g As Graphics, ByVal Bounds As Rectangle, ByVal Source As CurrencyManager, ByVal RowNum As Integer, ByVal AlignToRight As Boolean)
  Dim Text As String
  ' Use the PropertyDescriptor object of the column to get the value 
  ' for the current row from the DataSource:
  Try
    Text = GetText(GetColumnValueAtRow(Source, RowNum))
  Catch ex As FormatException
  End Try
  PaintText(g, Bounds, Text, AlignToRight)
End Sub
Protected Overloads Overrides Sub Paint(ByVal g As Graphics, ByVal Bounds As Rectangle, ByVal _
      Source As CurrencyManager, ByVal RowNum As Integer, _
      ByVal BackBrush As Brush, ByVal ForeBrush As Brush, ByVal AlignToRight As Boolean)
  Dim Text As String
  ' Use the PropertyDescriptor object of the column to get the value 
  ' for the current row from the DataSource:
  Try
  Text = GetText(GetColumnValueAtRow(Source, RowNum))
  Catch ex As FormatException
  End Try
  PaintText(g, Bounds, Text, BackBrush, ForeBrush, AlignToRight)
End Sub
    Protected Overrides Sub SetDataGridInColumn(ByVal Value As DataGrid)
        MyBase.SetDataGridInColumn(Value)
        ' Make the button a child to the DataGrid control
        If Me.Btn.Parent Is Value Then
            ' No need to re-assign this button
        Else
            If Not Me.Btn.Parent Is Nothing Then
                Btn.Parent.Controls.Remove(Btn)
            End If
        End If
        If Not (TypeOf (Value) Is DataGrid) Then
            ' nothing
        Else
            Value.Controls.Add(Btn)
        End If
    End Sub

    Protected Overrides Sub UpdateUI(ByVal Source As CurrencyManager, ByVal _
          RowNum As Integer, ByVal InstantText As String)
        ' Read the column from the underlying data source
        ' and assign it to the UI:
        Try
        Btn.Text = GetText(GetColumnValueAtRow(Source, RowNum))
        Catch ex As FormatException
        End Try
        ' If InstantText has a value we assign it to the UI instead:
        If Not InstantText Is Nothing Then
            Btn.Text = InstantText
        End If
    End Sub
End Class
