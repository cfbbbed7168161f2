''' <summary>
''' 页面辅助：把缓冲中的解析类型、域名文本解析配置整理成页面绑定的数据源
''' </summary>
Public Class WebHelperComponents
    ''' <summary>
    ''' 没有任何字段组时列出的组，保存时以此名新建主组
    ''' </summary>
    Public Const DefaultGroup As String = "默认组"

    ''' <summary>
    ''' 已注册的文本解析类型（Name, ChineseName, AssemblyName, ClassName）
    ''' </summary>
    Public Shared Function ReadParsingType() As List(Of AssemblyItemBase)
        ' Nothing when the cache holds no text-parsing configuration, so callers must check before
        ' iterating.
        Dim textParsing As TextParsingAssemblyBase = SearchConfigCaching.TextParsingAssembly()
        If textParsing Is Nothing Then Return Nothing
        Return textParsing.Assemblys
    End Function

    ''' <summary>
    ''' 按名称取文本解析类型的组件
    ''' </summary>
    Public Shared Function GetParsingTypeAssembly(ByVal parsingType As String) As AssemblyItemBase
        ' Exact, case-sensitive match on Name; the first item wins, and Nothing is returned when
        ' either the list or the name is missing.
        Dim items As List(Of AssemblyItemBase) = ReadParsingType()
        If items Is Nothing Then Return Nothing
        For Each item As AssemblyItemBase In items
            If item.Name = parsingType Then Return item
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' 解析类型的字段（Name, Description, IsNull ...）
    ''' </summary>
    Public Shared Function GetParsingType(ByVal parsingType As String) As List(Of FieldBase)
        ' Nothing when the parsing type is not in the cache.
        Dim type As ParsingTypeBase = SearchConfigCaching.ParsingType(parsingType)
        If type Is Nothing Then Return Nothing
        Return type.Fields
    End Function

    ''' <summary>
    ''' Nothing both when the parsing type is unknown and when it has no field with exactly this
    ''' name.
    ''' </summary>
    Public Shared Function FindParsingTypeFieldBase(ByVal parsingType As String, ByVal fieldName As String) As FieldBase
        Dim fields As List(Of FieldBase) = GetParsingType(parsingType)
        If fields Is Nothing Then Return Nothing
        For Each field As FieldBase In fields
            If field.Name = fieldName Then Return field
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' 域名已配置的文本解析（Name, AssemblyName, ClassName）
    ''' </summary>
    Public Shared Function GetDomainTextParsing(ByVal domain As String) As List(Of TextParsingBase)
        ' Nothing when the domain has no cached configuration.
        Dim config As DomainConfigBase = SearchConfigCaching.DomainConfig(domain)
        If config Is Nothing Then Return Nothing
        Return config.TextParsings
    End Function

    ''' <summary>
    ''' 域名某解析类型的字段组（Name, UrlFilter, IsPrimary）；一个组也没有时列出“默认组”。
    ''' withPrimary 为 False 时只列出主组以外的组，即主组页面上要找出链接的各子组。
    ''' </summary>
    Public Shared Function GetDomainTextGroup(ByVal domain As String, ByVal parsingType As String, Optional ByVal withPrimary As Boolean = True) As List(Of FieldGroupBase)
        ' Groups from every text-parsing entry with this name are gathered in order, so duplicate
        ' entries all contribute their groups.
        Dim groups As New List(Of FieldGroupBase)
        Dim textParsings As List(Of TextParsingBase) = GetDomainTextParsing(domain)
        If textParsings IsNot Nothing Then
            For Each textParsing As TextParsingBase In textParsings
                If textParsing.Name <> parsingType Then Continue For
                For Each group As FieldGroupBase In textParsing.FieldGroups
                    ' With withPrimary False, primary groups are skipped.
                    If withPrimary OrElse Not group.IsPrimary Then groups.Add(group)
                Next
            Next
        End If
        ' The placeholder is added only when primary groups are wanted, so a call without them can
        ' return an empty list but never Nothing. The default group is a new object and is not
        ' stored in the configuration.
        If withPrimary AndAlso groups.Count = 0 Then
            Dim group As New FieldGroupBase
            group.Name = DefaultGroup
            group.IsPrimary = True
            groups.Add(group)
        End If
        Return groups
    End Function

    Public Shared Sub WriteAlert(ByVal message As String)
        ' The script is written into the current response at the point of the call; the tests look
        ' for this exact script text.
        System.Web.HttpContext.Current.Response.Write("<script>alert('" + message + "')</script>")
    End Sub
End Class
