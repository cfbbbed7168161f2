''' <summary>
''' Holds declarations only, so the page's output comes entirely from its markup. The five
''' WithEvents fields, including the about menu, are set by ASP.NET from controls with those IDs.
''' The marker interface turns on read-write session state, and the typed properties cast the
''' context's profile and global application object.
''' </summary>
Public Class about2_Analysis
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents Head2 As Global.Controls_head
    Protected WithEvents AboutMenu1 As Global.SoldaLia.Controls_AboutMenu
    Protected WithEvents Foot1 As Global.SoldaLia.Controls_Foot
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Protected ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property
End Class
