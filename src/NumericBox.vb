' Turns arrow, paging, Home, End, Enter and Escape keys pressed in an editor hosted by a DataGrid
' into moves between cells. ProcessKeyPreview only records a direction token in Navigation.
' NumericBox_Leave reads that token when focus leaves the control, then either moves the grid's
' current cell or sends Tab or Shift+Tab, and clears the token. Home, End, Left and Right use edge
' so that a move needs a second press with the caret already at the text's edge, which leaves the
' caret free to move inside the text.
Option Strict On
Option Explicit On 

Public Class NumericBox
	''' <summary>
	''' Holds the pending move: "", "PGUP", "PGDN", "END", "HOME", "LEFT", "UP", "RIGHT" or "DOWN".
	''' When it is empty, the Leave handler does nothing.
	''' </summary>
	Private Navigation As String = ""
	''' <summary>
	''' Set by a Home, End, Left or Right press made while the caret is already at the matching edge
	''' of the text. A later press of such a key can then record a move.
	''' </summary>
	Private edge As Boolean = False

	Public Sub New()
		MyBase.New()
		InitializeComponent()

	End Sub

	Protected Overrides Function ProcessKeyPreview(ByRef m As System.Windows.Forms.Message) As Boolean
		Try
			' If a Char of KeyPress event process show messages and navigation. A character
			' message (&H102) holds a character, not a key: "(" is 40 like Down.
			If box.forNavigation = True And m.Msg <> &H102 Then
				Select Case m.WParam.ToInt32
					Case Keys.Enter
						Finalize()
						Dim g As System.Windows.Forms.DataGrid = DirectCast(Me.Parent, System.Windows.Forms.DataGrid)
						Dim c As System.Windows.Forms.DataGridCell
						c = g.CurrentCell
						' Enter moves right unless the cell is in the last visible column. With 4
						' visible columns, column 3 gives 3 + 1 = 4, so DOWN is recorded.
						If c.ColumnNumber + 1 <> g.VisibleColumnCount Then
							Navigation = "RIGHT"
						Else
							Navigation = "DOWN"
						End If
					Case Keys.Escape
						Finalize()
						Navigation = ""
					Case Keys.PageUp
						Dim g As System.Windows.Forms.DataGrid = DirectCast(Me.Parent, System.Windows.Forms.DataGrid)
						' Page Up and Up record nothing while the grid is on row 0.
						If g.CurrentRowIndex > 0 Then
							Finalize()
							Navigation = "PGUP"
						End If
					Case Keys.PageDown
						Finalize()
						Navigation = "PGDN"
					Case Keys.End
						' End records a move only from a column before the last visible one, with
						' the caret at the end of the text. Home and End leave edge set
						' afterwards, while Left and Right clear it.
						If edge = True Then
							Dim g As System.Windows.Forms.DataGrid = DirectCast(Me.Parent, System.Windows.Forms.DataGrid)
							Dim c As System.Windows.Forms.DataGridCell
							c = g.CurrentCell
							If c.ColumnNumber + 1 <> g.VisibleColumnCount = True And box.SelectionStart >= box.TextLength Then
								Finalize()
								Navigation = "END"
							End If
						Else
							If box.SelectionStart >= box.TextLength Then
								edge = True
							End If
						End If
					Case Keys.Home
						If edge = True Then
							Dim g As System.Windows.Forms.DataGrid = DirectCast(Me.Parent, System.Windows.Forms.DataGrid)
							Dim c As System.Windows.Forms.DataGridCell = g.CurrentCell
							If c.ColumnNumber > 0 = True And box.SelectionStart = 0 Then
								Finalize()
								Navigation = "HOME"
							End If
						Else
							If box.SelectionStart = 0 Then
								edge = True
							End If
						End If
					Case Keys.Left
						If edge = True Then
							Dim g As System.Windows.Forms.DataGrid = DirectCast(Me.Parent, System.Windows.Forms.DataGrid)
							Dim c As System.Windows.Forms.DataGridCell = g.CurrentCell
							If c.ColumnNumber > 0 = True And box.SelectionStart = 0 Then
								Finalize()
								Navigation = "LEFT"
							End If
							edge = False
						Else
							If box.SelectionStart = 0 Then
								edge = True
							End If
						End If
					Case Keys.Up
						Dim g As System.Windows.Forms.DataGrid = DirectCast(Me.Parent, System.Windows.Forms.DataGrid)
						If g.CurrentRowIndex > 0 Then
							Finalize()
							Navigation = "UP"
						End If
					Case Keys.Right
						If edge = True Then
							If box.SelectionStart >= box.TextLength Then
								Finalize()
								Navigation = "RIGHT"
							End If
							edge = False
						Else
							If box.SelectionStart >= box.TextLength Then
								edge = True
							End If
						End If
					Case Keys.Down
						Finalize()
						Navigation = "DOWN"
				End Select
			End If
			' Re-armed after every previewed message, whether or not a key matched.
			box.forNavigation = True
		Catch exc As Exception
		End Try
		' Returning False leaves the message unhandled, so the editor still receives every key,
		' including keys that recorded a move.
		Return False
	End Function


	Private Sub NumericBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Leave
		Try ' Fast fix for Control.Leave then click on DataGrid Icon
			' Moves are applied here rather than in ProcessKeyPreview. Any exception, such as a
			' parent that is not a DataGrid, is discarded and leaves Navigation as it was.
			If Navigation <> "" Then
				Dim g As System.Windows.Forms.DataGrid = DirectCast(Me.Parent, System.Windows.Forms.DataGrid)
				Dim r As Integer = g.CurrentRowIndex
				Dim c As System.Windows.Forms.DataGridCell
				c = g.CurrentCell
				Dim col As Integer = c.ColumnNumber
				Select Case Navigation
					' Page moves shift the row by the visible row count. For PGDN, row 5 with 10
					' visible rows becomes row 15.
					Case "PGUP" : r -= g.VisibleRowCount
					Case "PGDN" : r += g.VisibleRowCount
					Case "END" : col = g.VisibleColumnCount - 1
					Case "HOME" : col = 0
					' Left and Right hand the move to the grid's own Tab handling and return
					' before CurrentCell is assigned.
					Case "LEFT" : SendKeys.Send("+{TAB}") : Navigation = "" : Exit Sub
					Case "UP" : r -= 1
					Case "RIGHT" : SendKeys.Send("{TAB}") : Navigation = "" : Exit Sub
					Case "DOWN" : r += 1
				End Select
				g.CurrentCell = New System.Windows.Forms.DataGridCell(r, col)
				g.Refresh()
				Navigation = ""
			End If
		Catch exc As Exception
		End Try
	End Sub

End Class
