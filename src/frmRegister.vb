''' <summary>
''' Shows a message that the evaluation has expired and offers links that pass a web or mail address
''' to the system shell through Process.Start. curAppName fills the message, the warning titles and
''' the mail subject, and frmNumber is appended to the purchase address. Each link handler closes
''' the form only when the launch does not throw. Any exception shows the same warning and leaves
''' the form open.
''' </summary>
Public Class frmRegister
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Public, so a caller can replace it, but the label only uses it if it is set before Load.
    ''' </summary>
    Public curAppName As String = "DataGridColumns assembly"
    Public frmNumber As String = "YOUR_PRODUCT_ID"

    Private Sub frmRegister_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The label is built once on Load, so a later change to curAppName does not update it.
        Label1.Text = "Sorry, your evaluation version of DrareRen " & curAppName & " is expired. Please note that " & curAppName & " is shareware. This software has become a Demo. You can either register it or browse the Demo version. If you like to use " & curAppName & " please buy retail version."
    End Sub

    Private Sub lnkLabel_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkLabel.LinkClicked
        Try
            ' frmNumber is concatenated as-is into the query string when lnkLabel is clicked.
            System.Diagnostics.Process.Start("http://www.regsoft.net/purchase.php3?productid=" + frmNumber)
            Me.Close()
        Catch ex As Exception
            MessageBox.Show("Internet connection problem!", curAppName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub LinkLabel2_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel2.LinkClicked
        Try
            System.Diagnostics.Process.Start("http://www.drareren.com")
            Me.Close()
        Catch ex As Exception
            MessageBox.Show("Internet connection problem!", curAppName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Try
            ' curAppName goes into the subject unescaped, so its spaces appear literally in the
            ' mail link.
            System.Diagnostics.Process.Start("mailto:obdaren@drareren.com?subject=" + curAppName + " feedback&body=Hello Obdaren,")
            Me.Close()
        Catch ex As Exception
            MessageBox.Show("Internet connection problem!", curAppName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub
End Class
