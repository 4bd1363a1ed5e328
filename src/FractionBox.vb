' Lets a grid cell editor move the grid's current cell from the keyboard. ProcessKeyPreview
' watches key messages and records the wanted move as a keyword in Navigation. The Leave handler
' later reads that keyword, then either sets the DataGrid's current cell or sends Tab or
' Shift+Tab, and clears the keyword. The two handlers share Navigation and edge, so a move only
' happens when a key press has set the keyword before the control loses focus.
Imports System.ComponentModel

Partial Public Class FractionBox

    ''' <summary>
    ''' Pending move keyword, such as "RIGHT", "PGDN" or "HOME"; an empty string means the Leave
    ''' handler does nothing.
    ''' </summary>
    Private Navigation As String = ""
    ''' <summary>
    ''' Set by a first End, Home, Left or Right press with the caret already at the edge of the text.
    ''' Only a second such press leaves the cell.
    ''' </summary>
    Private edge As Boolean = False

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Records a move only while box.forNavigation is True and ignores character messages; the key
    ''' itself is always passed on, since the method returns False.
    ''' </summary>
    Protected Overrides Function ProcessKeyPreview(ByRef m As System.Windows.Forms.Message) As Boolean

        Try
            ' A character message (&H102) holds a character, not a key: "(" is 40 like Down.
            If box.forNavigation = True And m.Msg <> &H102 Then

                Dim cell As DataGridCell
                Select Case m.WParam.ToInt32()

                    Case Keys.Enter
                        MyBase.Finalize()
                        With CType(Me.Parent, DataGrid)
                            cell = .CurrentCell
                            ' With 4 visible columns, Enter in column 2 gives 2 + 1 = 3, so the
                            ' move is RIGHT; in column 3 it gives 4 and the move is DOWN.
                            If cell.ColumnNumber + 1 <> .VisibleColumnCount Then Navigation = "RIGHT" Else Navigation = "DOWN"
                        End With

                    Case Keys.Escape
                        MyBase.Finalize()
                        Navigation = ""

                    Case Keys.PageUp
                        With CType(Me.Parent, DataGrid)
                            ' On row 0 nothing is recorded, so PageUp stays inside the editor.
                            If .CurrentRowIndex > 0 Then MyBase.Finalize() : Navigation = "PGUP"
                        End With

                    Case Keys.PageDown
                        MyBase.Finalize() : Navigation = "PGDN"

                    Case Keys.End
                        If edge = True Then
                            With CType(Me.Parent, DataGrid)
                                cell = .CurrentCell
                                ' Jumps to the last column only when the cell is not already there
                                ' and the caret is still at or past the end of the text.
                                If cell.ColumnNumber + 1 <> .VisibleColumnCount And box.SelectionStart >= box.TextLength Then MyBase.Finalize() : Navigation = "END"
                            End With
                        ElseIf box.SelectionStart >= box.TextLength Then
                            edge = True
                        End If

                    Case Keys.Home
                        If edge = True Then
                            With CType(Me.Parent, DataGrid)
                                cell = .CurrentCell
                                If cell.ColumnNumber > 0 And box.SelectionStart = 0 Then MyBase.Finalize() : Navigation = "HOME"
                            End With
                        ElseIf box.SelectionStart = 0 Then
                            edge = True
                        End If

                    Case Keys.Left
                        If edge = True Then
                            With CType(Me.Parent, DataGrid)
                                cell = .CurrentCell
                                If cell.ColumnNumber > 0 And box.SelectionStart = 0 Then MyBase.Finalize() : Navigation = "LEFT"
                            End With
                            ' Cleared after the second press whether or not a move was recorded,
                            ' so the next Left needs another edge press first.
                            edge = False
                        ElseIf box.SelectionStart = 0 Then
                            edge = True
                        End If

                    Case Keys.Up
                        With CType(Me.Parent, DataGrid)
                            If .CurrentRowIndex > 0 Then MyBase.Finalize() : Navigation = "UP"
                        End With

                    Case Keys.Right
                        If edge = True Then
                            If box.SelectionStart >= box.TextLength Then MyBase.Finalize() : Navigation = "RIGHT"
                            edge = False
                        ElseIf box.SelectionStart >= box.TextLength Then
                            edge = True
                        End If

                    Case Keys.Down
                        MyBase.Finalize() : Navigation = "DOWN"

                End Select
            End If

            ' Set again after each message, so the next key is inspected.
            box.forNavigation = True

        Catch ex As Exception
        End Try

        Return False
    End Function

    Private Sub FractionBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Leave
        Try
            Dim column As Integer
            Dim row As Integer

            If Navigation <> "" Then

                With CType(Me.Parent, DataGrid)
                    row = .CurrentRowIndex
                    Dim cell As DataGridCell = .CurrentCell
                    column = cell.ColumnNumber

                    Select Case Navigation

                        ' Page moves shift the row by the visible row count; from row 12 with 10
                        ' visible rows, PGUP gives row 2 and PGDN gives row 22.
                        Case Is = "PGUP"
                            row = row - .VisibleRowCount

                        Case Is = "PGDN"
                            row = row + .VisibleRowCount

                        Case Is = "END"
                            column = .VisibleColumnCount - 1

                        Case Is = "HOME"
                            column = 0

                        Case Is = "LEFT"
                            ' Sideways moves go through Shift+Tab or Tab instead of a new cell and
                            ' return early, so Navigation is cleared here rather than at the end.
                            System.Windows.Forms.SendKeys.Send("+{TAB}")
                            Navigation = ""
                            Exit Sub

                        Case Is = "UP"
                            row = row - 1

                        Case Is = "RIGHT"
                            System.Windows.Forms.SendKeys.Send("{TAB}")
                            Navigation = ""
                            Exit Sub

                        Case Is = "DOWN"
                            row = row + 1

                    End Select

                    ' The column is kept for vertical moves and the row is kept for END and HOME;
                    ' if an exception is thrown here, the Catch discards it and Navigation keeps
                    ' its keyword.
                    .CurrentCell = New DataGridCell(row, column)
                    .Refresh()
                End With
                Navigation = ""

            End If
        Catch ex As Exception
        End Try
    End Sub

End Class
