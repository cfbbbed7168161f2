Imports System.Text.RegularExpressions
Imports Xunit

' A1-A5 in the admin console of the running site (start.sh: nginx on 127.0.0.1:8080 -> fastcgi-mono-server4),
' posting its forms back as a browser does.
Public Class AdminTests
    ''' <summary>
    ''' Relative paths given to Open resolve against this base.
    ''' </summary>
    Private Const Site As String = "http://127.0.0.1:8080/SearchEngineAdmin/"
    ''' <summary>
    ''' The cookie container carries the session across requests; xUnit makes a new instance for
    ''' each test, so each test logs in itself.
    ''' </summary>
    Private ReadOnly cookies As New System.Net.CookieContainer
    ''' <summary>
    ''' These hold the last response body and the final URL after redirects; Post reads both, so it
    ''' must follow the Open or Post that produced the form.
    ''' </summary>
    Friend page, url As String
    ' the site's ConfigPath (web.config: ../run/config/ from site/)
    Friend Shared ReadOnly DomainConfig As String = AppDomain.CurrentDomain.BaseDirectory + "/../../../run/config/DomainConfig/"

    ''' <summary>
    ''' Sends a GET, or a UTF-8 url-encoded POST when form is given; an absolute path passed from
    ''' Post replaces the base URL.
    ''' </summary>
    Friend Function Open(ByVal path As String, Optional ByVal form As String = Nothing) As String
        Dim req As System.Net.HttpWebRequest = CType(System.Net.WebRequest.Create(New Uri(New Uri(Site), path)), System.Net.HttpWebRequest)
        req.CookieContainer = cookies
        If form IsNot Nothing Then
            req.Method = "POST"
            req.ContentType = "application/x-www-form-urlencoded"
            Dim body As Byte() = System.Text.Encoding.UTF8.GetBytes(form)
            req.GetRequestStream().Write(body, 0, body.Length)
        End If
        ' GetResponse throws on an error status, which fails the test.
        Using res As System.Net.WebResponse = req.GetResponse(), reader As New System.IO.StreamReader(res.GetResponseStream())
            url = res.ResponseUri.ToString()
            page = reader.ReadToEnd()
        End Using
        Return page
    End Function

    ' The form's fields as the page shows them (text, hidden, ticked boxes, chosen options), then the given name/value pairs
    ' (Nothing leaves a field out, as an unticked box).
    Friend Function Post(ByVal ParamArray fields() As String) As String
        Dim form As New Dictionary(Of String, String)
        ' Attribute values may contain ">" because quoted strings are matched as a whole.
        For Each m As Match In Regex.Matches(page, "<input ((?:[^>""]|""[^""]*"")*)>")
            Dim a As String = m.Groups(1).Value
            Dim name As Match = Regex.Match(a, "name=""([^""]*)""")
            ' AndAlso binds tighter than OrElse: named fields that are not buttons or boxes are
            ' sent, and boxes only when "checked" appears. Submit buttons are left out so that
            ' only the button named in fields is posted, as a browser posts only the one clicked.
            If name.Success AndAlso Not Regex.IsMatch(a, "type=""(submit|checkbox|radio)""") OrElse a.Contains("checked") Then
                ' Values are HTML-decoded; an input with no value attribute posts an empty string.
                form(name.Groups(1).Value) = System.Net.WebUtility.HtmlDecode(Regex.Match(a, "value=""([^""]*)""").Groups(1).Value)
            End If
        Next
        ' A select posts its option marked selected, found only in ASP.NET's attribute order, or
        ' else its first option, as a browser would.
        For Each m As Match In Regex.Matches(page, "<select name=""([^""]*)""[^>]*>(.*?)</select>", RegexOptions.Singleline)
            Dim chosen As Match = Regex.Match(m.Groups(2).Value, "<option selected=""selected"" value=""([^""]*)""")
            If Not chosen.Success Then chosen = Regex.Match(m.Groups(2).Value, "value=""([^""]*)""")
            form(m.Groups(1).Value) = chosen.Groups(1).Value
        Next
        ' Pairs are applied in order, so a later pair overrides an earlier one, and Nothing
        ' removes the field.
        For i As Integer = 0 To fields.Length - 1 Step 2
            If fields(i + 1) Is Nothing Then form.Remove(fields(i)) Else form(fields(i)) = fields(i + 1)
        Next
        Dim body As New List(Of String)
        For Each f As KeyValuePair(Of String, String) In form
            body.Add(Uri.EscapeDataString(f.Key) + "=" + Uri.EscapeDataString(f.Value))
        Next
        ' Only the first form is used; its action is HTML-decoded, since ASP.NET writes "&amp;",
        ' and resolved against the current URL.
        Return Open(New Uri(New Uri(url), System.Net.WebUtility.HtmlDecode(Regex.Match(page, "<form [^>]*action=""([^""]*)""").Groups(1).Value)).ToString(), String.Join("&", body))
    End Function

    ''' <summary>
    ''' A successful login redirects to the domain list, so the final URL tells success from
    ''' failure.
    ''' </summary>
    Friend Function LogIn(ByVal password As String) As Boolean
        Open("AdminLog.aspx")
        Post("txtUserID", "admin", "txtPassword", password, "Button1", "登录")
        Return url.EndsWith("/DomainList.aspx")
    End Function

    ' A5's page: a domain stopped (status 2), so the spider leaves it alone.
    Friend Sub AddDomain(ByVal domain As String, ByVal ParamArray fields() As String)
        Open("DomainAdd.aspx")
        ' The extra fields are appended after these defaults, so Post's in-order overwrite lets a
        ' caller replace any default.
        Dim all As New List(Of String)(New String() {"txtDomain", domain, "txtName", domain, "txtParentDomain", "test", "ddlStatus", "2", "cmdAdd", "添加"})
        all.AddRange(fields)
        Post(all.ToArray())
    End Sub

    ''' <summary>
    ''' Collects the first cell of each data row; header cells are th, so they are not listed. The
    ''' tests also use this for other grids such as types and catalogues.
    ''' </summary>
    Friend Function ListedDomains() As List(Of String)
        Dim rows As New List(Of String)
        For Each m As Match In Regex.Matches(page, "<tr>\s*<td>([^<]*)</td>")
            rows.Add(m.Groups(1).Value)
        Next
        Return rows
    End Function

    ' A4's delete link of the row that lists the domain, on the current page of the list.
    Friend Sub DeleteDomain(ByVal domain As String)
        ' The row index counts only the current page of the grid, so the domain must be listed
        ' there.
        Post("__EVENTTARGET", "grdList", "__EVENTARGUMENT", "Delete$" & ListedDomains().IndexOf(domain))
    End Sub

    <Fact>
    Public Sub A1_LogInGoesToDomainListAndWrongPasswordAlerts()
        ' A wrong password stays on the login page and writes the alert script.
        Assert.False(LogIn("wrong"))
        Assert.Contains("<script>alert('用户名或密码错误')</script>", page)
        Assert.True(LogIn("admin888"))
    End Sub

    <Fact>
    Public Sub A2_LogOutEndsTheSessionAndReturnsToLogIn()
        LogIn("admin888")
        ' The logout control is raised as a postback through __EVENTTARGET.
        Post("__EVENTTARGET", "Adminhead1$cmdOut")
        Assert.EndsWith("/SearchEngineAdmin/AdminLog.aspx", url)
        Assert.Contains("name=""txtUserID""", page)
    End Sub

    <Fact>
    Public Sub A3_ChangedPasswordIsTheOneThatLogsIn()
        Assert.True(LogIn("admin888"))
        ' Finally restores admin888 even if an assertion fails, so the other tests can still log
        ' in.
        Try
            Open("PasswordUpdate.aspx")
            Post("txtPassword", "webtest1", "txtRePassword", "webtest1", "cmdAdd", "修改")
            Assert.Contains("已更新成功", page)
            Assert.False(LogIn("admin888"))
            Assert.True(LogIn("webtest1"))
        Finally
            Open("PasswordUpdate.aspx")
            Post("txtPassword", "admin888", "txtRePassword", "admin888", "cmdAdd", "修改")
        End Try
        Assert.True(LogIn("admin888"))
    End Sub

    <Fact>
    Public Sub A4_DomainListByStatusPagesAndDeletes()
        LogIn("admin888")
        Dim domains As New List(Of String)
        ' Eleven domains are one more than the ten rows on a page (asserted below), which forces a
        ' second page.
        For i As Integer = 1 To 11
            domains.Add("a4-" & i.ToString("00") & ".test")
            AddDomain(domains(i - 1))
        Next
        Open("DomainList.aspx")
        ' The status 0 list must not include the stopped domains just added.
        Post("__EVENTTARGET", "cmdStatus0")
        Assert.DoesNotContain("a4-01.test", ListedDomains())
        Post("__EVENTTARGET", "cmdStatus2")
        Dim listed As List(Of String) = ListedDomains()
        Assert.Equal(10, listed.Count)
        Post("__EVENTTARGET", "grdList", "__EVENTARGUMENT", "Page$2")
        listed.AddRange(ListedDomains())
        Assert.Empty(domains.FindAll(Function(d) Not listed.Contains(d)))
        For Each domain As String In domains
            Open("DomainList.aspx")
            Post("__EVENTTARGET", "cmdStatus2")
            ' Each delete shifts the rows, so the list is reopened for every domain and page 2 is
            ' used when the domain is not on page 1.
            If Not ListedDomains().Contains(domain) Then Post("__EVENTTARGET", "grdList", "__EVENTARGUMENT", "Page$2")
            DeleteDomain(domain)
            Assert.DoesNotContain(domain, ListedDomains())
            ' File.Delete does nothing when the file is already gone.
            System.IO.File.Delete(DomainConfig + domain + ".xml")
        Next
    End Sub

    <Fact>
    Public Sub A5_AddedDomainIsSavedWithItsConfigAndEdited()
        LogIn("admin888")
        ' An empty period fails the site's number check, which answers with an alert instead of
        ' saving.
        AddDomain("a5.test", "txtPeriods", "")
        Assert.Contains("<script>alert('周期和PR必须是数字')</script>", page)
        ' The first URL-parsing box is unticked and the photo one ticked; a successful add
        ' redirects to the domain's text-parsing page.
        AddDomain("a5.test", "cblUrlParsing$0", Nothing, "cblUrlParsing$1", "AnalysisManage.PhotoUrlParsing", "txtDomainFilters", "news/", "ddlIsFilter", "1")
        Assert.EndsWith("/DomainTextParsingConfig.aspx?Domain=a5.test", url)
        Dim file As String = DomainConfig + "a5.test.xml"
        Assert.Contains("<ClassName>AnalysisManage.PhotoUrlParsing</ClassName>", System.IO.File.ReadAllText(file))

        ' With Domain in the query the add page opens in edit mode, with the saved boxes ticked.
        Open("DomainAdd.aspx?Domain=a5.test")
        Assert.Contains("checked=""checked"" value=""AnalysisManage.PhotoUrlParsing""", page)
        Assert.DoesNotContain("checked=""checked"" value=""AnalysisManage.HtmlUrlParsing""", page)
        Assert.Contains("value=""AnalysisManage.FlashUrlParsing""", page)
        ' Clearing the filters must drop "news/" from the saved file.
        Post("txtName", "改名", "txtDomainFilters", "", "ddlIsFilter", "0", "cmdAdd", "修改")
        Assert.EndsWith("/DomainList.aspx", url)
        Assert.Contains("<td>a5.test</td><td>改名</td><td>2</td>", page)
        Assert.Contains("<Name>改名</Name>", System.IO.File.ReadAllText(file))
        Assert.DoesNotContain("news/", System.IO.File.ReadAllText(file))
        DeleteDomain("a5.test")
        System.IO.File.Delete(file)
    End Sub
End Class
