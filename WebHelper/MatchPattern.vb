Namespace MatchPattern
    ''' <summary>
    ''' 由样本页面生成取值的正则表达式（命名组 value，作 TextFieldBase.Parameters）。
    ''' 生成后先按分析器的方式在样本页面上取值，取不到时返回空串。
    ''' </summary>
    Public MustInherit Class Pattern
        ''' <summary>
        ''' An expression is returned only if it can be built and also captures a non-empty value
        ''' from the same sample page; otherwise the result is an empty string.
        ''' </summary>
        Public Function Match(ByVal html As String, ByVal begin As String, ByVal [end] As String) As String
            Dim parameters As String = Create(html, begin, [end])
            If String.IsNullOrEmpty(parameters) OrElse String.IsNullOrEmpty(Test(html, parameters)) Then Return String.Empty
            Return parameters
        End Function

        ''' <summary>
        ''' Subclasses build the expression from the sample page and the two boxes; an empty string
        ''' means none could be made.
        ''' </summary>
        Protected MustOverride Function Create(ByVal html As String, ByVal begin As String, ByVal [end] As String) As String

        ''' <summary>
        ''' 用表达式取值，同分析器的 RegexMatch
        ''' </summary>
        Private Shared Function Test(ByVal html As String, ByVal parameters As String) As String
            ' The expression is wrapped as a field's Parameters with empty begin and end text, and
            ' the matcher's _Result is read back as the value.
            Dim regexMatch As New AnalysisManage.FieldMatch.RegexMatch(New TextFieldBase(New FieldBase(), "", "", parameters))
            regexMatch.MatchValue(html)
            Return regexMatch._Result
        End Function

        ''' <summary>
        ''' 以 html 中 first 到 last 之间为值：前面到最近的“&lt;”、后面到最近的“&gt;”为界，
        ''' 界不唯一时逐个标记向外扩，直到表达式第一次取到的正是这一段。
        ''' </summary>
        Protected Shared Function Around(ByVal html As String, ByVal first As Integer, ByVal last As Integer) As String
            ' Head is the last "<" before the value and tail the first ">" at or after its end; a
            ' value at position 0 has no "<" before it, so the loop never runs and the result is
            ' empty.
            Dim head As Integer = -1, tail As Integer = html.IndexOf(">"c, last)
            If first > 0 Then head = html.LastIndexOf("<"c, first - 1)
            While head >= 0 AndAlso tail >= 0
                ' The text from head up to the value and from the value's end through tail are
                ' escaped literally, with a lazy value group between them.
                Dim parameters As String = Regex.Escape(html.Substring(head, first - head)) + "(?<value>.*?)" + Regex.Escape(html.Substring(last, tail + 1 - last))
                Dim value As Group = Regex.Match(html, parameters, RegexOptions.Singleline).Groups("value")
                ' Accepted only when the first match on the page captures exactly this span.
                If value.Index = first AndAlso value.Length = last - first Then Return parameters
                ' If an earlier spot matched, the prefix is not unique and widens to the previous
                ' "<"; otherwise the suffix widens to the next ">". For "<b>x</b><b>y</b>" with
                ' value y, "<b>" first captures x at 3, so head moves to 4 and "</b><b>" captures
                ' y at 11.
                If value.Index < first Then
                    ' At head 0 there is no earlier "<"; -1 ends the loop.
                    head = If(head = 0, -1, html.LastIndexOf("<"c, head - 1))
                Else
                    tail = html.IndexOf(">"c, tail + 1)
                End If
            End While
            Return String.Empty
        End Function
    End Class

    ''' <summary>
    ''' 开始符与结束符之间为值，同分析器的 GeneralMatch（开始符、结束符按原文）
    ''' </summary>
    Public Class BaseMatch
        Inherits Pattern

        Protected Overrides Function Create(ByVal html As String, ByVal begin As String, ByVal [end] As String) As String
            ' Begin and end are escaped so their characters match literally, and GeneralMatch
            ' builds the pattern from them.
            Return New AnalysisManage.FieldMatch.GeneralMatch(New TextFieldBase(New FieldBase(), Regex.Escape(begin), Regex.Escape([end]), "")).GetPattern()
        End Function
    End Class

    ''' <summary>
    ''' 跨区：开始符是值的开头、结束符是值的结尾，值可跨过多个标记；界取自值前后的标记
    ''' </summary>
    Public Class Interborough
        Inherits Pattern

        Protected Overrides Function Create(ByVal html As String, ByVal begin As String, ByVal [end] As String) As String
            ' Both boxes are required; end is searched only after the first occurrence of begin.
            If String.IsNullOrEmpty(begin) OrElse String.IsNullOrEmpty([end]) Then Return String.Empty
            Dim first As Integer = html.IndexOf(begin, StringComparison.Ordinal)
            If first < 0 Then Return String.Empty
            Dim last As Integer = html.IndexOf([end], first + begin.Length, StringComparison.Ordinal)
            If last < 0 Then Return String.Empty
            ' The span runs from the start of begin through the end of end, so both markers are
            ' part of the value.
            Return Around(html, first, last + [end].Length)
        End Function
    End Class

    ''' <summary>
    ''' 只给出值（结束符一栏）：界取自值在页面中第一次出现处前后的标记
    ''' </summary>
    Public Class OnlyValue
        Inherits Pattern

        Protected Overrides Function Create(ByVal html As String, ByVal begin As String, ByVal [end] As String) As String
            ' Only the end box is used; its first ordinal occurrence in the page is the value.
            If String.IsNullOrEmpty([end]) Then Return String.Empty
            Dim first As Integer = html.IndexOf([end], StringComparison.Ordinal)
            If first < 0 Then Return String.Empty
            Return Around(html, first, first + [end].Length)
        End Function
    End Class
End Namespace
