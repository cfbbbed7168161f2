Partial Public Class AdminLeft
    Inherits System.Web.UI.UserControl

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub cmdOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOut.Click
        ' This is the same logout as the admin header: Abandon runs before Redirect, and the path
        ' is relative to the hosting page.
        Session.Abandon()
        Response.Redirect("../SearchEngineAdmin/AdminLog.aspx")
    End Sub
End Class
