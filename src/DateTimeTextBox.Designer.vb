Partial Class DateTimeTextBox
    Inherits System.Windows.Forms.TextBox

    ' Control overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub


    ' Required by the Windows Form Designer
    Private components As System.ComponentModel.Container = Nothing

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.  
    ' Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.tip = New System.Windows.Forms.ToolTip(Me.components)
        '
        'DateTimeTextBox
        '
        Me.ResumeLayout()

    End Sub
    Private tip As System.Windows.Forms.ToolTip
End Class
