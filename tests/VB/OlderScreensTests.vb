Imports Xunit

' A10, A11 and the older screens with the left menu, in the running site; the rest of AdminTests (its
' Open / Post / LogIn helpers) is in AdminTests.vb.
Partial Public Class AdminTests
    ''' <summary>
    ''' The blocked domain is added, found by a prefix search, and deleted from the results.
    ''' </summary>
    <Fact>
    Public Sub A10_BlockedDomainIsAddedFoundAndDeleted()
        LogIn("admin888")
        Open("ShieldDomain.aspx")
        Post("txtKeyword", "a10.test", "Button1", "添加")
        Post("txtKeyword", "a10.", "Button2", "搜索")
        Assert.Contains("<td>a10.test</td>", page)
        ' Delete$0 takes the first result row, which the prefix search is expected to leave as
        ' a10.test.
        Post("__EVENTTARGET", "grdList", "__EVENTARGUMENT", "Delete$0")
        Assert.DoesNotContain("<td>a10.test</td>", page)
    End Sub

    <Fact>
    Public Sub A11_DomainAdminListsByStatusAndKeywordEditsAndDeletes()
        LogIn("admin888")
        ' AddDomain saves the domain as stopped (status 2), so only the status 2 search finds it.
        AddDomain("a11.test")
        Open("UrlAdmin.aspx")
        ' The status 0 search must come back empty because a11.test is stopped.
        Post("ddlStatus", "0", "txtKeyword", "a11.", "Button2", "搜索")
        Assert.Empty(ListedDomains())
        ' The keyword is not named here; Post carries it over from the text box the page sent
        ' back.
        Post("ddlStatus", "2", "Button2", "搜索")
        Assert.Equal(New String() {"a11.test"}, ListedDomains())
        Assert.Contains("href=""DomainUrl.aspx?Domain=a11.test""", page)
        ' Edit on a row redirects to the domain's add page in edit mode.
        Post("__EVENTTARGET", "grdList", "__EVENTARGUMENT", "Edit$0")
        Assert.EndsWith("/DomainAdd.aspx?Domain=a11.test", url)
        Open("UrlAdmin.aspx")
        Post("ddlStatus", "2", "txtKeyword", "a11.", "Button2", "搜索")
        Post("__EVENTTARGET", "grdList", "__EVENTARGUMENT", "Delete$0")
        Assert.Empty(ListedDomains())
        ' The config file is removed separately; File.Delete does nothing when it is already gone.
        System.IO.File.Delete(DomainConfig + "a11.test.xml")
    End Sub

    <Fact>
    Public Sub OlderScreensOpenWithHeadLeftMenuAndFoot()
        LogIn("admin888")
        ' the admin Default.aspx writes the IsDebug setting ahead of its page
        Open("Default.aspx")
        Assert.StartsWith("0", page)
        Assert.Contains("<title>调试</title>", page)
        ' These two screens use the older layout with the head, the left menu and the foot.
        For Each p As String In New String() {"DomainLog.aspx", "DomainUrl.aspx?Domain=a11.test"}
            Open(p)
            Assert.Contains("修改密码</a> |", page)
            Assert.Contains("<a href=""DomainLog.aspx"">域名日志</a><br />", page)
            Assert.Contains("后台管理", page)
        Next
        ' The left menu's logout control must also end the session and return to the login page.
        Post("__EVENTTARGET", "Adminleft1$cmdOut")
        Assert.EndsWith("/SearchEngineAdmin/AdminLog.aspx", url)
    End Sub
End Class
