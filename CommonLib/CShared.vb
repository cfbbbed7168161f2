' Shared helpers with no instance state, grouped by task: per-user settings under the current
' user's Software registry key, HTTP page and file download, text files whose encoding is sniffed
' from a byte order mark, date-named error logs, HTML pager links, DataSet and DataTable XML
' files, authenticated SMTP mail, GDI+ thumbnails, WMI machine details, hashing and code strings,
' and ASP.NET response output. The registry methods call CreateRegistrySoftKey before opening the
' application subkey. The download methods report failures through ErrorLog, which builds on
' CreateDirectory and NewRow, and ReadFile relies on GetEncodingType. Two appSettings keys are
' read: "DownloadPageTimeout" by both download methods and "LogPath" by the logging overloads.
' ResponseDownloadFile and OutAlert write to HttpContext.Current, so they only work while a web
' request is being handled.
Imports Microsoft.Win32
Imports System.IO
Imports System.Configuration
Imports System.Text
Imports System.Net
Imports System.Text.RegularExpressions

Imports System.Xml
Imports System.Web.Mail
Imports System.Drawing.Imaging
Imports System.Drawing
Imports System.Management


Public Class CShared
    ''' <summary>
    ''' 创建一个存放于注册表的键值对
    ''' </summary>
    ''' <param name="SoftName">软件名称(注项表中的目录)</param>
    ''' <param name="Key">属于软件名称的属性名称</param>
    ''' <param name="Value">属性值</param>
    Overloads Shared Sub CreateRegistryKey(ByVal SoftName As String, ByVal [Key] As String, ByVal Value As String)
        ' The application subkey must exist before OpenSubKey can return it, so it is created
        ' first; the value is then stored as a string under HKEY_CURRENT_USER\Software\SoftName.
        Try
            CreateRegistrySoftKey(SoftName)
            Dim myReg As RegistryKey
            myReg = Registry.CurrentUser
            myReg = myReg.OpenSubKey("Software", True)
            myReg = myReg.OpenSubKey(SoftName, True)
            myReg.SetValue([Key], Value)
            myReg.Close()
        Catch ex As System.Exception
            ' Every registry method rethrows as a plain Exception that carries only the original
            ' message, so callers lose the original exception type.
            Throw New System.Exception(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' 删除注册表中特定软件名称下的所有键值
    ''' </summary>
    ''' <param name="SoftName">软件名称</param>
    Overloads Shared Sub DeleteRegistryKey(ByVal SoftName As String)
        Try
            ' Making sure the subkey exists first means DeleteSubKey never fails because the key
            ' is absent. DeleteSubKey still refuses a key that has subkeys of its own; it only
            ' removes the key's values along with it.
            CreateRegistrySoftKey(SoftName)
            Dim myReg As RegistryKey
            myReg = Registry.CurrentUser
            myReg = myReg.OpenSubKey("Software", True)
            myReg.DeleteSubKey(SoftName)
            myReg.Close()
        Catch ex As System.Exception
            Throw New System.Exception(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' 删除注册表中特件软件名称下的特定属性(键)
    ''' </summary>
    ''' <param name="SoftName">软件名称</param>
    ''' <param name="Key">属性名称</param>
    Overloads Shared Sub DeleteRegistryKey(ByVal SoftName As String, ByVal [Key] As String)
        Try
            CreateRegistrySoftKey(SoftName)
            Dim myReg As RegistryKey
            myReg = Registry.CurrentUser
            myReg = myReg.OpenSubKey("Software", True)
            myReg = myReg.OpenSubKey(SoftName, True)
            ' DeleteValue with one argument throws when the named value does not exist, and the
            ' catch below turns that into a plain Exception.
            myReg.DeleteValue([Key])
            myReg.Close()
        Catch ex As System.Exception
            Throw New System.Exception(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' 在注册表项中取得指定软件的属性值
    ''' </summary>
    ''' <param name="SoftName">软件名称</param>
    ''' <param name="Key">属性名称</param>
    Shared Function GetRegistryKey(ByVal SoftName As String, ByVal [Key] As String) As String
        Try
            Dim myReg As RegistryKey
            myReg = Registry.CurrentUser
            ' Opened read-only and without creating the application key, so a read never changes
            ' the registry.
            myReg = myReg.OpenSubKey("Software")
            Dim tmpReg As RegistryKey = myReg.OpenSubKey(SoftName)
            Dim tmpstr As String
            If Not tmpReg Is Nothing Then
                ' The value comes back as Object and is converted to String implicitly. A missing
                ' value yields Nothing, while a missing application subkey yields an empty string.
                tmpstr = tmpReg.GetValue([Key])
            Else
                tmpstr = ""
            End If
            myReg.Close()
            Return tmpstr
        Catch ex As System.Exception
            Throw New System.Exception(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 如果已存在该项，则不执行任何操作。即不存在则创建。
    ''' </summary>
    Shared Sub CreateRegistrySoftKey(ByVal SoftName As String)
        Try
            Dim myReg As RegistryKey
            myReg = Registry.CurrentUser
            Dim tmpOpenReg As RegistryKey
            tmpOpenReg = myReg.OpenSubKey("Software", True)
            Dim tmp As RegistryKey
            ' Opened read-only only to test whether the key exists; either way the handle it gives
            ' is closed before returning, so calling this repeatedly is harmless.
            tmp = tmpOpenReg.OpenSubKey(SoftName)
            If tmp Is Nothing Then
                tmpOpenReg.CreateSubKey(SoftName).Close()
            Else
                tmp.Close()
            End If
            tmpOpenReg.Close()
            myReg.Close()
        Catch ex As System.Exception
            Throw New System.Exception(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' 下载页面并返回html代码
    ''' </summary>
    Shared Function DownloadPage(ByVal inUri As Uri) As String
        Try
            Dim strResult As String = String.Empty
            ' The configured timeout is in milliseconds and comes from the "DownloadPageTimeout"
            ' appSetting. Up to three redirects are followed, and a fixed browser-like user agent
            ' string is sent.
            Dim httpReq As HttpWebRequest = WebRequest.Create(inUri)
            Dim httpRes As HttpWebResponse

            Dim objStream As Stream
            Dim objStreamReader As StreamReader

            Dim contentStr As String
            Dim sEncoding As String = ""
            Dim iDic As Short

            With httpReq
                .AllowAutoRedirect = True
                .MaximumAutomaticRedirections = 3
                .UserAgent = "Mozilla/6.0 (MSIE 6.0; Windows NT 5.1; googlebot)"
                .KeepAlive = True
                .Timeout = CInt(ConfigurationManager.AppSettings("DownloadPageTimeout"))
            End With
            Try
                ' A failed request (timeout, DNS, HTTP error status) is logged and leaves httpRes
                ' as Nothing, so the method returns an empty string rather than throwing.
                httpRes = httpReq.GetResponse
            Catch fe As Exception
                ErrorLog(fe.Message & fe.StackTrace, "CDownload/DownloadPage")
                httpRes = Nothing
            End Try
            If Not httpRes Is Nothing Then
                objStream = httpRes.GetResponseStream
                ' A Content-Type header without "charset" is blanked. A missing header stays
                ' Nothing, and VB treats Nothing as equal to "" in the test below, so both cases
                ' skip charset parsing.
                contentStr = httpRes.Headers.Item("Content-Type")
                If Not contentStr Is Nothing Then
                    If contentStr.ToLower.IndexOf("charset") = -1 Then contentStr = ""
                End If
                If contentStr <> "" Then
                    Dim tempStringArray() As String
                    ' Example: "text/html; charset=utf-8" splits on ";" into "text/html" and "
                    ' charset=utf-8". The second part splits on "=", and item (1) is "utf-8",
                    ' which is passed to Encoding.GetEncoding.
                    tempStringArray = Regex.Split(contentStr, ";")
                    For iDic = 0 To CShort(tempStringArray.Length - 1)
                        If tempStringArray(iDic).ToLower.IndexOf("charset") > -1 Then
                            sEncoding = Regex.Split(tempStringArray(iDic), "=")(1)
                            Exit For
                        End If
                    Next
                End If
                ' Without a declared charset the body is decoded with the system ANSI code page.
                ' An unknown charset name makes GetEncoding throw, and the outer catch then
                ' returns "".
                If sEncoding = "" Then
                    objStreamReader = New StreamReader(objStream, System.Text.Encoding.Default)
                Else
                    objStreamReader = New StreamReader(httpRes.GetResponseStream(), System.Text.Encoding.GetEncoding(sEncoding))
                End If
                strResult = objStreamReader.ReadToEnd()
                objStreamReader.Close()
                httpRes.Close()
            End If
            Return strResult
        Catch ex As System.Exception
            ErrorLog(ex.Message & ex.StackTrace, "CDownload/DownloadPage")
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' 要下载的地址
    ''' </summary>
    ''' <param name="inUri">要下载的文件地址  URI对象</param>
    ''' <param name="SavePath">要保存的路径</param>
    Shared Function DownloadFile(ByVal inUri As Uri, ByVal SavePath As String) As Boolean
        ' Two cases are refused early, logged and returned as False: a save path whose folder does
        ' not exist, and a save path that names an existing folder.
        If Not Directory.Exists(Path.GetDirectoryName(SavePath)) Then
            ErrorLog("文件夹不存在" & SavePath & " URL：" & inUri.ToString, "Commonlib/CShared/DownloadFile")
            Return False
        End If
        If Directory.Exists(SavePath) Then
            ErrorLog("下载保存的文件路名路径为：" & SavePath & "这一中径中的文件名与现有的文件夹名相同URL：" & inUri.ToString, "Commonlib/CShared/DownloadFile")
            Return False
        End If
        Dim ret As Boolean
        Dim FileSize As Long
        Dim httpReq As HttpWebRequest = WebRequest.Create(inUri)
        ret = True
        With httpReq
            .AllowAutoRedirect = True
            .MaximumAutomaticRedirections = 3
            .UserAgent = "Mozilla/6.0 (MSIE 6.0; Windows NT 5.1; googlebot)"
            .KeepAlive = True
            .Timeout = CInt(ConfigurationManager.AppSettings("DownloadPageTimeout"))
        End With
        ' The request and response stream are set up outside the Try, so failures at this stage
        ' (timeouts, HTTP error statuses) reach the caller as exceptions instead of a False
        ' result.
        Dim httpRes As HttpWebResponse = httpReq.GetResponse()
        Dim objStream As Stream = httpRes.GetResponseStream
        Try
            FileSize = httpRes.ContentLength
            ' The array holds 513 bytes, but each Read asks for at most 512. Only the LenRead
            ' bytes actually returned are written on each pass.
            Dim ByteBuff As Byte() = New Byte(512) {}
            Dim LenRead As Integer = 0

            LenRead = objStream.Read(ByteBuff, 0, 512)
            ' File.Create overwrites any existing file at SavePath. The first chunk is read before
            ' the file is created, so a response that fails on its first read never touches the
            ' disk.
            Dim FileStr As FileStream = File.Create(SavePath)
            GetEncodingType(FileStr, Encoding.Default)
            Try
                ' Copies chunks until Read returns 0 at the end of the response. A failure
                ' part-way through is logged and returns False, leaving a partial file behind.
                While LenRead > 0
                    FileStr.Write(ByteBuff, 0, LenRead)
                    LenRead = objStream.Read(ByteBuff, 0, 512)
                End While
            Catch ex As System.Exception
                ErrorLog(ex.Message & ex.StackTrace, "Commonlib/CShared/DownloadFile")
                ret = False
            Finally
                FileStr.Close()
            End Try
        Catch ex As System.Exception
            ErrorLog(ex.Message & ex.StackTrace, "Commonlib/CShared/DownloadFile文件下载错误地址URL:" & inUri.ToString & "保存地址:" & SavePath)
            ret = False
        End Try
        httpRes.Close()
        objStream.Close()
        Return ret
    End Function
    ''' <summary>
    ''' 读取一个文件内容
    ''' </summary>
    ''' <param name="FilePath">文件的绝对路径</param>
    Shared Function ReadFile(ByVal FilePath As String) As String
        Dim currentEncoding As System.Text.Encoding = System.Text.Encoding.Default
        ' The stream is handed to GetEncodingType, which looks at the byte order mark and rewinds
        ' to offset 0, so the reader starts at the first byte. Closing the reader also closes
        ' fstream.
        Dim fstream As New FileStream(FilePath, FileMode.Open, FileAccess.Read)
        ' Files without a recognised byte order mark are read with the system ANSI code page.
        currentEncoding = GetEncodingType(fstream, currentEncoding)
        Dim MyStream As New StreamReader(fstream, currentEncoding)
        ReadFile = MyStream.ReadToEnd
        MyStream.Close()
    End Function
    ''' <summary>
    ''' 以GB2312的编码写一个文件
    ''' </summary>
    ''' <param name="Content">写入内容</param>
    ''' <param name="WritePath">写入路径</param>
    Shared Sub WriteText(ByVal Content As String, ByVal WritePath As String)
        ' Creates the parent folder if needed. The file is overwritten rather than appended, and
        ' one CRLF is added after the content.
        CreateDirectory(WritePath)
        ' The gb2312 code page must be available to Encoding.GetEncoding on the running platform.
        Dim MyStream As New StreamWriter(WritePath, False, System.Text.Encoding.GetEncoding("gb2312"))
        MyStream.Write(Content & NewRow(1))
        MyStream.Close()
    End Sub
    ''' <summary>
    ''' 写文件
    ''' </summary>
    Shared Sub WriteText(ByVal Content As String, ByVal WritePath As String, ByVal Encoding As Encoding)
        ' Same as the overload above, but the caller chooses the encoding. The writer's default
        ' behaviour decides whether a byte order mark is written.
        CreateDirectory(WritePath)
        Dim MyStream As StreamWriter
        MyStream = New StreamWriter(WritePath, False, Encoding)
        MyStream.Write(Content & NewRow(1))
        MyStream.Close()
    End Sub
    ''' <summary>
    ''' 错误记录
    ''' </summary>
    ''' <param name="ErrorContent">内容</param>
    ''' <param name="ErrorPath">路径</param>
    ''' <param name="FunctionName">函数名称</param>
    Shared Sub ErrorLog(ByVal ErrorContent As String, ByVal ErrorPath As String, ByVal FunctionName As String)
        Try
            Dim ErrorFile As String
            Dim ErrorText As String
            Dim FileName As String
            Dim fs As StreamWriter
            ErrorFile = ErrorPath
            ' One log file per day. The short date format comes from the current culture, and its
            ' "/" characters are replaced so they cannot become path separators.
            FileName = DateTime.Now.ToShortDateString.Replace("/", "-") & ".txt"
            ErrorText = "错误产生时间:" & DateTime.Now.ToString & "   [" & FunctionName & "]"
            ErrorText = ErrorText & NewRow(1) & "--------------------------------------------------------------------------------"
            ErrorText = ErrorText & NewRow(1) & ErrorContent
            ErrorText = ErrorText & NewRow(1) & "--------------------------------------------------------------------------------"
            ErrorText = ErrorText & NewRow(1) & NewRow(1)
            ' ErrorPath is joined to the file name with no separator, so it must end with one. For
            ' example, "log/" gives "log/<date>.txt", and CreateDirectory("log/") creates the
            ' folder "log".
            CreateDirectory(ErrorFile)
            ' AppendText adds each entry to the end of that day's file. An entry is a time and
            ' [FunctionName] header line, a dashed rule, the content, another rule, and two CRLFs.
            fs = File.AppendText(ErrorFile & FileName)
            fs.Write(ErrorText)
            fs.Close()
        Catch ex As System.Exception
            ' Logging failures are not swallowed. They come back as exceptions, so a download
            ' method whose log write fails can still throw.
            Throw New System.Exception(ex.Message & ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' 记录到函数默认配置的log目录
    ''' </summary>
    ''' <param name="ErrorContent">日志内容</param>
    ''' <param name="FunctionName">函数名称</param>
    Shared Sub ErrorLog(ByVal ErrorContent As String, ByVal FunctionName As String)
        Dim LogPath As String = ConfigurationManager.AppSettings("LogPath")
        ' With "LogPath" missing or empty, logs go to "log/", relative to the process's current
        ' directory. The non-short-circuit Or does no harm here, because comparing Nothing to ""
        ' is valid in VB.
        If LogPath Is Nothing Or LogPath = "" Then LogPath = "log/"
        ErrorLog(ErrorContent, LogPath, FunctionName)
    End Sub
    ''' <summary>
    ''' 记录为一般日志
    ''' </summary>
    ''' <param name="ErrorContent">日志内容</param>
    Shared Sub ErrorLog(ByVal ErrorContent As String)
        ' The empty string reaches the two-argument overload as FunctionName, so the entry header
        ' shows "[]".
        ErrorLog(ErrorContent, "")
    End Sub
    ''' <summary>
    ''' 换行符
    ''' </summary>
    ''' <param name="num">数量</param>
    Shared Function NewRow(Optional ByVal num As Short = 1) As String
        NewRow = String.Empty
        ' Returns num CRLF pairs; a num of zero or less returns an empty string.
        For n As Short = 1 To num
            NewRow = NewRow & vbCrLf
        Next
    End Function
    ''' <summary>
    ''' 创建目录
    ''' </summary>
    Shared Function CreateDirectory(ByVal strPath As String) As Boolean
        ' Only the parent folder of strPath is created. For example, "c:\a\b.txt" creates "c:\a"
        ' and never a folder named after the file. Returns False if the creation throws.
        Dim dPath As String = Path.GetDirectoryName(strPath)
        Try
            If strPath <> "" And Not Directory.Exists(dPath) Then
                Directory.CreateDirectory(dPath)
            End If
            Return True
        Catch ex As System.Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' 获取页码表
    ''' </summary>
    ''' <param name="PageCount">要输出的页数</param>
    ''' <param name="CurrentIndex">当前所在页</param>
    ''' <param name="Url">要跳转的链接 请加入一个{0}</param>
    Shared Function GetPageIndexTable(ByVal PageCount As Long, ByVal CurrentIndex As Long, ByVal [Url] As String) As String
        ' A single page gets no pager. Url must contain "{0}", which is replaced by each page
        ' number in turn.
        If PageCount = 1 Then Return ""
        Dim sourceCode As New StringBuilder
        Dim urlCode As String = "<a href=""" & [Url] & """>"
        Dim StartCount, EndCount As Short
        sourceCode.Append("<br><div align=center>")
        If CurrentIndex > 1 Then
            sourceCode.Append(urlCode.Replace("{0}", CStr(CurrentIndex - 1)) & "上一页</a> ")
        End If
        ' The window holds up to 10 pages on each side of the current page. Example: PageCount 30
        ' and CurrentIndex 15 give links 5 to 14, a red bold 15, then 16 to 25. CurrentIndex 25
        ' gives 15 to 24 and 26 to 30, because 35 is not below 30.
        If CurrentIndex - 10 > 0 Then
            StartCount = CShort(CurrentIndex - 10)
        Else
            StartCount = 1
        End If
        ' The counters are Short, so page numbers above 32767 make CShort throw an
        ' OverflowException.
        For i As Short = StartCount To CShort(CurrentIndex - 1)
            sourceCode.Append(urlCode.Replace("{0}", CStr(i)) & CStr(i) & "</a> ")
        Next
        sourceCode.Append(urlCode.Replace("{0}", CurrentIndex) & "<font color=red><b>" & CurrentIndex & "</b></font></a> ")
        If CurrentIndex + 10 < PageCount Then
            EndCount = CShort(CurrentIndex + 10)
        Else
            EndCount = CShort(PageCount)
        End If
        For i As Short = CShort(CurrentIndex + 1) To EndCount
            sourceCode.Append(urlCode.Replace("{0}", CStr(i)) & CStr(i) & "</a> ")
        Next
        ' The "next" link appears only before the last page, just as the "previous" link above
        ' appears only after page 1.
        If CurrentIndex < PageCount Then
            sourceCode.Append(urlCode.Replace("{0}", CStr(CurrentIndex + 1)) & "下一页</a>")
        End If
        sourceCode.Append("</div>")
        Return sourceCode.ToString
    End Function
    ''' <summary>
    ''' 保存DataSet到 .xml
    ''' </summary>
    ''' <param name="myDataSet">DataSet</param>
    ''' <param name="SavePath">保存路径</param>
    Shared Sub WriteDataSet(ByVal myDataSet As DataSet, ByVal SavePath As String)
        Dim tmp As New XmlTextWriter(SavePath, Encoding.UTF8)
        ' Writes data only, without an inline schema, so the columns may come back as strings when
        ' the file is read again.
        myDataSet.WriteXml(tmp)
        tmp.Close()
        ' The caller's DataSet is disposed after writing and must not be used afterwards. Setting
        ' the ByVal parameter to Nothing only clears the local copy.
        myDataSet.Dispose()
        myDataSet = Nothing
    End Sub
    ''' <summary>
    ''' 保存Datatable到.xml文件
    ''' </summary>
    ''' <param name="myDataTable">DataTable</param>
    ''' <param name="SavePath">保存路径</param>
    Shared Sub WriteDataTable(ByVal myDataTable As DataTable, ByVal SavePath As String)
        Dim tmp As New XmlTextWriter(SavePath, Encoding.UTF8)
        myDataTable.WriteXml(tmp)
        tmp.Close()
        ' As with WriteDataSet, the DataTable passed in is disposed by this call.
        myDataTable.Dispose()
        myDataTable = Nothing
    End Sub


    ''' <summary>
    ''' 读取dataset
    ''' </summary>
    ''' <param name="inSavePath">文件路径</param>
    Shared Function ReadDataSet(ByVal inSavePath As String) As DataSet
        Dim tmpDataSet As New DataSet
        Dim tmp As New XmlTextReader(inSavePath)
        ' With no resolver, the reader does not fetch external DTDs or entities referenced by the
        ' file.
        tmp.XmlResolver = Nothing
        tmpDataSet.ReadXml(tmp)
        tmp.Close()
        Return tmpDataSet
    End Function
    ''' <summary>
    ''' 读取DataTable
    ''' </summary>
    ''' <param name="inSavePath">文件路径</param>
    Shared Function ReadDataTable(ByVal inSavePath As String) As DataTable
        Dim tmpDataTable As New DataTable
        Dim tmp As New XmlTextReader(inSavePath)
        tmp.XmlResolver = Nothing
        ' DataTable.ReadXml needs a schema in the file to set up its columns, and WriteDataTable
        ' above does not write one.
        tmpDataTable.ReadXml(tmp)
        tmp.Close()
        Return tmpDataTable
    End Function
    ''' <summary>
    ''' 发送E-Mail到service provider
    ''' </summary>
    ''' <param name="Subject">标题</param>
    ''' <param name="Body">内容</param>
    ''' <param name="toAddress">接收的邮件</param>
    ''' <param name="fromAddress">发件人邮件</param>
    ''' <param name="SendUserID">发送邮件账号</param>
    ''' <param name="SendPassword">发送邮件密码</param>
    ''' <param name="SmtpServer">smtp server</param>
    Shared Sub SendEmail(ByVal Subject As String, ByVal Body As String, ByVal toAddress As String, ByVal fromAddress As String, ByVal SendUserID As String, ByVal SendPassword As String, ByVal SmtpServer As String)
        Dim objMsg As New MailMessage
        objMsg.From = fromAddress
        objMsg.To = toAddress
        objMsg.Subject = Subject
        objMsg.Body = Body

        ' These three fields turn on basic SMTP authentication in the underlying CDO transport,
        ' using the user name and password given.
        objMsg.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpauthenticate", "1")
        objMsg.Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendusername", SendUserID)
        objMsg.Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendpassword", SendPassword)
        ' SmtpMail.SmtpServer is a shared static property, so setting it here changes the server
        ' for every later send in the process.
        Web.Mail.SmtpMail.SmtpServer = SmtpServer
        SmtpMail.Send(objMsg)

    End Sub
    ''' <summary>
    ''' 获取一个文本的编码
    ''' </summary>
    ''' <param name="stream">File读取流 </param>
    ''' <param name="defaultEncoding">默认编码 System.Text.Encoding.Default</param>
    ''' <returns>System.Text.Encoding</returns>
    Shared Function GetEncodingType(ByVal stream As FileStream, ByVal defaultEncoding As System.Text.Encoding) As System.Text.Encoding

        Dim ed As System.Text.Encoding = defaultEncoding
        ' Needs at least two bytes. Shorter or Nothing streams keep defaultEncoding, and the And
        ' here evaluates both sides.
        If stream Is Nothing = False And stream.Length >= 2 Then
            Dim byte1 As Byte = 0
            Dim byte2 As Byte = 0
            Dim byte3 As Byte = 0
            Dim byte4 As Byte = 0

            ' Seek(0, Begin) returns 0, so ireadpos is always 0. The stream therefore ends at its
            ' start, not at whatever position it had before the call.
            Dim ireadpos As Long = stream.Seek(0, SeekOrigin.Begin)
            stream.Seek(0, SeekOrigin.Begin)
            byte1 = CByte(stream.ReadByte())
            byte2 = CByte(stream.ReadByte())
            If stream.Length >= 3 Then
                byte3 = CByte(stream.ReadByte())
            End If
            If stream.Length >= 4 Then
                byte4 = CByte(stream.ReadByte())
            End If
            ' Standard byte order marks: EF BB BF selects UTF-8, FE FF selects big-endian UTF-16,
            ' and FF FE selects little-endian UTF-16. Any other start keeps defaultEncoding.
            If byte1 = &HEF And byte2 = &HBB And byte3 = &HBF Then
                ed = System.Text.Encoding.UTF8
            ElseIf byte1 = &HFE And byte2 = &HFF Then
                ed = System.Text.Encoding.BigEndianUnicode
            ElseIf byte1 = &HFF And byte2 = &HFE Then
                ed = System.Text.Encoding.Unicode
            End If
            stream.Seek(ireadpos, SeekOrigin.Begin)
        End If
        Return ed
    End Function
    ''' <summary>
    ''' Opens the file for reading only long enough to sniff its byte order mark, then closes it.
    ''' </summary>
    Shared Function GetEncodingType(ByVal fileName As String, ByVal defaultEncoding As System.Text.Encoding) As System.Text.Encoding
        Dim fstream As New FileStream(fileName, FileMode.Open, FileAccess.Read)
        GetEncodingType = GetEncodingType(fstream, defaultEncoding)
        fstream.Close()
    End Function
    ''' <summary>
    ''' 生成缩略图
    ''' </summary>
    ''' <param name="SourcePath">图片路径</param>
    ''' <param name="SavePath">生成路径</param>
    ''' <param name="ThumbnailWidth">生成宽度</param>
    ''' <param name="ThumbnailHeight">生成高度</param>
    ''' <param name="CutType">裁剪模式：左上1,上中2,右上3,左中4,正中5,右中6,左下7,下中8,右下9</param>
    ''' <param name="LastError">生成出错时返回错误信息,生成成功不返回任何值</param>
    Shared Function CreateThumbnailImage(ByVal SourcePath As String, ByVal SavePath As String, ByVal ThumbnailWidth As Integer, ByVal ThumbnailHeight As Integer, ByVal CutType As Short, ByRef LastError As String) As Boolean
        ' A JPEG quality of 90 is passed to whichever encoder is chosen.
        Dim EncoderParams As New EncoderParameters(1)
        Dim EncoderParam As New EncoderParameter(System.Drawing.Imaging.Encoder.Quality, 90)
        EncoderParams.Param(0) = EncoderParam
        Dim ImageEncoder As System.Drawing.Imaging.ImageCodecInfo
        Dim ImagePath As String
        Dim top, left As Integer
        Dim imgWidth, imgHeight As Integer
        imgWidth = ThumbnailWidth
        imgHeight = ThumbnailHeight
        Try
            ImagePath = Path.GetExtension(SourcePath)
            ImagePath = ImagePath.ToLower
            ' Only these extensions are accepted, compared in lowercase. ".jpg", ".jpeg" and
            ' ".pic" are all saved with the JPEG encoder, whatever the bytes inside.
            If ImagePath = ".gif" Or ImagePath = ".jpg" Or ImagePath = ".jpeg" Or ImagePath = ".bmp" Or ImagePath = ".pic" Then
                Select Case ImagePath
                    Case ".gif"
                        ImageEncoder = GetEncoderInfo("image/gif")
                    Case ".bmp"
                        ImageEncoder = GetEncoderInfo("image/bmp")
                    Case Else
                        ImageEncoder = GetEncoderInfo("image/jpeg")
                End Select
            Else
                LastError = "文件格式错误,只能处理.gif.jpg.bmp.jpeg格式的图片！"
                Return False
            End If
            Dim img As System.Drawing.Image 'GDI+源图片对像
            Dim FixImg As System.Drawing.Image '返回给硬盘的图片对像
            img = System.Drawing.Image.FromFile(SourcePath)
            ' Scales so the image covers the whole target box, then crops. Example: 800x600 into
            ' 100x100 gives a ratio of 0.75, below 1, so imgWidth = 800*100/600, about 133, and
            ' imgHeight stays 100. A 600x800 source instead gets imgHeight about 133.
            If CDec(img.Height / img.Width) > CDec(imgHeight / imgWidth) Then
                imgHeight = CType(img.Height * imgWidth / img.Width, System.Int32)
            ElseIf CDec(img.Height / img.Width) < CDec(imgHeight / imgWidth) Then
                imgWidth = CType(img.Width * imgHeight / img.Height, System.Int32)
            End If
            ' GetThumbnailImage requires an abort delegate, and ThumbnailCallback simply returns
            ' False.
            Dim cb As New System.Drawing.Image.GetThumbnailImageAbort(AddressOf ThumbnailCallback)
            FixImg = img.GetThumbnailImage(imgWidth, imgHeight, cb, IntPtr.Zero) '用于生成原图的缩略图
            img.Dispose()
            ' Only one side can overflow the box. A taller image chooses a top offset: CutType 1
            ' to 3, or any value of 3 or less, crops from the top; 4 to 6 crops the middle;
            ' anything else crops the bottom.
            If imgHeight > ThumbnailHeight Then '根据CutType裁剪图片大小
                left = 0
                If CutType <= 3 Then
                    top = 0
                ElseIf CutType = 4 Or CutType = 5 Or CutType = 6 Then
                    ' Example: imgHeight 133 and ThumbnailHeight 100 give 33/2 = 16.5, which CType
                    ' rounds to even, so 16.
                    top = CType((imgHeight - ThumbnailHeight) / 2, Integer)
                Else
                    top = imgHeight - ThumbnailHeight
                End If
            ElseIf imgWidth > ThumbnailWidth Then
                top = 0
                If CutType = 1 Or CutType = 4 Or CutType = 7 Then
                    left = 0
                ElseIf CutType = 2 Or CutType = 5 Or CutType = 8 Then
                    left = CType((imgWidth - ThumbnailWidth) / 2, Integer)
                Else
                    left = imgWidth - ThumbnailWidth
                End If
            End If
            If imgWidth > ThumbnailWidth Or imgHeight > ThumbnailHeight Then '大于裁剪大小才裁剪
                Dim ImgRectangle As System.Drawing.Rectangle
                Dim format As Imaging.PixelFormat
                ImgRectangle = New Rectangle(left, top, ThumbnailWidth, ThumbnailHeight)
                format = FixImg.PixelFormat
                ' The thumbnail is copied into a Bitmap so that Clone can cut exactly
                ' ThumbnailWidth x ThumbnailHeight at (left, top) and keep the same pixel format.
                Dim outBmp As Bitmap = New Bitmap(FixImg)
                Dim SaveImg As System.Drawing.Bitmap = outBmp.Clone(ImgRectangle, format)
                outBmp.Dispose()
                FixImg.Dispose()
                SaveImg.Save(SavePath, ImageEncoder, EncoderParams)
                SaveImg.Dispose()
                SaveImg = Nothing
                ImgRectangle = Nothing
            Else
                ' When the scaled size already equals the box (same aspect ratio), it is saved
                ' without cropping.
                FixImg.Save(SavePath, ImageEncoder, EncoderParams)
                FixImg.Dispose()
                FixImg = Nothing
                cb = Nothing
            End If
            Return True
        Catch ex As Exception
            LastError = ex.Message
            Return False
        Finally
            EncoderParams.Dispose()
            EncoderParams = Nothing
        End Try
    End Function
    ''' <summary>
    ''' 等比例生成缩略图
    ''' </summary>
    ''' <param name="SourcePath">原图路径</param>
    ''' <param name="SavePath">生成路径</param>
    ''' <param name="ThumbnailSize">目标大小</param>
    ''' <param name="LastError">生成出错时返回错误信息,生成成功不返回任何值</param>
    Shared Function CreateScaleThumbnailImage(ByVal SourcePath As String, ByVal SavePath As String, ByVal ThumbnailSize As Integer, ByRef LastError As String) As Boolean
        Dim EncoderParams As New EncoderParameters(1)
        Dim EncoderParam As New EncoderParameter(System.Drawing.Imaging.Encoder.Quality, 90)
        EncoderParams.Param(0) = EncoderParam
        Dim ImageEncoder As System.Drawing.Imaging.ImageCodecInfo
        Dim ImagePath As String
        Dim imgWidth, imgHeight As Integer
        ' Fits the image inside a ThumbnailSize square without cropping, so the longer side equals
        ' ThumbnailSize.
        imgWidth = ThumbnailSize
        imgHeight = ThumbnailSize
        Try
            ImagePath = Path.GetExtension(SourcePath)
            ImagePath = ImagePath.ToLower
            If ImagePath = ".gif" Or ImagePath = ".jpg" Or ImagePath = ".jpeg" Or ImagePath = ".bmp" Or ImagePath = ".pic" Then
                Select Case ImagePath
                    Case ".gif"
                        ImageEncoder = GetEncoderInfo("image/gif")
                    Case ".bmp"
                        ImageEncoder = GetEncoderInfo("image/bmp")
                    Case Else
                        ImageEncoder = GetEncoderInfo("image/jpeg")
                End Select
            Else
                LastError = "文件格式错误,只能处理.gif.jpg.bmp.jpeg格式的图片！"
                Return False
            End If
            Dim img As System.Drawing.Image 'GDI+源图片对像
            Dim FixImg As System.Drawing.Image '返回给硬盘的图片对像
            img = System.Drawing.Image.FromFile(SourcePath)
            ' Example: 800x600 with size 100 gives a ratio of 0.75, below 1, so imgHeight =
            ' 600*100/800 = 75 and the width stays 100. A 600x800 source gives a width of 75 and a
            ' height of 100.
            If CDec(img.Height / img.Width) > CDec(imgHeight / imgWidth) Then
                imgWidth = CType(img.Width * imgHeight / img.Height, System.Int32)
            ElseIf CDec(img.Height / img.Width) < CDec(imgHeight / imgWidth) Then
                imgHeight = CType(img.Height * imgWidth / img.Width, System.Int32)
            End If
            Dim cb As New System.Drawing.Image.GetThumbnailImageAbort(AddressOf ThumbnailCallback)
            FixImg = img.GetThumbnailImage(imgWidth, imgHeight, cb, IntPtr.Zero) '用于生成原图的缩略图
            img.Dispose()
            FixImg.Save(SavePath, ImageEncoder, EncoderParams)
            FixImg.Dispose()
            FixImg = Nothing
            cb = Nothing
            Return True
        Catch ex As Exception
            LastError = ex.Message
            Return False
        Finally
            EncoderParams.Dispose()
            EncoderParams = Nothing
        End Try
    End Function
    ''' <summary>
    ''' 生成缩略图委托方法
    ''' </summary>
    Private Shared Function ThumbnailCallback() As Boolean
        Return False
    End Function
    ''' <summary>
    ''' 取得生成图片的编码
    ''' </summary>
    ''' <param name="mimeType">image/gif,image/bmp,image/jpeg</param>
    Private Shared Function GetEncoderInfo(ByVal [mimeType] As String) As System.Drawing.Imaging.ImageCodecInfo
        ' Searches the installed GDI+ encoders for an exact, case-sensitive MIME type match and
        ' returns Nothing when none matches.
        Dim Image_Codecs() As System.Drawing.Imaging.ImageCodecInfo
        Image_Codecs = System.Drawing.Imaging.ImageCodecInfo.GetImageEncoders()
        Dim count As Short
        For count = 0 To CShort(Image_Codecs.Length - 1)
            If Image_Codecs(count).MimeType.Equals(mimeType) Then
                Return Image_Codecs(count)
            End If
        Next count
        Return Nothing
    End Function
    ''' <summary>
    ''' 获得CpuID
    ''' </summary>
    Overloads Shared Function GetCpuInfo() As String
        Dim result As String = String.Empty
        Dim mc As New ManagementClass("Win32_Processor")
        Dim moc As ManagementObjectCollection = mc.GetInstances()
        ' Each processor instance overwrites result, so on a machine with several processors the
        ' last one's ProcessorId is returned. With none, the result is "".
        For Each mo As ManagementObject In moc
            result = mo.Properties("ProcessorId").Value.ToString()
        Next
        Return result
    End Function
    ''' <summary>
    ''' 获得IDE序列号
    ''' </summary>
    Overloads Shared Function GegIDEInfo() As String
        Dim result As String = String.Empty
        Dim mc As New ManagementClass("Win32_DiskDrive")
        Dim moc As ManagementObjectCollection = mc.GetInstances()
        For Each mo As ManagementObject In moc
            ' Reads the "model" property of each disk drive, not a serial number. The last drive
            ' listed wins.
            result = mo.Properties("model").Value.ToString()
        Next
        Return result
    End Function
    ''' <summary>
    ''' 获得MD5密文
    ''' </summary>
    ''' <param name="InputString">明文字符串</param>
    ''' <returns>MD5密文</returns>
    Overloads Shared Function MD5(ByVal InputString As String) As String
        Dim Result() As Byte
        ' The string becomes bytes through the system ANSI code page, so the same text can hash
        ' differently on machines with other code pages.
        Result = System.Text.Encoding.Default.GetBytes(InputString)
        Dim myMD5 As New System.Security.Cryptography.MD5CryptoServiceProvider
        Result = myMD5.ComputeHash(Result)
        MD5 = ""
        Dim i As Short
        For i = 0 To CShort(Result.Length - 1)
            ' Each byte is formatted in lowercase hex and padded to two digits, so 0x0A becomes
            ' "0a" and the result is always 32 characters.
            MD5 = MD5 & Result(i).ToString("x").PadLeft(2, "0"c)
        Next
    End Function
    ''' <summary>
    ''' 按倍数将一个编码字符串转换为新的编码字符串
    ''' </summary>
    ''' <param name="DickCode">原始编码</param>
    ''' <param name="Multiple">倍数</param>
    ''' <returns>转换后的编码字符串</returns>
    Overloads Shared Function ChangCode(ByVal DickCode As String, ByVal Multiple As Short) As String
        ' The table has 36 entries, and each character's scaled code is reduced modulo 36 to pick
        ' one of them.
        Dim CodeArray As String = "0bnm2jhgr7ioeqw3xkf5cv9ds1yu64tazpl8"
        Dim i, asc1, asc2 As Short
        Dim Code As String = Nothing
        asc2 = 0
        For i = 0 To CShort(DickCode.Length - 1)
            asc1 = CShort(Asc(DickCode.Substring(i, 1)))
            ' A character whose code equals the previous, possibly bumped, code is bumped by one.
            ' "aa" with Multiple 3 gives 97*3 mod 36 = 3, then 98*3 mod 36 = 6. In "aaa" the third
            ' 'a' (97) differs from the stored 98, so it gets 3 again.
            If asc1 = asc2 Then
                asc1 = CShort(asc1 + 1)
            End If
            asc2 = asc1
            ' The product is held in a Short, so code*Multiple above 32767 throws an
            ' OverflowException. A negative Multiple makes Mod negative, and then Substring
            ' throws.
            asc1 = CShort(asc1 * Multiple)
            asc1 = CShort(asc1 Mod 36)
            Code = Code & CodeArray.Substring(asc1, 1)
        Next
        ' Code starts as Nothing, so an empty DickCode returns Nothing rather than "".
        Return Code
    End Function
    ''' <summary>
    ''' 下载文件
    ''' </summary>
    ''' <param name="AbsPath">文件的绝对路径</param>
    Overloads Shared Sub ResponseDownloadFile(ByVal AbsPath As String)
        ' The whole file is read into memory in one ReadBytes call, so its length must fit in an
        ' Int32. Closing the reader also closes F.
        Dim F As New IO.FileStream(AbsPath, IO.FileMode.Open, IO.FileAccess.Read)
        Dim reader As New IO.BinaryReader(F)
        ' The file name is placed in the header as-is, without quoting or encoding.
        System.Web.HttpContext.Current.Response.AddHeader("Content-Disposition", "attachment; filename=" & Path.GetFileName(AbsPath))
        System.Web.HttpContext.Current.Response.Charset = "GB2312"
        System.Web.HttpContext.Current.Response.ContentType = "application/octet-stream"
        System.Web.HttpContext.Current.Response.BinaryWrite(reader.ReadBytes(Convert.ToInt32(F.Length)))
        reader.Close()
        System.Web.HttpContext.Current.Response.Flush()
    End Sub
    ''' <summary>
    ''' 取得本机的Mac地址，可用于区分不同的客户端
    ''' </summary>
    Overloads Shared Function GetMac() As String
        Dim mc As ManagementClass
        mc = New ManagementClass("Win32_NetworkAdapterConfiguration")
        Dim moc As ManagementObjectCollection = mc.GetInstances()
        Dim mo As ManagementObject, result As String = ""
        For Each mo In moc
            ' Only IP-enabled adapters count, and the last one listed wins. "" is returned when
            ' none is enabled.
            If Convert.ToBoolean(mo("IPEnabled")) Then
                result = mo("MacAddress").ToString()
            End If
        Next
        Return result
    End Function
    ''' <summary>
    ''' 获取电脑主机名
    ''' </summary>
    Overloads Shared Function GetHostName() As String
        Return System.Net.Dns.GetHostName()
    End Function

    ''' <summary>
    ''' 获取本机的所有IP
    ''' </summary>
    Shared Function GetIpList() As String
        ' Resolves this machine's own host name and lists every address it maps to.
        Dim HosyByNameArrary As System.Net.IPAddress() = System.Net.Dns.GetHostByName(System.Net.Dns.GetHostName()).AddressList()
        GetIpList = String.Empty
        For Each ipa As System.Net.IPAddress In HosyByNameArrary
            ' Every address is followed by " : ", so the string ends with a trailing separator,
            ' for example "a : b : ".
            GetIpList = GetIpList & ipa.ToString & " : "
        Next
    End Function
    ''' <summary>
    ''' 获取计算机信息汇总
    ''' </summary>
    Shared Function GetPcInfo() As String
        ' Builds five labelled lines (mac, cpu, hostname, ip, ide), each ending in CRLF, from the
        ' queries above. Each WMI query runs once per call.
        GetPcInfo = "mac:" & GetMac() & NewRow(1)
        GetPcInfo = GetPcInfo & "cpu:" & GetCpuInfo() & NewRow(1)
        GetPcInfo = GetPcInfo & "hostname:" & GetHostName() & NewRow(1)
        GetPcInfo = GetPcInfo & "ip:" & GetIpList() & NewRow(1)
        GetPcInfo = GetPcInfo & "ide:" & GegIDEInfo() & NewRow(1)
    End Function
    ''' <summary>
    ''' 输出提示框脚本
    ''' </summary>
    ''' <param name="Message">提示内容</param>
    Shared Sub OutAlert(ByVal Message As String)
        ' Message is placed verbatim between the single quotes of alert(...), with no escaping.
        System.Web.HttpContext.Current.Response.Write("<script>alert('" & Message & "')</script>")
    End Sub
End Class
