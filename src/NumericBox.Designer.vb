Partial Class NumericBox
	Inherits System.Windows.Forms.UserControl

	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	' Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public WithEvents box As NumericTextBox

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.box = New DrareRen.DataGridColumns.NumericTextBox
		Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.box})
		Me.SuspendLayout()
		'
		'box
		'
		Me.box.Dock = System.Windows.Forms.DockStyle.Fill
		Me.box.Visible = True
		Me.ResumeLayout(False)

	End Sub
End Class
