Public Partial Class Controls_Foot
    Inherits System.Web.UI.UserControl

End Class
