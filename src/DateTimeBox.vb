''' <summary>
''' An editing control hosted in a DataGrid cell that turns navigation keys into cell moves.
''' ProcessKeyPreview inspects each key message, records the intended move as a word in Navigation
''' and calls Finalize. The Leave handler later reads that word, works out the target row or column
''' from the grid's current cell, and either sets CurrentCell or sends Tab or Shift+Tab, then clears
''' Navigation. The edge flag carries state between two presses of End, Home, Left or Right. Both
''' handlers cast Parent to DataGrid, and any exception in them is swallowed.
''' </summary>
Public Class DateTimeBox

    ''' <summary>
    ''' Pending move word, empty when Leave should do nothing; set by ProcessKeyPreview and cleared
    ''' by Leave once used.
    ''' </summary>
    Dim Navigation As String = ""
    ''' <summary>
    ''' True after a first End, Home, Left or Right press found the caret at the matching end; Left
    ''' and Right reset it on the second press, while End and Home leave it set.
    ''' </summary>
    Dim edge As Boolean = False

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private Sub AMPM_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AMPM.Click
        ' Any text other than "AM", including empty, becomes "AM".
        Me.AMPM.Text = IIf(AMPM.Text = "AM", "PM", "AM")
    End Sub

    ''' <summary>
    ''' Always returns False, so the key is still passed on after it has been inspected here.
    ''' </summary>
    Protected Overrides Function ProcessKeyPreview(ByRef m As System.Windows.Forms.Message) As Boolean

        Try

            ' A character message (&H102) holds a character, not a key: "(" is 40 like Down.
            If Me.box.forNavigation And m.Msg <> &H102 Then
                Select Case m.WParam.ToInt32
                    Case Keys.Enter : Me.Finalize()
                            Dim MyDG As DataGrid = DirectCast(Me.Parent, DataGrid)
                            Dim MyDGC As DataGridCell = MyDG.CurrentCell
                            ' Enter moves right, except on the last visible column, where it moves
                            ' down to the next row instead.
                            If MyDGC.ColumnNumber + 1 <> MyDG.VisibleColumnCount Then Me.Navigation = "RIGHT" Else Me.Navigation = "DOWN"
                    Case Keys.Escape : Me.Finalize()
                            Me.Navigation = ""
                    Case Keys.PageUp : Dim MyDG As DataGrid = DirectCast(Me.Parent, DataGrid)
                            ' On the first row Page Up does nothing and Navigation is left as it
                            ' was.
                            If MyDG.CurrentRowIndex > 0 Then Me.Finalize() : Me.Navigation = "PGUP"
                    Case Keys.PageDown : Me.Finalize()
                            Me.Navigation = "PGDN"
                    ' End, Home and Left need two presses. The first arms edge at the end the key
                    ' moves to, and the second moves only if the caret is still there.
                    Case Keys.End : If Me.edge = True Then
                                Dim MyDG As DataGrid = DirectCast(Me.Parent, DataGrid)
                                Dim MyDGC As DataGridCell = MyDG.CurrentCell
                                ' The second End jumps to the last visible column unless the cell
                                ' is already there.
                                If MyDGC.ColumnNumber + 1 <> MyDG.VisibleColumnCount And Me.box.SelectionStart >= Me.box.TextLength Then Me.Finalize() : Me.Navigation = "END"
                            Else
                                If Me.box.SelectionStart >= Me.box.TextLength Then Me.edge = True
                            End If
                    Case Keys.Home : If Me.edge = True Then
                                Dim MyDG As DataGrid = DirectCast(Me.Parent, DataGrid)
                                Dim MyDGC As DataGridCell = MyDG.CurrentCell
                                ' Home and Left act only when the caret is at position 0 and the
                                ' cell is not in the first column.
                                If MyDGC.ColumnNumber > 0 And Me.box.SelectionStart = 0 Then Me.Finalize() : Me.Navigation = "HOME"
                            Else
                                If Me.box.SelectionStart = 0 Then Me.edge = True
                            End If
                    Case Keys.Left : If Me.edge = True Then
                                Dim MyDG As DataGrid = DirectCast(Me.Parent, DataGrid)
                                Dim MyDGC As DataGridCell = MyDG.CurrentCell
                                If MyDGC.ColumnNumber > 0 And Me.box.SelectionStart = 0 Then Me.Finalize() : Me.Navigation = "LEFT"
                                Me.edge = False
                            Else
                                If Me.box.SelectionStart = 0 Then Me.edge = True
                            End If
                    Case Keys.Up : Dim MyDG As DataGrid = DirectCast(Me.Parent, DataGrid)
                            If MyDG.CurrentRowIndex > 0 Then Me.Finalize() : Me.Navigation = "UP"
                    Case Keys.Right : If Me.edge = True Then
                                If Me.box.SelectionStart >= Me.box.TextLength Then Me.Finalize() : Me.Navigation = "RIGHT"
                                Me.edge = False
                            Else
                                If Me.box.SelectionStart >= Me.box.TextLength Then Me.edge = True
                            End If
                    Case Keys.Down : Me.Finalize()
                            Me.Navigation = "DOWN"
                End Select
            End If
            ' Set again after every message, character messages included, so the next key is
            ' checked.
            box.forNavigation = True

        Catch ex As Exception : End Try

        Return False

    End Function

    Private Sub DateTimeBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Leave

        Try

            If Me.Navigation <> "" Then
                Dim MyDG As DataGrid = DirectCast(Me.Parent, DataGrid)
                Dim RowNumber As Integer = MyDG.CurrentRowIndex
                Dim ColumnNumber As Integer = MyDG.CurrentCell.ColumnNumber

                Select Case Me.Navigation
                    ' Paging moves by the number of visible rows, e.g. from row 12 with 10 visible
                    ' rows, Page Up goes to row 2.
                    Case "PGUP" : RowNumber -= MyDG.VisibleRowCount
                    Case "PGDN" : RowNumber += MyDG.VisibleRowCount
                    Case "END" : ColumnNumber = MyDG.VisibleColumnCount - 1
                    Case "HOME" : ColumnNumber = 0
                    ' Sideways moves send Tab keystrokes instead of setting CurrentCell, and
                    ' Navigation is cleared before the early exit.
                    Case "LEFT" : SendKeys.Send("+{TAB}") : Me.Navigation = "" : Exit Sub
                    Case "UP" : RowNumber -= 1
                    Case "RIGHT" : SendKeys.Send("{TAB}") : Me.Navigation = "" : Exit Sub
                    Case "DOWN" : RowNumber += 1
                End Select

                ' Assigning a new DataGridCell applies the computed position, and Refresh redraws
                ' the grid.
                MyDG.CurrentCell = New DataGridCell(RowNumber, ColumnNumber)
                MyDG.Refresh()

                Me.Navigation = ""

            End If

        Catch ex As Exception : End Try

    End Sub

End Class
