' Lets an editor link the current article to other articles and unlink them. Page_Load hides the
' editor while ItemID is null and otherwise binds the current links and a candidate list. The
' search box text decides which candidates BindSearch shows. BindAll writes the "<All>" marker
' into that box so later postbacks repeat the full listing. Each Add or Remove command changes the
' links through RelatedArticleController and then rebinds both lists so they show the change.
Imports DotNetNuke
Imports System.Web.UI.WebControls
Imports RALRORA.DNNArticle.Utility
Imports RALRORA.DNNArticle.Entities
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Common.Utilities

Public Class ctlRelatedArticles
    Inherits EditConotrolBase

    Protected WithEvents lbSaveArticle As Global.System.Web.UI.WebControls.Label
    Protected WithEvents tbFiles As Global.System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents lbRealtedArticles As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lstRelatedArticles As Global.System.Web.UI.WebControls.DataList
    Protected WithEvents txtKey As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents cmdSearch As Global.System.Web.UI.WebControls.Button
    Protected WithEvents cmdShowAll As Global.System.Web.UI.WebControls.Button
    Protected WithEvents lstAdd As Global.System.Web.UI.WebControls.DataList

    Private Myfilename As String = "ctlRelatedArticles.ascx"
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lbRealtedArticles.Text = Localization.GetString("lbRealtedArticles", Localization.GetResourceFile(Me, Myfilename))
        cmdSearch.Text = Localization.GetString("cmdSearch", Localization.GetResourceFile(Me, Myfilename))

        lbSaveArticle.Text = Localization.GetString("lbSaveArticle.Text", Localization.GetResourceFile(Me, Myfilename))
        cmdShowAll.Text = Localization.GetString("cmdShowAll", Localization.GetResourceFile(Me, Myfilename))
        ' When a parent module is set and ItemID is the DotNetNuke null value, only the save
        ' prompt is shown and the method exits before either list is bound. Without a parent
        ' module this check is skipped and binding proceeds.
        If _ParentModule IsNot Nothing Then
            If Null.IsNull(ItemID) Then
                lbSaveArticle.Visible = True
                tbFiles.Visible = False
                Exit Sub
            Else
                lbSaveArticle.Visible = False
                tbFiles.Visible = True
            End If
        End If
        ' This runs on every request, including postbacks, before the button and list command
        ' handlers. Those handlers therefore bind again after they change data.
        BindRelatedArticles()
        BindSearch()

    End Sub
    Private Sub BindRelatedArticles()
        Dim r As New RelatedArticleController
        Dim List As List(Of DNNArticleInfo) = r.GetRelatedDNNArticles(ItemID)
        lstRelatedArticles.DataSource = List
        lstRelatedArticles.DataBind()
    End Sub
    Private Sub BindSearch()
        ' Empty text binds nothing and leaves lstAdd as it was. "<All>" repeats the full listing.
        ' Text that parses as an integer, such as "42", is treated as an item ID and yields a
        ' one-row list, or an empty list if GetDNNArticleByItemID returns Nothing. Any other text
        ' is a keyword search.
        If txtKey.Text <> "" Then
            If txtKey.Text = "<All>" Then
                BindAll()
            Else
                Dim keyId As Integer
                If Not Integer.TryParse(txtKey.Text, keyId) Then
                    Dim d As New DNNArticleController
                    Dim dartlecurrent As DNNArticleInfo = d.GetDNNArticleByItemID(ItemID)
                    Dim search As New SearchCondition()
                    search.SearchKey = txtKey.Text
                    ' The search is restricted to the module ID of the current article.
                    ' GetTopArticlesBySQL gets "Title", 1000 and False, where BindAll passes True.
                    search.modules = dartlecurrent.ModuleId.ToString

                    Dim List As List(Of DNNArticleInfo) = d.GetTopArticlesBySQL(search, "Title", 1000, ParentModule.UserId, False)
                    lstAdd.DataSource = List
                    lstAdd.DataBind()
                Else
                    Dim d As New DNNArticleController
                    Dim dartle As DNNArticleInfo = d.GetDNNArticleByItemID(keyId)
                    Dim List As New List(Of DNNArticleInfo)
                    If dartle IsNot Nothing Then List.Add(dartle)
                    lstAdd.DataSource = List
                    lstAdd.DataBind()
                End If
            End If
        End If
    End Sub

    Private Sub cmdSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSearch.Click
        BindSearch()
    End Sub

    Private Sub lstRelatedArticles_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataListCommandEventArgs) Handles lstRelatedArticles.ItemCommand
        Dim iRelatedArticle As Integer = Null.NullInteger
        ' A non-numeric argument leaves iRelatedArticle at Null.NullInteger, and that value is
        ' still passed to the controller.
        If IsNumeric(e.CommandArgument) Then
            iRelatedArticle = Integer.Parse(e.CommandArgument.ToString)
        End If
        Select Case e.CommandName
            Case "Remove"
                '移除关联
                Dim r As New RelatedArticleController
                r.DeleteRelatedArticle(ItemID, iRelatedArticle)
                BindRelatedArticles()
                BindSearch()
        End Select
    End Sub

    Private Sub lstAdd_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataListCommandEventArgs) Handles lstAdd.ItemCommand
        Dim iRelatedArticle As Integer = Null.NullInteger
        If IsNumeric(e.CommandArgument) Then
            iRelatedArticle = Integer.Parse(e.CommandArgument.ToString)
        End If
        Select Case e.CommandName
            Case "Add"
                '添加关联
                Dim r As New RelatedArticleController
                ' The delete call for the same pair of IDs runs before the add, so adding an
                ' article that is already listed goes through DeleteRelatedArticle first.
                r.DeleteRelatedArticle(ItemID, iRelatedArticle)
                r.AddRelatedArticle(ItemID, iRelatedArticle)
                BindRelatedArticles()
                BindSearch()
        End Select
    End Sub

    Private Sub cmdShowAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdShowAll.Click
        BindAll()
    End Sub

    Private Sub BindAll()
        Dim d As New DNNArticleController
        Dim dartlecurrent As DNNArticleInfo = d.GetDNNArticleByItemID(ItemID)
        Dim search As New SearchCondition()
        search.modules = dartlecurrent.ModuleId.ToString

        Dim List As List(Of DNNArticleInfo) = d.GetTopArticlesBySQL(search, "Title", 1000, ParentModule.UserId, True)
        lstAdd.DataSource = List
        lstAdd.DataBind()
        ' Writing the marker makes later postbacks, through BindSearch in Page_Load, rebuild this
        ' full list instead of running a keyword search for "<All>".
        txtKey.Text = "<All>"
    End Sub
End Class
