Imports RalroRio.DNN.Modules.Publishing.DAL
Imports DotNetNuke.Services.Localization
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Namespace ArticleDetailControls
    Public Class ActionLinksPrint
        Inherits PFDetailUserControl

        Protected lbllinkPrint As Label
        Protected linkPrint As HtmlAnchor
        Protected imgPrint As HtmlImage

        Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)
            LoadData()
        End Sub

        ''' <summary>
        ''' Builds the print page link from ArticleID, PrintTemplate and the portal ID. For article
        ''' 42, template Basic and portal 0, the link is
        ''' ArticleDetailPrint.aspx?ArticleID=42&amp;Template=Basic&amp;siteID=0 under the module's
        ''' fixed folder.
        ''' </summary>
        Public Overrides Sub LoadData()
            linkPrint.HRef = ResolveUrl("~/DesktopModules/RalroRioPublish/ArticleDetail/ArticleDetailPrint.aspx?") & "ArticleID=" & ArticleID.ToString & "&Template=" & PrintTemplate & "&siteID=" & PortalId.ToString
            imgPrint.Src = ResolveUrl("~/DesktopModules/RalroRioPublish/ArticleDetail/Controls/images/print_icon.gif")
            lbllinkPrint.Text = DotNetNuke.Services.Localization.Localization.GetString("linkPrint", LocalResourceFile)
        End Sub
    End Class
End Namespace
