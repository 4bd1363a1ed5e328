Partial Class NumericTextBox
	Inherits System.Windows.Forms.TextBox

	Private tip As System.Windows.Forms.ToolTip
	Private components As System.ComponentModel.Container = Nothing

	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	Private Sub InitializeComponent()
		components = New System.ComponentModel.Container()
		tip = New System.Windows.Forms.ToolTip(components)
		Me.ResumeLayout()
	End Sub
End Class
