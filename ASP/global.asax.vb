' Rewrites incoming .shtml article and photo URLs to ArticleDetail.aspx or PhotoDetail.aspx,
' passing the static file's relative location as the SavePath query value. Only
' Application_BeginRequest has code. The IsServer app setting decides two things: whether the
' paths are matched at the site root or after any leading segments, and which target page prefix
' is used.
Imports System
Imports System.Web
Imports System.Web.HttpContext
Imports System.Web.Security
Imports System.Web.SessionState
Imports System.Configuration
Imports System.IO
Imports System.Text.RegularExpressions

Namespace ASP
Public Class global_asax
    Inherits HttpApplication

    Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the application is started
    End Sub

    Sub Application_End(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the application ends
    End Sub

    Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when an error occurs
    End Sub

    Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the session is started
    End Sub

    Sub Session_End(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the session ends
    End Sub


    ''' <summary>
    ''' Runs before each request is handled. Requests whose lowercased extension isn't .shtml pass
    ''' through unchanged.
    ''' </summary>
    Protected Sub Application_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)
        Dim AbsolutePath As String
        Dim currentExtension As String
        Dim usrURL = New Uri(Current.Request.Url.ToString)
        AbsolutePath = usrURL.AbsolutePath
        '对于像 /SearchEngineweb/shtml/时政/2013/0924/20780.html 这样的时事文章详情请求将被重写
        currentExtension = IO.Path.GetExtension(AbsolutePath).ToLower
        If currentExtension <> ".shtml" Then
        Else
            Dim isServer As Double
            ' Only the value 1 selects the root-relative patterns and the /Search targets. Any
            ' other number takes the prefix-tolerant branch with the /SearchEngineweb targets.
            isServer = CDbl(System.Configuration.ConfigurationManager.AppSettings("IsServer"))
            If isServer = 1 Then
                Dim m As Match = Regex.Match(AbsolutePath, "\/shtml\/", RegexOptions.IgnoreCase Or RegexOptions.Compiled)
                If m.Success Then
                    ' A year folder right after /shtml/ (matched case-sensitively here) decides
                    ' the format. Dated paths lose the whole /shtml/ segment and use backslashes;
                    ' others keep their leading slash and forward slashes.
                    Dim n = Regex.Match(AbsolutePath, "\/shtml\/20[0-9]{2}\/")
                    If n.Success Then
                        AbsolutePath = Regex.Replace(AbsolutePath, "\/shtml\/", "", RegexOptions.IgnoreCase Or RegexOptions.Compiled).Replace("/", "\")
                    Else
                        AbsolutePath = Regex.Replace(AbsolutePath, "\/shtml", "", RegexOptions.IgnoreCase Or RegexOptions.Compiled)
                    End If
                    ' Drops the six-character .shtml suffix, so /shtml/2013/0924/20780.shtml
                    ' becomes 2013\0924\20780.
                    AbsolutePath = AbsolutePath.Substring(0, AbsolutePath.Length - 6)
                    ' UrlEncode lets the slashes and backslashes travel inside a single query
                    ' value.
                    Current.RewritePath("/Search/ArticleDetail.aspx?SavePath=" + Server.UrlEncode(AbsolutePath))
                Else
                    ' searchphotoshtml类型
                    Dim mphoto As Match = Regex.Match(AbsolutePath, "\/photoshtml\/", RegexOptions.IgnoreCase Or RegexOptions.Compiled)
                    If mphoto.Success Then
                        AbsolutePath = Regex.Replace(AbsolutePath, "\/photoshtml\/", "", RegexOptions.IgnoreCase Or RegexOptions.Compiled)
                        ' Photo paths get backslashes whether or not they contain a year folder.
                        AbsolutePath = AbsolutePath.Substring(0, AbsolutePath.Length - 6).Replace("/", "\")
                        Current.RewritePath("/Search/PhotoDetail.aspx?SavePath=" + Server.UrlEncode(AbsolutePath))
                    End If
                End If
            Else
                ' The lazy .*? prefix lets /shtml/ sit anywhere in the path, and Replace then
                ' deletes everything up to and including it. For example,
                ' /SearchEngineweb/shtml/2013/0924/20780.shtml yields 2013\0924\20780.
                Dim m As Match = Regex.Match(AbsolutePath, ".*?\/shtml\/", RegexOptions.IgnoreCase Or RegexOptions.Compiled)
                If m.Success Then
                    Dim n = Regex.Match(AbsolutePath, ".*?\/shtml\/20[0-9]{2}\/")
                    If n.Success Then
                        AbsolutePath = Regex.Replace(AbsolutePath, ".*?\/shtml\/", "", RegexOptions.IgnoreCase Or RegexOptions.Compiled).Replace("/", "\")
                    Else
                        AbsolutePath = Regex.Replace(AbsolutePath, ".*?\/shtml", "", RegexOptions.IgnoreCase Or RegexOptions.Compiled)
                    End If
                    AbsolutePath = AbsolutePath.Substring(0, AbsolutePath.Length - 6)
                    Current.RewritePath("/SearchEngineweb/Search/ArticleDetail.aspx?SavePath=" + Server.UrlEncode(AbsolutePath))
                Else
                    ' searchphotoshtml类型
                    Dim mphoto As Match = Regex.Match(AbsolutePath, ".*?\/photoshtml\/", RegexOptions.IgnoreCase Or RegexOptions.Compiled)
                    If mphoto.Success Then
                        ' As in the root branch, everything up to and including /photoshtml/ is
                        ' removed before the suffix is cut and slashes become backslashes.
                        AbsolutePath = Regex.Replace(AbsolutePath, ".*?\/photoshtml\/", "", RegexOptions.IgnoreCase Or RegexOptions.Compiled)
                        AbsolutePath = AbsolutePath.Substring(0, AbsolutePath.Length - 6).Replace("/", "\")
                        Current.RewritePath("/SearchEngineweb/Search/PhotoDetail.aspx?SavePath=" + Server.UrlEncode(AbsolutePath))
                    End If
                End If
            End If
        End If

    End Sub

End Class
End Namespace
