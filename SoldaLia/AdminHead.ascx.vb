Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class AdminHead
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

    Protected Sub cmdOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOut.Click
        ' Abandon must run before Redirect, which ends the response; the relative path resolves
        ' from the hosting page's folder.
        Session.Abandon()
        Response.Redirect("../SearchEngineAdmin/AdminLog.aspx")
    End Sub
End Class
