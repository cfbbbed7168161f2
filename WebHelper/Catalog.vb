''' <summary>
''' 自动匹配分类的页面辅助。分类值在页面上是一行一个分类的文本：行首每个“-”深一级，
''' “名称=关键词”（没有“=”时关键词即名称）。存时 ID 按行序编号，顶级的 ParentID 为 0、Depth 为 1，
''' OrderBy 为各级两位序号以“-”相连（如 01-02）。
''' </summary>
Public Class Catalog
    ''' <summary>
    ''' Returns whatever SearchConfigCaching holds for the catalogue list; the lookup and delete
    ''' below both read the list through here.
    ''' </summary>
    Public Shared Function CatalogAssembly() As List(Of CatalogAssemblyBase)
        Return SearchConfigCaching.GetCatalogAssembly
    End Function

    ''' <summary>
    ''' Linear scan with exact, case-sensitive comparison of Name; the first match wins, and Nothing
    ''' comes back both when the cache has no list and when no name matches.
    ''' </summary>
    Public Shared Function GetCatalogAssemblyItem(ByVal name As String) As CatalogAssemblyBase
        Dim items As List(Of CatalogAssemblyBase) = CatalogAssembly()
        If items Is Nothing Then Return Nothing
        For Each item As CatalogAssemblyBase In items
            If item.Name = name Then Return item
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' An unknown name returns before anything is written; otherwise the item is removed from the
    ''' list as read again from the cache, and the remaining list is written back through the BLL.
    ''' </summary>
    Public Shared Sub DeleteCatalogAssembly(ByVal name As String)
        Dim item As CatalogAssemblyBase = GetCatalogAssemblyItem(name)
        If item Is Nothing Then Return
        Dim items As List(Of CatalogAssemblyBase) = CatalogAssembly()
        items.Remove(item)
        Dim bll As New BLL.AutoMatch.CatalogAssembly
        bll.Write(items)
    End Sub

    ''' <summary>
    ''' 分类值写成页面上的文本
    ''' </summary>
    Public Shared Function GetCatalog(ByVal name As String) As String
        ' Inverse of WriteCatalog: each item becomes one line of Depth-1 dashes plus its Name,
        ' with "=Description" only when the two differ, so an item with Depth 2, Name 手机 and
        ' Description 手机 prints as "-手机"; a missing list gives an empty string.
        Dim catalogs As List(Of CatalogBase) = SearchConfigCaching.GetCatalog(name)
        If catalogs Is Nothing Then Return String.Empty
        Dim text As New System.Text.StringBuilder
        For Each item As CatalogBase In catalogs
            text.Append(New String("-"c, item.Depth - 1)).Append(item.Name)
            If item.Description <> item.Name Then text.Append("=").Append(item.Description)
            text.Append(vbCrLf)
        Next
        ' TrimEnd drops the trailing CrLf after the last line.
        Return text.ToString().TrimEnd()
    End Function

    ''' <summary>
    ''' 页面上的文本存为分类值
    ''' </summary>
    Public Shared Sub WriteCatalog(ByVal name As String, ByVal value As String)
        Dim catalogs As New List(Of CatalogBase)
        ' 当前各级的分类及其序号
        Dim parents As New List(Of CatalogBase)
        Dim orders As New List(Of Integer)
        ' Splitting on CR and LF separately leaves an empty entry between each CrLf pair; the
        ' empty-text check below skips it.
        For Each line As String In value.Split(New Char() {ControlChars.Cr, ControlChars.Lf})
            Dim text As String = line.Trim()
            ' Depth is the count of leading dashes once spaces are trimmed, so "--相机" gives 2.
            Dim depth As Integer = text.Length - text.TrimStart("-"c).Length
            text = text.TrimStart("-"c).Trim()
            If text = String.Empty Then Continue For
            ' 跳级的行挂在上一行之下
            If depth > parents.Count Then depth = parents.Count
            ' A line one level deeper than any open level starts at order 1; a line at an open
            ' level follows its previous sibling, e.g. "数码", "-手机", "-相机" gives 相机 orders(1)+1 =
            ' 2.
            Dim order As Integer = 1
            If depth < parents.Count Then order = orders(depth) + 1
            ' Cutting both stacks to depth leaves parents(depth-1) as this line's parent and drops
            ' the chains of deeper earlier lines.
            parents.RemoveRange(depth, parents.Count - depth)
            orders.RemoveRange(depth, orders.Count - depth)
            ' The ID counts only kept lines, so blank lines leave no gaps in the numbering.
            Dim item As New CatalogBase(text, CStr(catalogs.Count + 1), depth + 1, "0")
            item.OrderBy = order.ToString("00")
            If depth > 0 Then
                item.ParentID = parents(depth - 1).ID
                ' The parent's OrderBy is prefixed, so 相机 under 数码 (01) gets "01-02".
                item.OrderBy = parents(depth - 1).OrderBy + "-" + item.OrderBy
            End If
            item.Description = text
            ' Splits at the first "=" only, so "手机=phone=x" gives Name "手机" and Description
            ' "phone=x"; without "=" both stay the whole text.
            Dim idx As Integer = text.IndexOf("=")
            If idx >= 0 Then
                item.Name = text.Substring(0, idx).Trim()
                item.Description = text.Substring(idx + 1).Trim()
            End If
            catalogs.Add(item)
            parents.Add(item)
            orders.Add(order)
        Next
        Dim bll As New BLL.AutoMatch.Catalog
        bll.Write(catalogs, name)
    End Sub
End Class
