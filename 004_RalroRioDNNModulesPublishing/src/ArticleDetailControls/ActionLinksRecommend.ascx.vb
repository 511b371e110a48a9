Imports RalroRio.DNN.Modules.Publishing.DAL
Imports DotNetNuke.Services.Localization
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Namespace ArticleDetailControls
    ''' <summary>
    ''' Recommend action link. It calls a handler page through jQuery and then swaps the link for
    ''' the received panel.
    ''' </summary>
    Public Class ActionLinksRecommend
        Inherits PFDetailUserControl

        Protected linkRecommend As HtmlAnchor
        Protected imgRecommend As HtmlImage
        Protected lblRecommend As Label
        Protected imgRecReceived As HtmlImage
        Protected lblRecReceived As Label
        Protected recReceived As Panel

        Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)
            LoadData()
        End Sub

        Public Overrides Sub LoadData()
            imgRecommend.Src = ResolveUrl(Common.PathToArticleDetail & "Controls/images/recommendation_icon.gif")
            imgRecReceived.Src = ResolveUrl(Common.PathToArticleDetail & "Controls/images/recommendation_icon.gif")

            ' This uses the same href scheme as _ActionLinks, so both links call the one
            ' recommendArticle function.
            linkRecommend.Attributes.Remove("href")
            linkRecommend.Attributes.Add("href", "javascript:recommendArticle('" & ArticleID.ToString & "')")
            lblRecommend.Text = DotNetNuke.Services.Localization.Localization.GetString("lblRecommend", LocalResourceFile)
            ' The resource key is spelled lblRecRecieved, so the resource file must use that exact
            ' spelling.
            lblRecReceived.Text = DotNetNuke.Services.Localization.Localization.GetString("lblRecRecieved", LocalResourceFile)

            Dim strRecommendScript As String
            ' recommendArticle sends a GET with the ArticleID to RecommendArticleHandler.aspx and
            ' ignores the reply body. When the reply arrives, the link fades out and recReceived
            ' fades in. This control does not load PFPu.jQ itself; that comes from the block
            ' ActionLinksEmail registers, so the link works only when that block is on the page.
            strRecommendScript = "function recommendArticle(ArticleID) { var getUrl = '" & ResolveUrl(Common.PathToArticleDetail + "Controls/RecommendArticleHandler.aspx?") & "'; PFPu.jQ.get(getUrl, { ArticleID: ArticleID }, function(data) { PFPu.jQ(""#" & linkRecommend.ClientID & """).fadeOut(function() { PFPu.jQ(""#" & recReceived.ClientID & """).fadeIn(); }); }); } "
            ' The script is registered under the key "recommend", so only the first registration
            ' on a page is kept.
            Page.ClientScript.RegisterClientScriptBlock(GetType(Page), "recommend", strRecommendScript, True)

        End Sub
    End Class
End Namespace
