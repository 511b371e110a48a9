Option Strict On
Option Explicit On 

Imports System.Web.UI.WebControls
Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.UI


''' <summary>
''' Lists photos, comments or albums that belong to another gallery module through one Repeater,
''' building each row from text templates whose bracketed tokens are replaced with item values; it
''' also offers a module settings action through IActionable.
''' </summary>
Public MustInherit Class FreeContentList
    Inherits GlbControlBase
    Implements Entities.Modules.IActionable

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    ''' <summary>
    ''' Every row, including header, footer and separators, is produced in
    ''' rptTopPhotos_ItemDataBound as a Literal, so the markup of the repeater items is never used
    ''' for content.
    ''' </summary>
    Protected WithEvents rptFreeContent As System.Web.UI.WebControls.Repeater
    ''' <summary>
    ''' Stays empty unless the source module runs in PersonalGallery or ProfileIntegration mode;
    ''' when set it becomes an extra query string name in generated links, paired with the creator's
    ''' user id.
    ''' </summary>
    Private userGalleryKey As String = ""
    ''' <summary>
    ''' Source tab and module read from settings in Page_Load: fromTab is the target of every
    ''' generated [LINK], and fromModule is the module whose content and settings are read.
    ''' </summary>
    Private fromTab As Integer
    Private fromModule As Integer

    ''' <summary>
    ''' Filled once in Page_Load and read by every ItemDataBound call; the body template is copied
    ''' per item, so these four strings keep their page-level form for the whole request.
    ''' </summary>
    Private headerTemplate As String
    Private bodyTemplate As String
    Private footerTemplate As String
    Private separatorTemplate As String

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object


    Private Sub Page_Init(sender As System.Object, e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' The order matters: templates are loaded and their page-level tokens resolved before
    ''' DataBind, because binding raises ItemDataBound, which reads the template fields straight
    ''' away.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' intAlbums filters by album, or picks the ListByUserId overload; intMaxResults caps
            ' the list; intContentType is the numeric filter passed unchanged to PhotoController.
            Dim intAlbums, intMaxResults, intContentType As Integer

            ' Default filter for any content type not remapped below, such as Photos, Comments or
            ' Albums.
            intContentType = 1

            'get the content type
            Dim strContentType As String = Me("ContentType")

            ' All four media names share the Photos template folder and the Photos branch of the
            ' Select below, and differ only in the numeric filter; for example "Videos" reads
            ' templates from DisplayTemplates/Photos/<TemplateFolder>/ and filters with 2.
            If (strContentType = "Medias") Then
                strContentType = "Photos"
                intContentType = 0
            ElseIf (strContentType = "Videos") Then
                strContentType = "Photos"
                intContentType = 2
            ElseIf (strContentType = "Audios") Then
                strContentType = "Photos"
                intContentType = 4
            ElseIf (strContentType = "Flashs") Then
                strContentType = "Photos"
                intContentType = 8
            End If

            'get templates
            Dim strTemplatesFolder As String = ModulePath & "DisplayTemplates/" & strContentType & "/" & Me("TemplateFolder") & "/"

            ' Only the exact text "True" selects the template files; any other value reads the
            ' four templates from settings, with header and footer taken through
            ' LongModuleSetting.
            If Me("UseCoreTemplates") = "True" Then
                'Use core templates
                headerTemplate = Utility.ReadText(Server.MapPath(strTemplatesFolder & "Header.txt"))
                bodyTemplate = Utility.ReadText(Server.MapPath(strTemplatesFolder & "Body.txt"))
                footerTemplate = Utility.ReadText(Server.MapPath(strTemplatesFolder & "Footer.txt"))
                separatorTemplate = Utility.ReadText(Server.MapPath(strTemplatesFolder & "Separator.txt"))
            Else
                headerTemplate = LongModuleSetting("HeaderTemplate")
                bodyTemplate = Me("BodyTemplate")
                footerTemplate = LongModuleSetting("FooterTemplate")
                separatorTemplate = Me("SeparatorTemplate")
            End If

            'Match the [CURRENTFOLDER]
            headerTemplate = headerTemplate.Replace("[CURRENTFOLDER]", strTemplatesFolder.Replace(" ", "%20"))
            ' Only header and footer receive [CURRENTFOLDER], [MODULEPATH] and [MODULEID]; in body
            ' and separator they stay literal. Spaces become %20 so the folder works inside URLs,
            ' for example "Dark Blue" gives "Dark%20Blue".
            footerTemplate = footerTemplate.Replace("[CURRENTFOLDER]", strTemplatesFolder.Replace(" ", "%20"))

            'Match the [MODULEPATH]
            headerTemplate = headerTemplate.Replace("[MODULEPATH]", ModulePath)
            footerTemplate = footerTemplate.Replace("[MODULEPATH]", ModulePath)

            ' ModuleId here is this list module's own id, not the source module in fromModule.
            headerTemplate = headerTemplate.Replace("[MODULEID]", ModuleId.ToString())
            footerTemplate = footerTemplate.Replace("[MODULEID]", ModuleId.ToString())

            'Check if jQuery is required
            If headerTemplate.IndexOf("[JQUERY]") >= 0 Then
                ' Each script marker is removed from the header and then triggers a registration;
                ' only the header is searched, so a marker placed in the body or footer stays as
                ' text and loads nothing.
                headerTemplate = headerTemplate.Replace("[JQUERY]", "")
                RegisterScriptLibrary("jQuery.min.js")
                ' The inline script calls jQuery.noConflict only when the text of the current $ is
                ' shorter than 100 characters.
                RegisterScriptBlock("jQueryNoConflict", "if(($+"""").length<100) jQuery.noConflict();")
            End If

            If headerTemplate.IndexOf("[GOOGLEMAPSAPI]") >= 0 Then
                headerTemplate = headerTemplate.Replace("[GOOGLEMAPSAPI]", "")
                ' The script URL ends with a key read from the host setting GoogleMapsAPIKey for
                ' this portal.
                RegisterScriptLibrary("GoogleMapsAPI", "http://maps.google.com/maps?file=api&v=2&key=" & HostSettingsController.GetHostSettings(PortalId, "GoogleMapsAPIKey"))
            End If

            If (headerTemplate.IndexOf("[EVENT]") >= 0) Then
                headerTemplate = headerTemplate.Replace("[EVENT]", "")
                RegisterScriptLibrary("Event.js")
            End If

            If headerTemplate.IndexOf("[THICKBOX]") >= 0 Then
                headerTemplate = headerTemplate.Replace("[THICKBOX]", "")
                RegisterScriptLibrary("thickbox.js")
                RegisterScriptLibrary("UMG_thickbox.js")
                ' uvgPath gives the client scripts the full address of the module folder, domain
                ' plus ModulePath, and the Thickbox stylesheet is added as a separate link block.
                RegisterScriptBlock("uvgPath", "var uvgPath = '" + GetDomain() + ModulePath + "';")
                DotNetNuke.UI.Utilities.ClientAPI.RegisterClientScriptBlock(Page, "ThickboxCss", "<link rel=""stylesheet"" type=""text/css"" href=""" & ResolveUrl("Thickbox.css") & """ media=""screen"" />")
            End If

            If (headerTemplate.IndexOf("[HIGHSLIDE]") >= 0) Then
                headerTemplate = headerTemplate.Replace("[HIGHSLIDE]", "")
                RegisterScriptLibrary("highslide-with-gallery.js")
            End If

            ' TabId and ModuleId settings name the gallery whose content is listed; both go
            ' through Utility.SafeParse rather than a plain conversion.
            fromTab = Utility.SafeParse(Me("TabId"))
            fromModule = Utility.SafeParse(Me("ModuleId"))

            'Retrieve user unique key
            Dim moduleSettings As Hashtable = New Entities.Modules.ModuleController().GetModuleSettings(fromModule)

            ' GalleryMode comes from the source module's settings; any exception while converting
            ' it falls back to RunMode.Normal.
            Dim intMode As RunMode
            Try
                intMode = CType(CInt(moduleSettings("GalleryMode")), RunMode)
            Catch objException As Exception
                intMode = RunMode.Normal
            End Try
            ' In the two per-user modes the source module's UserKey setting becomes
            ' userGalleryKey, used later by the link builders.
            If (intMode = RunMode.PersonalGallery Or intMode = RunMode.ProfileIntegration) Then
                userGalleryKey = Utility.SafeToString(moduleSettings("UserKey"))
            End If

            ' In the specific-user branch intAlbums only selects which ListByUserId overload runs;
            ' in the other branches it is passed as the album filter.
            intAlbums = Utility.SafeParse(Me("Albums"))
            intMaxResults = Utility.SafeParse(Me("MaxResults"))

            ' Only these three values bind data; any other content type binds nothing, so the
            ' repeater renders no header or footer either.
            Select Case strContentType
                Case "Photos"
                    ' SortBy is lowered, so the special value below must be matched in lower case.
                    Dim strSortBy As String = Me("SortBy").ToLower

                    Dim objPhotos As ArrayList
                    If (strSortBy = "speceficuser's") Then

                        ' UserKey holds the name of a query string parameter, not a user id; with
                        ' UserKey "uid" and a request carrying uid=42, intUserKey becomes 42.
                        Dim strUserKey As String = Me("UserKey")
                        Dim intUserKey As Integer = Utility.SafeParse(Request.QueryString(strUserKey))

                        ' A positive album value calls the overload that takes
                        ' PhotoStatus.Approved; otherwise every photo of the user in fromModule is
                        ' fetched and unapproved ones are removed afterwards.
                        If intAlbums > 0 Then
                            objPhotos = PhotoController.ListByUserId(intAlbums, intUserKey, PhotoStatus.Approved, intContentType, False)
                        Else
                            objPhotos = PhotoController.ListByUserId(fromModule, intUserKey, intContentType)

                            ' Walks backwards so RemoveAt never shifts an entry that has not been
                            ' checked yet; with three items, removing index 2 leaves indexes 0 and
                            ' 1 unchanged.
                            For intIndx As Integer = objPhotos.Count - 1 To 0 Step -1
                                If Not CType(objPhotos(intIndx), PhotoInfo).Approved Then objPhotos.RemoveAt(intIndx)
                            Next
                        End If
                    Else
                        ' Every sort value other than the specific-user one goes to
                        ' PhotoController.List together with intMaxResults; the specific-user
                        ' branch does not use intMaxResults.
                        objPhotos = PhotoController.List(fromModule, intAlbums, intMaxResults, strSortBy, intContentType)
                    End If
                    rptFreeContent.DataSource = objPhotos
                    rptFreeContent.DataBind()
                Case "Comments"
                    ' Comments use the same album, count and lower-cased sort settings; content
                    ' type has no effect here.
                    Dim objComments As ArrayList = CommentController.List(fromModule, intAlbums, intMaxResults, Me("SortBy").ToLower)
                    rptFreeContent.DataSource = objComments
                    rptFreeContent.DataBind()
                Case "Albums"
                    ' Albums take no album filter, only the source module, the count and the sort
                    ' order.
                    Dim objAlbums As ArrayList = AlbumController.List(fromModule, intMaxResults, Me("SortBy").ToLower)
                    rptFreeContent.DataSource = objAlbums
                    rptFreeContent.DataBind()
            End Select

        Catch exc As Exception
            ' Any exception in loading or binding, including ones raised by the row handlers
            ' during DataBind, ends up here.
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    ''' <summary>
    ''' Sends each repeater item to the binder for its kind; the four If blocks are independent, and
    ''' each item type matches at most one of them.
    ''' </summary>
    Private Sub rptTopPhotos_ItemDataBound(ByVal source As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rptFreeContent.ItemDataBound
        If e.Item.ItemType = ListItemType.Header Then
            BindHeader(e.Item.Controls)
        End If

        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            ' The overload is chosen by the runtime type of the data item; anything that is
            ' neither PhotoInfo nor CommentInfo is cast to AlbumInfo.
            If TypeOf (e.Item.DataItem) Is PhotoInfo Then
                BindBody(e.Item.Controls, CType(e.Item.DataItem, PhotoInfo))
            ElseIf TypeOf (e.Item.DataItem) Is CommentInfo Then
                BindBody(e.Item.Controls, CType(e.Item.DataItem, CommentInfo))
            Else
                BindBody(e.Item.Controls, CType(e.Item.DataItem, AlbumInfo))
            End If
        End If

        If e.Item.ItemType = ListItemType.Footer Then
            BindFooter(e.Item.Controls)
        End If

        If e.Item.ItemType = ListItemType.Separator Then
            BindSeparator(e.Item.Controls)
        End If
    End Sub

    ''' <summary>
    ''' Header text goes out as-is through a Literal, without encoding.
    ''' </summary>
    Private Sub BindHeader(ByRef controls As System.Web.UI.ControlCollection)
        Dim _litText As New System.Web.UI.WebControls.Literal
        _litText.Text = headerTemplate
        controls.Add(_litText)
    End Sub

    Private Sub BindFooter(ByRef controls As System.Web.UI.ControlCollection)
        Dim _litText As New System.Web.UI.WebControls.Literal
        _litText.Text = footerTemplate
        controls.Add(_litText)
    End Sub

    ''' <summary>
    ''' Works on a copy of bodyTemplate so the shared template keeps its tokens for the next row.
    ''' </summary>
    Private Sub BindBody(ByRef controls As System.Web.UI.ControlCollection, ByVal objPhotoInfo As PhotoInfo)
        Dim strItemTemplate As String = bodyTemplate
        Dim _litText As New System.Web.UI.WebControls.Literal

        ReplacePhotoTokens(strItemTemplate, objPhotoInfo)

        _litText.Text = strItemTemplate
        controls.Add(_litText)
    End Sub

    ''' <summary>
    ''' Comment tokens are replaced before ReplacePhotoTokens runs, so [AUTHOR] and [AUTHORID] show
    ''' the comment's author; by the time the photo tokens run, those tokens are already gone.
    ''' </summary>
    Private Sub BindBody(ByRef controls As System.Web.UI.ControlCollection, ByVal objPhotoReviewInfo As CommentInfo)
        Dim strItemTemplate As String = bodyTemplate
        Dim _litText As New System.Web.UI.WebControls.Literal
        Dim objPhotoInfo As PhotoInfo

        If (strItemTemplate.IndexOf("[IP]") >= 0) Then
            strItemTemplate = strItemTemplate.Replace("[IP]", objPhotoReviewInfo.UserIP)
        End If
        If (strItemTemplate.IndexOf("[COMMENT]") >= 0) Then
            strItemTemplate = strItemTemplate.Replace("[COMMENT]", System.Web.HttpUtility.HtmlEncode(objPhotoReviewInfo.Comment))
        End If
        If (strItemTemplate.IndexOf("[POSTEDDATE]") >= 0) Then
            strItemTemplate = strItemTemplate.Replace("[POSTEDDATE]", Utility.FriendlyDateTime(objPhotoReviewInfo.CreatedDate))
        End If
        If (strItemTemplate.IndexOf("[AUTHOR]") >= 0) Then
            ' A UserId above zero is looked up as a user name; zero or negative shows the
            ' localized AnonymousUser text.
            If (objPhotoReviewInfo.UserId > 0) Then
                strItemTemplate = strItemTemplate.Replace("[AUTHOR]", Utility.GetUserName(objPhotoReviewInfo.UserId, PortalId))
            Else
                strItemTemplate = strItemTemplate.Replace("[AUTHOR]", Localize("AnonymousUser"))
            End If
        End If
        If strItemTemplate.IndexOf("[AUTHORID]") >= 0 Then
            strItemTemplate = strItemTemplate.Replace("[AUTHORID]", objPhotoReviewInfo.UserId.ToString())
        End If

        'Replace photo tokens
        objPhotoInfo = PhotoController.Get(objPhotoReviewInfo.PhotoId)
        ' Looks up the photo that each comment belongs to, one PhotoController.Get call per row,
        ' so all photo tokens also work in comment templates.
        ReplacePhotoTokens(strItemTemplate, objPhotoInfo)

        _litText.Text = strItemTemplate
        controls.Add(_litText)
    End Sub

    ''' <summary>
    ''' Album rows have their own token set; photo tokens such as [THUMBNAIL] are not replaced here.
    ''' </summary>
    Private Sub BindBody(ByRef controls As System.Web.UI.ControlCollection, ByVal objAlbumInfo As AlbumInfo)
        Dim strItemTemplate As String = bodyTemplate
        Dim _litText As New System.Web.UI.WebControls.Literal

        'Replace common tokens
        strItemTemplate = strItemTemplate.Replace("[TITLE]", System.Web.HttpUtility.HtmlEncode(objAlbumInfo.Title))
        strItemTemplate = strItemTemplate.Replace("[DESCRIPTION]", System.Web.HttpUtility.HtmlEncode(objAlbumInfo.Description))
        strItemTemplate = strItemTemplate.Replace("[CREATEDDATE]", objAlbumInfo.CreatedDate.ToString)
        strItemTemplate = strItemTemplate.Replace("[ALBUMID]", objAlbumInfo.ItemId.ToString)

        Dim strLogoTag As String

        'Parse Pagelink
        If (strItemTemplate.IndexOf("[LINK]") >= 0) Then
            ' Builds the query part of the album link; for album 7 with userGalleryKey "uid" and
            ' creator 3 it gives "AlbumId=7&uid=3", which NavigateURL turns into a URL on fromTab.
            strLogoTag = "AlbumId=" & objAlbumInfo.ItemId.ToString
            If userGalleryKey <> "" Then
                strLogoTag &= "&" & userGalleryKey & "=" & objAlbumInfo.CreatedByUser.ToString
            End If
            Dim strPagelink As String = NavigateURL(fromTab, "", strLogoTag)
            strItemTemplate = strItemTemplate.Replace("[LINK]", strPagelink)
        End If

        ' Thumbnail folder of the album: portal home directory, then ServerPath_Left, then "/tn/";
        ' [LOGOPATH] is replaced with it whether or not [LOGO] is used.
        Dim strLogoPath As String = PortalSettings.HomeDirectory & objAlbumInfo.ServerPath_Left & "/tn/"

        'Parse logo
        strItemTemplate = strItemTemplate.Replace("[LOGOPATH]", strLogoPath)
        If (strItemTemplate.IndexOf("[LOGO]") >= 0) Then
            ' An empty logo leaves nothing, a logo that is a URL is used as the image source, and
            ' any other value is treated as a file name inside the tn folder.
            If (objAlbumInfo.Logo = "") Then
                strItemTemplate = strItemTemplate.Replace("[LOGO]", "")
            ElseIf (Utility.IsURL(objAlbumInfo.Logo)) Then
                strItemTemplate = strItemTemplate.Replace("[LOGO]", "<img src=""" & System.Web.HttpUtility.HtmlAttributeEncode(objAlbumInfo.Logo) & """ border=0>")
            Else
                strItemTemplate = strItemTemplate.Replace("[LOGO]", "<img src='" & strLogoPath & objAlbumInfo.Logo & "' border=0>")
            End If
        End If

        strItemTemplate = strItemTemplate.Replace("[ALBUMID]", objAlbumInfo.ItemId.ToString)
        If (strItemTemplate.IndexOf("[AUTHOR]") >= 0) Then
            ' If looking up the user name throws, the token becomes empty instead of failing the
            ' row.
            Try
                strItemTemplate = strItemTemplate.Replace("[AUTHOR]", Utility.GetUserName(objAlbumInfo.CreatedByUser, PortalId))
            Catch objException As Exception
                strItemTemplate = strItemTemplate.Replace("[AUTHOR]", "")
            End Try
        End If
        If (strItemTemplate.IndexOf("[OWNER]") >= 0) Then
            Try
                strItemTemplate = strItemTemplate.Replace("[OWNER]", Utility.GetUserName(objAlbumInfo.Owner, PortalId))
            Catch objException As Exception
                strItemTemplate = strItemTemplate.Replace("[OWNER]", "")
            End Try
        End If
        If strItemTemplate.IndexOf("[AUTHORID]") >= 0 Then
            strItemTemplate = strItemTemplate.Replace("[AUTHORID]", objAlbumInfo.CreatedByUser.ToString)
        End If
        If strItemTemplate.IndexOf("[OWNERID]") >= 0 Then
            strItemTemplate = strItemTemplate.Replace("[OWNERID]", objAlbumInfo.Owner.ToString)
        End If

        ' Handles [DESCRIPTION:n] tokens one at a time from the left until none remain; the
        ' description is cut to n characters before encoding, so "[DESCRIPTION:10]" on "Summer
        ' holiday" gives "Summer hol...", while a description of n characters or fewer is kept
        ' whole.
        If strItemTemplate.IndexOf("[DESCRIPTION:") >= 0 Then
            While (strItemTemplate.IndexOf("[DESCRIPTION:") >= 0)
                Dim strTitle As String
                Dim intFoundLenth As Integer = "[DESCRIPTION:".Length
                Dim intFoundPosition As Integer = strItemTemplate.IndexOf("[DESCRIPTION:")
                Dim intEndPosition As Integer = strItemTemplate.IndexOf("]", intFoundPosition)
                ' The number between the colon and the first following "]" is the maximum length;
                ' a token with no closing bracket makes Substring throw, which ends up in the
                ' Page_Load handler.
                Dim intMaxLenth As Integer = Utility.SafeParse(strItemTemplate.Substring(intFoundPosition + intFoundLenth, intEndPosition - intFoundPosition - intFoundLenth))
                If intMaxLenth < objAlbumInfo.Description.Length Then
                    strTitle = objAlbumInfo.Description.Substring(0, intMaxLenth) & "..."
                Else
                    strTitle = objAlbumInfo.Description
                End If
                strItemTemplate = strItemTemplate.Substring(0, intFoundPosition) & System.Web.HttpUtility.HtmlEncode(strTitle) & strItemTemplate.Substring(intEndPosition + 1)
            End While
        End If

        _litText.Text = strItemTemplate
        controls.Add(_litText)
    End Sub

    ''' <summary>
    ''' Shared by the photo and comment rows; strTemplate is passed ByRef and every replacement is
    ''' written back into the caller's copy.
    ''' </summary>
    Private Sub ReplacePhotoTokens(ByRef strTemplate As String, ByVal objPhotoInfo As PhotoInfo)
        Dim strLink, strItemDescription As String
        Dim objAlbumInfo As AlbumInfo

        'Format photos
        Dim strPhoto As String = ""
        Dim strThumbnail As String = ""
        Dim strDeleldLink As String = ""

        ' The three locals are passed to FormatedFilePaths, and [THUMBNAIL] and [PHOTO] take
        ' whatever values they hold afterwards.
        FormatedFilePaths(objPhotoInfo, strPhoto, strThumbnail, strDeleldLink)

        strTemplate = strTemplate.Replace("[THUMBNAIL]", strThumbnail)
        strTemplate = strTemplate.Replace("[PHOTO]", strPhoto)

        strTemplate = strTemplate.Replace("[TITLE]", System.Web.HttpUtility.HtmlEncode(objPhotoInfo.Title))
        strTemplate = strTemplate.Replace("[DESCRIPTION]", System.Web.HttpUtility.HtmlEncode(objPhotoInfo.Description))

        'Process safe title
        If (strTemplate.IndexOf("[SAFETITLE]") >= 0) Then strTemplate = strTemplate.Replace("[SAFETITLE]", System.Web.HttpUtility.HtmlEncode(objPhotoInfo.Title.Replace("'", "")))
        ' The SAFE variants drop single quotes before encoding, for example "Tom's dog" becomes
        ' "Toms dog".
        If (strTemplate.IndexOf("[SAFEDESCRIPTION]") >= 0) Then strTemplate = strTemplate.Replace("[SAFEDESCRIPTION]", System.Web.HttpUtility.HtmlEncode(objPhotoInfo.Description.Replace("'", "")))

        'Parse logo link
        strLink = "AlbumId=" & objPhotoInfo.AlbumId.ToString & "&PhotoId=" & objPhotoInfo.ItemId.ToString
        ' Photo links carry both AlbumId and PhotoId, plus the creator under userGalleryKey in the
        ' per-user modes.
        If userGalleryKey <> "" Then
            strLink &= "&" & userGalleryKey & "=" & objPhotoInfo.CreatedByUser.ToString
        End If
        strTemplate = strTemplate.Replace("[LINK]", NavigateURL(fromTab, "", strLink))

        ' [LINKTO] is filled with the photo's SafeLink value.
        If (strTemplate.IndexOf("[LINKTO]") >= 0) Then strTemplate = strTemplate.Replace("[LINKTO]", objPhotoInfo.SafeLink)

        strTemplate = strTemplate.Replace("[CREATEDDATE]", Utility.FriendlyDateTime(objPhotoInfo.CreatedDate))
        strTemplate = strTemplate.Replace("[PHOTOID]", objPhotoInfo.ItemId.ToString)
        If strTemplate.IndexOf("[AUTHOR]") >= 0 Then
            Try
                strTemplate = strTemplate.Replace("[AUTHOR]", Utility.GetUserName(objPhotoInfo.CreatedByUser, PortalId))
            Catch objException As Exception
                strTemplate = strTemplate.Replace("[AUTHOR]", "")
            End Try
        End If
        If strTemplate.IndexOf("[AUTHORID]") >= 0 Then
            strTemplate = strTemplate.Replace("[AUTHORID]", objPhotoInfo.CreatedByUser.ToString)
        End If
        ' The album is fetched for every photo, even when no album token is present, because
        ' [TAGS] and ProcessCustomThumbToken need it as well.
        objAlbumInfo = AlbumController.Get(objPhotoInfo.AlbumId)
        If strTemplate.IndexOf("[ALBUMTITLE]") >= 0 Then
            strTemplate = strTemplate.Replace("[ALBUMTITLE]", System.Web.HttpUtility.HtmlEncode(objAlbumInfo.Title))
        End If
        If strTemplate.IndexOf("[ALBUMID]") >= 0 Then
            strTemplate = strTemplate.Replace("[ALBUMID]", objAlbumInfo.ItemId.ToString)
        End If
        If strTemplate.IndexOf("[ALBUMDESCRIPTION]") >= 0 Then
            strTemplate = strTemplate.Replace("[ALBUMDESCRIPTION]", System.Web.HttpUtility.HtmlEncode(objAlbumInfo.Description))
        End If
        If strTemplate.IndexOf("[AVERAGERATING]") >= 0 Then
            ' A rating of zero or less shows the localized NotRated text rather than the number.
            If objPhotoInfo.AverageRating > 0 Then
                strTemplate = strTemplate.Replace("[AVERAGERATING]", objPhotoInfo.AverageRating.ToString)
            Else
                strTemplate = strTemplate.Replace("[AVERAGERATING]", Localize("NotRated"))
            End If
        End If
        If strTemplate.IndexOf("[TOTALRATINGS]") >= 0 Then
            strTemplate = strTemplate.Replace("[TOTALRATINGS]", objPhotoInfo.TotalRatings.ToString)
        End If
        ' Only the first [CREATEDDATE:format] is read, though Replace also fills any identical
        ' copies of it; a format that ToString rejects is silently ignored and the token stays in
        ' the output.
        If (strTemplate.IndexOf("[CREATEDDATE:") >= 0) Then
            Dim strFormat As String = strTemplate.Substring(strTemplate.IndexOf("[CREATEDDATE:") + "[CREATEDDATE:".Length)
            strFormat = strFormat.Substring(0, strFormat.IndexOf("]"))
            Try
                strTemplate = strTemplate.Replace("[CREATEDDATE:" & strFormat & "]", objPhotoInfo.CreatedDate.ToString(strFormat))
            Catch exc As Exception

            End Try
        End If
        If strTemplate.IndexOf("[TAKENDATE]") >= 0 Then
            strTemplate = strTemplate.Replace("[TAKENDATE]", objPhotoInfo.TakenDate.ToShortDateString)
        End If
        If strTemplate.IndexOf("[TAKENTIME]") >= 0 Then
            strTemplate = strTemplate.Replace("[TAKENTIME]", objPhotoInfo.TakenDate.ToShortTimeString)
        End If
        ' If either token is present, both latitude and longitude are replaced.
        If strTemplate.IndexOf("[LATITUDE]") >= 0 Or strTemplate.IndexOf("[LONGITUDE]") >= 0 Then
            strTemplate = strTemplate.Replace("[LATITUDE]", objPhotoInfo.GPSLatitude.ToString)
            strTemplate = strTemplate.Replace("[LONGITUDE]", objPhotoInfo.GPSLongitude.ToString)
        End If
        If strTemplate.IndexOf("[TAKENDAYSAGO]") >= 0 Then
            ' A TakenDate equal to Nothing, the default date, gives -1; otherwise the value is the
            ' count of day boundaries from TakenDate to now.
            If objPhotoInfo.TakenDate = Nothing Then
                strTemplate = strTemplate.Replace("[TAKENDAYSAGO]", "-1")
            Else
                strTemplate = strTemplate.Replace("[TAKENDAYSAGO]", DateDiff(DateInterval.Day, objPhotoInfo.TakenDate, Date.Now).ToString)
            End If
        End If
        ' Same truncation rule as the album [DESCRIPTION:n] handling, applied to the photo
        ' description.
        While (strTemplate.IndexOf("[DESCRIPTION:") >= 0)
            Dim intFoundLenth As Integer = "[DESCRIPTION:".Length
            Dim intFoundPosition As Integer = strTemplate.IndexOf("[DESCRIPTION:")
            Dim intEndPosition As Integer = strTemplate.IndexOf("]", intFoundPosition)
            Dim intMaxLenth As Integer = Utility.SafeParse(strTemplate.Substring(intFoundPosition + intFoundLenth, intEndPosition - intFoundPosition - intFoundLenth))
            If intMaxLenth < objPhotoInfo.Description.Length Then
                strItemDescription = objPhotoInfo.Description.Substring(0, intMaxLenth) & "..."
            Else
                strItemDescription = objPhotoInfo.Description
            End If
            strTemplate = strTemplate.Substring(0, intFoundPosition) & System.Web.HttpUtility.HtmlEncode(strItemDescription) & strTemplate.Substring(intEndPosition + 1)
        End While
        ' Tags used by more than one photo link to the search control of the album's module on
        ' that module's tab, passing the tag id; tags with a single photo are plain encoded text,
        ' and an empty tag list shows the localized NoTags text.
        If strTemplate.IndexOf("[TAGS]") >= 0 Then
            Dim objModule As Entities.Modules.ModuleInfo = New Entities.Modules.ModuleController().GetModule(objAlbumInfo.ModuleId, -1)
            Dim strTags As String = ""
            Dim objTags As ArrayList = objPhotoInfo.Tags
            For i As Integer = 0 To objTags.Count - 1
                Dim objTag As TagInfo = CType(objTags(i), TagInfo)
                If (objTag.Photos > 1) Then
                    strTags &= " <a href='" & NavigateURL(objModule.TabID, "", "mid=" & objAlbumInfo.ModuleId.ToString & "&ctl=search&tagId=" & objTag.ItemId.ToString) & "'>" & System.Web.HttpUtility.HtmlEncode(objTag.Tag) & "</a>"
                Else
                    strTags &= " " & System.Web.HttpUtility.HtmlEncode(objTag.Tag)
                End If
            Next
            If (strTags = "") Then strTags = Localize("NoTags")
            strTemplate = strTemplate.Replace("[TAGS]", strTags)
        End If

        'Process custom thumb token
        ProcessCustomThumbToken(strTemplate, objAlbumInfo, objPhotoInfo, PortalSettings, fromModule)
    End Sub

    ''' <summary>
    ''' Separator text goes out unencoded and without any token replacement.
    ''' </summary>
    Private Sub BindSeparator(ByRef controls As System.Web.UI.ControlCollection)
        Dim _litText As New System.Web.UI.WebControls.Literal
        _litText.Text = separatorTemplate
        controls.Add(_litText)
    End Sub

    ''' <summary>
    ''' Replaces the first [CUSTOMTHUMB:WxH] token: "[CUSTOMTHUMB:120x90]" gives width 120 and
    ''' height 90, and resolves to the home directory, ServerPath_Left, "/120x90/" and the photo's
    ''' Src, after EnsureCustomThumbnail is called for that size.
    ''' </summary>
    Public Shared Sub ProcessCustomThumbToken(ByRef strTemplate As String, ByVal objAlbumInfo As AlbumInfo, ByVal objPhotoInfo As PhotoInfo, ByVal portalSettings As DotNetNuke.Entities.Portals.PortalSettings, ByVal intLinkedModule As Integer)
        If strTemplate.IndexOf("[CUSTOMTHUMB:") >= 0 Then
            Try
                Dim strThumbnailFolder As String = strTemplate.Substring(strTemplate.IndexOf("[CUSTOMTHUMB:") + "[CUSTOMTHUMB:".Length)
                strThumbnailFolder = strThumbnailFolder.Substring(0, strThumbnailFolder.IndexOf("]")).Trim

                ' Splits on lower-case "x" only; a value without it makes arrValues(1) throw, and
                ' the empty Catch then leaves the token unchanged.
                Dim arrValues As String() = strThumbnailFolder.Split("x".ToCharArray())
                Dim intWidth As Integer = Utility.SafeParse(arrValues(0))
                Dim intHeight As Integer = Utility.SafeParse(arrValues(1))

                Dim objFsc As New FileSystemController(portalSettings, objAlbumInfo.ModuleId)
                ' A thumbnail source that is a URL is used directly and no custom thumbnail is
                ' requested.
                If Utility.IsURL(objPhotoInfo.TnSrc) Then
                    strTemplate = strTemplate.Replace("[CUSTOMTHUMB:" & strThumbnailFolder & "]", objPhotoInfo.TnSrc)
                Else
                    objFsc.EnsureCustomThumbnail(objPhotoInfo, objAlbumInfo, intWidth, intHeight)
                    strTemplate = strTemplate.Replace("[CUSTOMTHUMB:" & strThumbnailFolder & "]", portalSettings.HomeDirectory & objAlbumInfo.ServerPath_Left & "/" & strThumbnailFolder & "/" & objPhotoInfo.Src)
                End If
            Catch exc As Exception
            End Try
        End If
    End Sub

#Region " IActionable "

    ''' <summary>
    ''' Adds a single action that opens the ModuleSettings control and requires Edit access.
    ''' </summary>
    Public ReadOnly Property ModuleActions() As DotNetNuke.Entities.Modules.Actions.ModuleActionCollection Implements DotNetNuke.Entities.Modules.IActionable.ModuleActions
        Get
            Dim Actions As New Entities.Modules.Actions.ModuleActionCollection
            Actions.Add(GetNextActionID, Localize("ModuleSettings.Action"), "ModuleSettings.Action", "", "", EditUrl("ModuleSettings"), False, Security.SecurityAccessLevel.Edit, True, False)
            Return Actions
        End Get
    End Property

#End Region

End Class
