Imports System.Web
Imports System.Web.UI.WebControls
Imports DotNetNuke.Common
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Entities.Modules

''' <summary>
''' The gallery's search view: the photos the gallery's search returns, as a plain list of thumbnails. Under a
''' gallery's "search" key (the links of the tag cloud, the calendar and the about-this-photo panel) those of a
''' tag (tagId) or of a day (takenDate or createdDate, yyyyMMdd, for duration days) in that gallery, or in the
''' whole portal with crossModule; as the search module's view, those a keyword finds as its settings say
''' (SearchMode, LinkedModule). Each leads to the photo in its gallery, or opens in the lightbox when the host's
''' ResultsMode is Lightbox.
''' </summary>
Public Class Search
    Inherits GlbControlBase
    Implements IActionable

    Protected pnlKeyword As Panel
    Protected txtKeyword As TextBox
    Protected WithEvents btnSearch As Button
    Protected lblMessage As Label
    Protected rptResults As Repeater

    Private _lightbox As Boolean

    Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Try
            _lightbox = HostSettingsController.GetHostSettings(PortalId, "ResultsMode") = "Lightbox"
            If _lightbox Then
                RegisterScriptLibrary("thickbox.js")
                RegisterScriptLibrary("UMG_thickbox.js")
            End If
            pnlKeyword.Visible = Request.QueryString("ctl") = ""
            If Not Page.IsPostBack Then
                Dim tagId As Integer = Utility.SafeParse(Request.QueryString("tagId"))
                Dim dateKey As String = Request.QueryString("takenDate") & Request.QueryString("createdDate")
                Dim day As Date
                If tagId > 0 Then
                    Bind(PhotoController.ListByTagId(tagId))
                ElseIf Date.TryParseExact(dateKey, "yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, day) Then
                    Dim duration As Integer = Math.Max(1, Utility.SafeParse(Request.QueryString("duration")))
                    Dim galleryId As Integer = If(Request.QueryString("crossModule") = "true", -1, ModuleId)
                    Bind(PhotoController.ListByModuleId(galleryId, PortalId, day, day.AddDays(duration), Request.QueryString("takenDate") <> "", 0))
                End If
            End If
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Private Sub btnSearch_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSearch.Click
        If txtKeyword.Text.Trim() = "" Then Return
        Bind(PhotoController.Search(PortalId, txtKeyword.Text.Trim(), ModuleSetting("SearchMode") = "Word", Utility.SafeParse(ModuleSetting("LinkedModule"))))
    End Sub

    Private Sub Bind(ByVal photos As ArrayList)
        lblMessage.Text = If(photos.Count = 0, Localize("NoResults"), Localize("XResults").Replace("[X]", photos.Count.ToString()))
        rptResults.DataSource = photos
        rptResults.DataBind()
    End Sub

    ''' <summary>A result: its thumbnail and title, leading to the photo in its gallery or in the lightbox.</summary>
    Public Function GetResult(ByVal photo As PhotoInfo) As String
        Dim large As String = "", thumbnail As String = "", download As String = ""
        FormatedFilePaths(photo, large, thumbnail, download)
        Dim title As String = Server.HtmlEncode(photo.Title)
        Dim link As String
        If _lightbox Then
            link = "href=""" & Server.HtmlEncode(large) & """ onclick=""tb_show('" & Server.HtmlEncode(HttpUtility.JavaScriptStringEncode(photo.Title)) & "', this.href); return false;"""
        Else
            Dim gallery As ModuleInfo = New ModuleController().GetModule(AlbumController.Get(photo.AlbumId).ModuleId, -1)
            link = "href=""" & Server.HtmlEncode(NavigateURL(gallery.TabID, "", "AlbumId=" & photo.AlbumId.ToString(), "PhotoId=" & photo.ItemId.ToString())) & """"
        End If
        Return "<a " & link & "><img src=""" & Server.HtmlEncode(thumbnail) & """ alt=""" & title & """ /></a><br /><a " & link & ">" & title & "</a>"
    End Function

    Public ReadOnly Property ModuleActions() As DotNetNuke.Entities.Modules.Actions.ModuleActionCollection Implements IActionable.ModuleActions
        Get
            Dim actions As New DotNetNuke.Entities.Modules.Actions.ModuleActionCollection
            actions.Add(GetNextActionID, Localize("ModuleSettings.Action"), "ModuleSettings.Action", "", "", EditUrl("ModuleSettings"), False, DotNetNuke.Security.SecurityAccessLevel.Edit, True, False)
            Return actions
        End Get
    End Property

End Class
