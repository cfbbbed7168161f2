Public Partial Class Controls_Head
    Inherits System.Web.UI.UserControl

End Class
