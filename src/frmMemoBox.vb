Public Class frmMemoBox

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub frmMemoBox_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        If Visible Then Panel1.Height = Me.Height - 58
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Me.Close()
    End Sub

End Class
