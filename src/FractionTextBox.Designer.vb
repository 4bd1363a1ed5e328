Partial Public Class FractionTextBox

    Private components As System.ComponentModel.Container = Nothing

    Private tip As System.Windows.Forms.ToolTip

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.tip = New System.Windows.Forms.ToolTip(Me.components)
        '
        'FractionTextBox
        '
        Me.ResumeLayout()
    End Sub
End Class
