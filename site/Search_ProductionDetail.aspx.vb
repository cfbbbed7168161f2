Imports System.Text.RegularExpressions
Imports Lucene.Net.Analysis.Standard
Imports System.Text

Partial Public Class Search_ProductionDetail
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Set only when a snapshot is found for the query string; otherwise it stays Nothing.
    ''' </summary>
    Public PageTitle As String
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim snapshot As LuceneDAL.Snapshot
        Dim SnapsDic As Dictionary(Of String, String)
        If Not Page.IsPostBack Then
            ' Both Guid and ParsingType must be non-empty; the plain And evaluates both checks.
            If Not String.IsNullOrEmpty(Request.QueryString("Guid")) And Not String.IsNullOrEmpty(Request.QueryString("ParsingType")) Then
                snapshot = New LuceneDAL.Snapshot
                SnapsDic = snapshot.GetSnapshot(Request.QueryString("ParsingType"), Request.QueryString("Guid"))
                ' When GetSnapshot returns Nothing, neither label is set here.
                If Not SnapsDic Is Nothing Then
                    ' a type with no Name field (Article, Photo) takes its first stored field as the title
                    Dim strName As String = If(SnapsDic.ContainsKey("Name"), "Name", SnapsDic.Keys.First())
                    ' The lazy pattern removes each tag separately, so "<b>Tea</b>" becomes "Tea"
                    ' rather than an empty string.
                    PageTitle = Regex.Replace(SnapsDic(strName), "<.*?>", "")
                    lblTitle.Text = PageTitle
                    Dim sbContent As New StringBuilder
                    For Each strKey As String In SnapsDic.Keys
                        If strKey <> strName Then
                            ' Every field except the title is added in the dictionary's
                            ' enumeration order, each followed by a line break, with its HTML left
                            ' in place.
                            sbContent.Append(SnapsDic(strKey) + "<br>")
                        End If
                    Next
                    lblContent.Text = sbContent.ToString()
                End If
            End If
        End If
    End Sub

End Class
