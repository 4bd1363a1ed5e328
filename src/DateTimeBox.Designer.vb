Partial Class DateTimeBox
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region " Windows Form Designer generated code "

    Public WithEvents box As DateTimeTextBox
    Public WithEvents AMPM As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.box = New DrareRen.DataGridColumns.DateTimeTextBox()
        Me.AMPM = New System.Windows.Forms.Label()
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.box, Me.AMPM})
        Me.SuspendLayout()
        '
        'box
        '
        Me.box.Dock = System.Windows.Forms.DockStyle.Fill
        Me.box.Visible = True
        '
        'AMPM
        '
        Me.AMPM.Dock = System.Windows.Forms.DockStyle.Right
        Me.AMPM.Width = 22
        Me.AMPM.Text = "AM"
        Me.AMPM.Visible = False
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
