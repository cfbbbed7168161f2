''' <summary>
''' A page class with no behavior beyond its markup. It has no about menu field, only head, header,
''' footer and form, which ASP.NET binds by ID. IRequiresSessionState gives read-write session
''' access, and the two getters cast the context's profile and application instance to typed forms.
''' </summary>
Public Class about2_BuySOPI
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents Head2 As Global.Controls_head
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
