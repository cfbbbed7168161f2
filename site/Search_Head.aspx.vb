Partial Public Class Search_Head
    Inherits System.Web.UI.Page

End Class
