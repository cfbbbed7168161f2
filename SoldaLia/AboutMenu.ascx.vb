Public Partial Class Controls_AboutMenu
    Inherits System.Web.UI.UserControl

End Class
