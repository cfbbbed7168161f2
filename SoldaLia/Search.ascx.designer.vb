Option Strict On
Option Explicit On


Partial Public Class Controls_Search

    '''<summary>
    '''ddlParsingType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlParsingType As Global.System.Web.UI.WebControls.DropDownList
End Class
