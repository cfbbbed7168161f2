Imports Xunit

' A6-A9 in the admin console of the running site, posted back with AdminTests' helpers.
Public Class ParsingSetupTests
    Private ReadOnly site As New AdminTests
    Private Shared ReadOnly Config As String = AdminTests.DomainConfig + "../"
    Private Const Sample As String = "http://127.0.0.1:8081/news/beijing.html"

    ' SqlHelper reads its connection from the tests' ConfigPath.
    Public Sub New()
        WebHelperTests.PrepareConfig()
    End Sub

    Private Function Saved(ByVal file As String) As String
        Return If(System.IO.File.Exists(Config + file), System.IO.File.ReadAllText(Config + file), "")
    End Function

    ' A4's delete of a stopped (status 2) domain, and its config file
    Private Sub RemoveDomain(ByVal domain As String)
        site.Open("DomainList.aspx")
        site.Post("__EVENTTARGET", "cmdStatus2")
        site.DeleteDomain(domain)
        System.IO.File.Delete(Config + "DomainConfig/" + domain + ".xml")
    End Sub

    ' A6: one rule from the value alone (Title), one from begin/end (Area), one across tags (Content, mode 区间);
    ' the test puts each value in the end box; save writes them; the type is then deleted from the domain.
    <Fact>
    Public Sub A6_RulesMadeFromTheSamplePageAreTestedAndSaved()
        site.LogIn("admin888")
        site.AddDomain("a6.test")
        Try
            site.Post("rblParsingType", "Article")
            site.Post("txtUrl", Sample, "cmdCreateRule", "生成表达式", "gdvField$ctl02$txtEnd", "北京春季花展开幕",
                      "gdvField$ctl03$txtBegin", "今年的春季花展", "gdvField$ctl03$txtEnd", "前来观赏。", "gdvField$ctl03$ddlCreateMode", "1",
                      "gdvField$ctl04$txtBegin", "<span class=""area"">", "gdvField$ctl04$txtEnd", "</span>")
            site.Post("cmdTest", "测试表达式")
            Assert.Contains("value=""北京"" name=""gdvField$ctl04$txtEnd""", site.page)
            site.Post("cmdSave", "保存")
            Dim file As String = Saved("DomainConfig/a6.test.xml")
            Assert.Contains("<Parameters>&lt;title&gt;(?&lt;value&gt;.*?)\ -\ 城市新闻网&lt;/title&gt;</Parameters>", file)
            Assert.Contains("<Parameters>&lt;div\ class=""content""&gt;(?&lt;value&gt;.*?)&lt;/div&gt;</Parameters>", file)
            Assert.Contains("<Parameters>&lt;span\ class=""area""&gt;(?&lt;value&gt;.*?)&lt;/span&gt;</Parameters>", file)
            site.Open("DomainTextParsingConfig.aspx?Domain=a6.test")
            site.Post("__EVENTTARGET", "GridView1", "__EVENTARGUMENT", "Delete$0")
            Assert.DoesNotContain("<Name>Article</Name>", Saved("DomainConfig/a6.test.xml"))
        Finally
            RemoveDomain("a6.test")
        End Try
    End Sub

    ' A6 groups: the first group added becomes the primary one; the second is edited (renamed), linked from the primary
    ' group and given a field, which shows in its group when the type is chosen again; then it is deleted.
    <Fact>
    Public Sub A6_FieldGroupsAndTheirLinksAreSaved()
        site.LogIn("admin888")
        site.AddDomain("a6g.test")
        Try
            site.Post("rblParsingType", "Article")
            site.Post("rblGetMode", "1")
            site.Post("txtGroupName", "正文", "cmdGroupAdd", "添加组")
            site.Post("txtGroupName", "评论", "txtUrlFilter", "comment", "cmdGroupAdd", "添加组")
            site.Post("__EVENTTARGET", "gdvGroup", "__EVENTARGUMENT", "Edit$1")
            site.Post("txtGroupName", "回复", "txtUrlFilter", "comment,reply", "cmdGroupAdd", "修改组")
            site.Post("gdvGroupLink$ctl02$txtBegin", "<a class=""more"" href=""", "gdvGroupLink$ctl02$txtEnd", """",
                      "gdvGroupLink$ctl02$ddlMatchMode", "0", "gdvField$ctl04$ddlGroupList", "回复",
                      "gdvField$ctl04$txtParameters", "<span>(?<value>.*?)</span>", "cmdSave", "保存")
            Dim file As String = Saved("DomainConfig/a6g.test.xml")
            Assert.Matches("<AssociateFields>\s*<TextFieldBase>\s*<MatchMode>General</MatchMode>(.|\n)*<Name>回复</Name>", file)
            Assert.Matches("<Name>Area</Name>(.|\n)*<string>reply</string>(.|\n)*<Name>回复</Name>", file)
            site.Open("DomainTextParsingConfig.aspx?Domain=a6g.test")
            site.Post("rblParsingType", "Article")
            Assert.Matches("name=""gdvField\$ctl04\$ddlGroupList""[^>]*>\s*<option value=""正文"">正文</option>\s*<option selected=""selected"" value=""回复"">", site.page)
            site.Post("__EVENTTARGET", "gdvGroup", "__EVENTARGUMENT", "Delete$1")
            Assert.DoesNotContain("<string>reply</string>", Saved("DomainConfig/a6g.test.xml"))
        Finally
            RemoveDomain("a6g.test")
        End Try
    End Sub

    ' A6 sample page behind the domain's login: the login form is posted first (user&password&parameters) and
    ' its cookie goes with the page request; no URL gives the page's alert; clear empties begin and end.
    <Fact>
    Public Sub A6_SamplePageIsFetchedWithTheDomainsLogin()
        Dim listener As New System.Net.HttpListener
        listener.Prefixes.Add("http://127.0.0.1:8095/")
        listener.Start()
        Dim serve As New System.Threading.Thread(
            Sub()
                Try
                    For i As Integer = 1 To 2
                        Dim c As System.Net.HttpListenerContext = listener.GetContext()
                        Dim body As String = New System.IO.StreamReader(c.Request.InputStream).ReadToEnd()
                        If body = "uid=u1&pwd=p1&go=1" Then c.Response.AddHeader("Set-Cookie", "sid=ok; Path=/")
                        Dim text As Byte() = System.Text.Encoding.UTF8.GetBytes(If(c.Request.Cookies("sid") Is Nothing, "<b>请先登录</b>", "<b>会员价</b>"))
                        c.Response.ContentType = "text/html; charset=utf-8"
                        c.Response.OutputStream.Write(text, 0, text.Length)
                        c.Response.Close()
                    Next
                Catch ex As Exception ' the listener closed early (a failed test)
                End Try
            End Sub)
        serve.Start()
        site.LogIn("admin888")
        site.Open("DomainAdd.aspx")
        site.Post("__EVENTTARGET", "cmbShow")
        site.Post("txtDomain", "a6l.test", "txtName", "a6l.test", "txtParentDomain", "test", "ddlStatus", "2", "txtLoginUrl", "http://127.0.0.1:8095/login",
                  "txtLoginUserID", "uid=u1", "txtLoginPassword", "pwd=p1", "txtParame", "go=1", "cmdAdd", "添加")
        Try
            site.Post("rblParsingType", "Article")
            site.Post("cmdCreateRule", "生成表达式")
            Assert.Contains("<script>alert('请输入生成表达式的URL')</script>", site.page)
            site.Post("txtUrl", "http://127.0.0.1:8095/page.html", "gdvField$ctl02$txtBegin", "<b>", "gdvField$ctl02$txtEnd", "</b>", "cmdTest", "测试表达式",
                      "gdvField$ctl02$txtParameters", "<b>(?<value>.*?)</b>")
            Assert.Contains("value=""会员价"" name=""gdvField$ctl02$txtEnd""", site.page)
            site.Post("Button1", "清空开始符和结束符")
            Assert.Contains("<input type=""text"" name=""gdvField$ctl02$txtEnd""", site.page)
        Finally
            listener.Close()
            RemoveDomain("a6l.test")
        End Try
    End Sub

    ' A7: fields added, one edited and one deleted are saved to ParsingType/<name>.xml; the result table is made
    ' from them (number types stored as varchar(400)), and a field added later becomes a new column.
    <Fact>
    Public Sub A7_ParsingTypeFieldsAreSavedAndMakeTheResultTable()
        Const Conn As String = "Data Source=127.0.0.1,14330;Initial Catalog=searchengine;User ID=se;Password=se"
        Dim columns As Func(Of Object) = Function() DBUtility.SqlHelper.ExecuteScalar(Conn, System.Data.CommandType.Text,
            "select group_concat(column_name order by ordinal_position) from information_schema.columns where table_schema=database() and table_name='Result_SetupTest'")
        site.LogIn("admin888")
        Try
            site.Open("CreateParsing.aspx?ParsingName=SetupTest")
            site.Post("txtName", "Title", "txtDescription", "标题", "cmdAdd", "添加")
            site.Post("txtName", "Price", "txtDescription", "价格", "ddlDatabaseType", "int", "cmdAdd", "添加")
            site.Post("txtName", "Old", "txtDescription", "旧", "cmdAdd", "添加")
            site.Post("__EVENTTARGET", "GridView1", "__EVENTARGUMENT", "Edit$1")
            site.Post("txtDescription", "价格", "ddlDatabaseType", "money", "ddlCatalogs", "Area", "cmdAdd", "修改")
            site.Post("__EVENTTARGET", "GridView1", "__EVENTARGUMENT", "Delete$2")
            Assert.Contains("<td>Price</td><td>价格</td><td>money</td><td>System.Double</td><td>keyword</td><td>可为空</td><td>不是</td><td>Area</td>", site.page)
            Assert.DoesNotContain("<Name>Old</Name>", Saved("ParsingType/SetupTest.xml"))
            site.Post("Button1", "创建或更新结果表")
            Assert.Equal("Guid,Title,Price,ChildGuids,SourceUrl,ID,Status", columns())
            site.Post("txtName", "Body", "txtDescription", "正文", "ddlDatabaseType", "text", "cmdAdd", "添加")
            site.Post("Button1", "创建或更新结果表")
            Assert.Equal("Guid,Title,Price,ChildGuids,SourceUrl,ID,Status,Body", columns())
        Finally
            DBUtility.SqlHelper.ExecuteNonQuery(Conn, System.Data.CommandType.Text, "drop table if exists Result_SetupTest")
            System.IO.File.Delete(Config + "ParsingType/SetupTest.xml")
        End Try
    End Sub

    ' A8: a text-parsing component is added to Assembly/TextParsingAssembly.xml and deleted from it.
    <Fact>
    Public Sub A8_TextParsingComponentIsAddedAndDeleted()
        site.LogIn("admin888")
        site.Open("ParsingType.aspx")
        site.Post("txtName", "SetupTest", "txtChineseName", "测试", "txtAssemblyName", "AnalysisManage", "txtClassName", "ArticleTextParsing", "cmdAdd", "添加")
        Assert.Contains("<td>SetupTest</td><td>测试</td><td>AnalysisManage</td><td>ArticleTextParsing</td>", site.page)
        Assert.Contains("<Name>SetupTest</Name>", Saved("Assembly/TextParsingAssembly.xml"))
        site.Post("__EVENTTARGET", "GridView1", "__EVENTARGUMENT", "Delete$" & site.ListedDomains().IndexOf("SetupTest"))
        Assert.DoesNotContain("SetupTest", site.page)
        Assert.DoesNotContain("<Name>SetupTest</Name>", Saved("Assembly/TextParsingAssembly.xml"))
    End Sub

    ' A9: a catalogue with its values is added, edited (Chinese name and values; the name box is locked) and deleted.
    <Fact>
    Public Sub A9_CatalogueIsAddedEditedAndDeleted()
        site.LogIn("admin888")
        Try
            site.Open("Catalog.aspx")
            site.Post("txtName", "SetupTest", "txtChineseName", "测试", "txtValue", "数码" + vbCrLf + "-手机", "cmdAdd", "添加")
            Assert.Contains("<Name>手机</Name>", Saved("Catalog/SetupTest.xml"))
            site.Post("__EVENTTARGET", "GridView1", "__EVENTARGUMENT", "Edit$" & site.ListedDomains().IndexOf("SetupTest"))
            Assert.Contains("数码" + vbCrLf + "-手机</textarea>", site.page)
            site.Post("txtChineseName", "测试二", "txtValue", "服装", "cmdAdd", "修改")
            Assert.Contains("<td>SetupTest</td><td>测试二</td>", site.page)
            Assert.Contains("<Name>服装</Name>", Saved("Catalog/SetupTest.xml"))
            site.Post("__EVENTTARGET", "GridView1", "__EVENTARGUMENT", "Delete$" & site.ListedDomains().IndexOf("SetupTest"))
            Assert.DoesNotContain("<Name>SetupTest</Name>", Saved("Catalog/CatalogAssembly.xml"))
        Finally
            System.IO.File.Delete(Config + "Catalog/SetupTest.xml")
        End Try
    End Sub
End Class
