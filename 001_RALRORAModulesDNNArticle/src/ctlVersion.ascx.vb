' Shows the saved versions of the current article and lets an editor preview, delete or roll back
' to one of them. LoadVersions binds the version list and previews its first entry. Each list
' command carries a version ID, and DNNArticleVersionController turns that version's stored
' content back into an article object for preview or rollback. A rollback first saves the
' article's current state as a new version, so that state is kept before it is replaced.
Imports DotNetNuke
Imports System.Web.UI.WebControls
Imports RALRORA.DNNArticle.Entities
Imports DotNetNuke.Services.Localization

Public Class ctlVersion
    Inherits EditConotrolBase

    Protected WithEvents Table1 As Global.System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents lstVersions As Global.System.Web.UI.WebControls.DataList
    Protected WithEvents tbPreview As Global.System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents lblVersion As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lbVersion As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblTitle As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lbTitle As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblSummary As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lbDescription As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblContent As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lbContent As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblPages As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lstPages As Global.System.Web.UI.WebControls.DataList

    Private Myfilename As String = "ctlVersion.ascx"
    ''' <summary>
    ''' SaveANewVersion receives this value during rollback. It is read from _ParentModule, which
    ''' must be set by then.
    ''' </summary>
    Private ReadOnly Property MaxVersionNumber() As Integer
        Get
            Return _ParentModule.MaxVersionNumber
        End Get
    End Property
    ''' <summary>
    ''' Only captions are set here. The version list is filled through the public LoadVersions, not
    ''' on load.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblContent.Text = Localization.GetString("lblContent", Localization.GetResourceFile(Me, Myfilename))
        lblPages.Text = Localization.GetString("lblPages", Localization.GetResourceFile(Me, Myfilename))
        lblSummary.Text = Localization.GetString("lblSummary", Localization.GetResourceFile(Me, Myfilename))
        lblTitle.Text = Localization.GetString("lblTitle", Localization.GetResourceFile(Me, Myfilename))
        lblVersion.Text = Localization.GetString("lblVersion", Localization.GetResourceFile(Me, Myfilename))
    End Sub

    Private Sub lstVersions_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataListCommandEventArgs) Handles lstVersions.ItemCommand
        ' The version is fetched and deserialized before the command name is checked, so delete
        ' and view do this work too. CommandArgument must convert to an integer or CInt throws.
        Dim versionid As Integer = CInt(e.CommandArgument)
        Dim dv As New DNNArticleVersionController
        Dim version As DNNArticleVersionInfo = dv.GetDNNArticleVersion(versionid)
        Dim OldVersion As ArticleObj = dv.GetObjFromString(version.ArticleContent)

        Select Case e.CommandName
            Case "rollback"
                '回滚
                'rollback
                Dim obj As ArticleObj = dv.GetDNNArticleObj(ItemID)
                ' The current article object is saved with MaxVersionNumber before the rollback
                ' replaces it. If no current object is found, the rollback still proceeds without
                ' that snapshot.
                If obj IsNot Nothing Then
                    dv.SaveANewVersion(obj, MaxVersionNumber)
                End If

                dv.RollbackToOldVersion(OldVersion)

                ' The cast requires the parent module to be a PortalModuleBase so the green
                ' success message can be posted on it.
                DotNetNuke.UI.Skins.Skin.AddModuleMessage(CType(ParentModule, DotNetNuke.Entities.Modules.PortalModuleBase), Localization.GetString("RollBacked", Localization.GetResourceFile(Me, Myfilename)), DotNetNuke.UI.Skins.Controls.ModuleMessage.ModuleMessageType.GreenSuccess)

            Case "delete"
                dv.DeleteDNNArticleVersion(ItemID, versionid)
                ' After deleting, the list is rebound from storage, while the preview table keeps
                ' whatever it showed before.
                lstVersions.DataSource = dv.GetDNNArticleVersions(ItemID)
                lstVersions.DataBind()

            Case "view"
                ShowOldVersion(versionid)
        End Select
    End Sub
    Public Sub LoadVersions()
        Dim dv As New DNNArticleVersionController
        Dim versions As List(Of DNNArticleVersionInfo) = dv.GetDNNArticleVersions(ItemID)
        lstVersions.DataSource = versions
        lstVersions.DataBind()
        If versions.Count > 0 Then
            ' Previews the version at index 0 of the returned list. With no versions, the preview
            ' table keeps its previous visibility.
            ShowOldVersion(versions(0).ItemId)
        End If
    End Sub
    Private Sub ShowOldVersion(ByVal versionid As Integer)
        tbPreview.Visible = True
        Dim dv As New DNNArticleVersionController
        Dim version As DNNArticleVersionInfo = dv.GetDNNArticleVersion(versionid)
        Dim OldVersion As ArticleObj = dv.GetObjFromString(version.ArticleContent)

        lbVersion.Text = version.VersionNumber.ToString
        lbTitle.Text = OldVersion.Article.Title
        ' Description and content are HTML-decoded before going into the labels, so stored encoded
        ' markup renders as HTML rather than as escaped text.
        lbDescription.Text = Server.HtmlDecode(OldVersion.Article.Description)
        lbContent.Text = Server.HtmlDecode(OldVersion.Article.Content)

        lstPages.DataSource = OldVersion.ArticlePages
        lstPages.DataBind()

    End Sub

    Private Sub lstVersions_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataListItemEventArgs) Handles lstVersions.ItemDataBound
        Dim cDelete As LinkButton = CType(e.Item.FindControl("cDelete"), LinkButton)
        ' onClick returns the result of confirm, so when the user declines, the postback is
        ' cancelled and delete or rollback does not run.
        cDelete.Attributes.Add("onClick", "javascript:return confirm('" & Localization.GetString("DeleteVersion", Localization.GetResourceFile(Me, Myfilename)) & "');")
        Dim crollback As LinkButton = CType(e.Item.FindControl("cRollBack"), LinkButton)
        crollback.Attributes.Add("onClick", "javascript:return confirm('" & Localization.GetString("RollBackVersion", Localization.GetResourceFile(Me, Myfilename)) & "');")
    End Sub


    Private Sub lstPages_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataListItemEventArgs) Handles lstPages.ItemDataBound

        Dim lblPageTitle As Label = CType(e.Item.FindControl("lblPageTitle"), Label)

        Dim lblPageContent As Label = CType(e.Item.FindControl("lblPageContent"), Label)
        ' Every page row gets the same two captions from this control's resource file.
        lblPageTitle.Text = Localization.GetString("lblPageTitle", Localization.GetResourceFile(Me, Myfilename))

        lblPageContent.Text = Localization.GetString("lblPageContent", Localization.GetResourceFile(Me, Myfilename))
    End Sub
End Class
