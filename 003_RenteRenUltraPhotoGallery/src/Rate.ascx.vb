Imports System.Text
Imports System.Security.Cryptography
Imports System.Text.RegularExpressions
Imports System.Web.UI

Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Services.Cache
Imports DotNetNuke.Security
Imports DotNetNuke.Entities
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Entities.Modules.Actions
Imports DotNetNuke.Common.Utilities.XmlMerge
Imports DotNetNuke.UI
Imports DotNetNuke.UI.Utilities
Imports DotNetNuke.Entities.Host
Imports DotNetNuke.Framework


''' <summary>
''' Answers client-side callbacks about one photo. A "load" request returns its rating summary
''' followed by an HTML panel filled in from a text template. A "post" request records a vote.
''' Editors also get an action that opens the settings page.
''' </summary>
Public MustInherit Class Rate
    Inherits GlbControlBase
    Implements DotNetNuke.Entities.Modules.IActionable
    Implements DotNetNuke.UI.Utilities.IClientAPICallbackEventHandler

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' This runs on every request, postbacks included, so DHTML-capable browsers always get
    ''' onLoad.js and the dnn, xml and xmlhttp client namespaces that browser-side callback script
    ''' relies on.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        Try
            If Not Page.IsPostBack Then
            End If
        Catch exc As Exception
            ' The DotNetNuke module-load handler deals with any exception here, and the script
            ' registration below still runs afterwards.
            ProcessModuleLoadException(Me, exc)
        End Try

        If ClientAPI.BrowserSupportsFunctionality(ClientAPI.ClientFunctionality.DHTML) Then
            RegisterScriptLibrary("onLoad.js")
            ClientAPI.RegisterClientReference(Page, ClientAPI.ClientNamespaceReferences.dnn)
            ClientAPI.RegisterClientReference(Page, ClientAPI.ClientNamespaceReferences.dnn_xml)
            ClientAPI.RegisterClientReference(Page, ClientAPI.ClientNamespaceReferences.dnn_xmlhttp)
        End If
    End Sub

    ''' <summary>
    ''' There is one action, which opens the ModuleSettings control (RateSettings) and is shown only
    ''' to users with Edit access to the module.
    ''' </summary>
    Public ReadOnly Property ModuleActions() As ModuleActionCollection Implements DotNetNuke.Entities.Modules.IActionable.ModuleActions
        Get
            Dim Actions As New ModuleActionCollection
            Actions.Add(GetNextActionID, Localize("ModuleSettings.Action"), "ModuleSettings.Action", "", "", Me.EditUrl("ModuleSettings"), False, SecurityAccessLevel.Edit, True, False)
            Return Actions
        End Get
    End Property

    ''' <summary>
    ''' The argument is split on the pipe character: "load|photoId" or "post|photoId|rating". Every
    ''' non-empty reply starts with the average rating in "0.0" format and the vote count padded to
    ''' five digits, so 3.5 with 12 votes gives "3.500012", and any message or HTML follows.
    ''' </summary>
    Public Function RaiseClientAPICallbackEvent(ByVal eventArgument As String) As String Implements DotNetNuke.UI.Utilities.IClientAPICallbackEventHandler.RaiseClientAPICallbackEvent
        'Parse the arguments
        Dim tokens() As String = eventArgument.Split(New Char() {Chr(124)})
        Dim key As String = tokens(0)
        Dim FileId As Integer = Utility.SafeParse(tokens(1))

        ' Any key other than "load" or "post" returns an empty string.
        Select Case key
            Case "load"
                'Get the PhotoInfo
                Dim photo As PhotoInfo = PhotoController.Get(FileId)
                Dim album As AlbumInfo = AlbumController.Get(photo.AlbumId)
                'Build the inner html
                Dim templateFileName As String = ""
                ' Geotag data takes priority over a taken date. A photo with latitude 0 but a
                ' TakenDate gets AboutPhoto_Exif.txt, and a photo with neither gets
                ' AboutPhoto.txt.
                If photo.GPSLatitude <> 0 Then
                    templateFileName = "AboutPhoto_Geotag.txt"
                Else
                    If photo.TakenDate <> Nothing Then
                        templateFileName = "AboutPhoto_Exif.txt"
                    Else
                        templateFileName = "AboutPhoto.txt"
                    End If
                End If
                ' The module setting saved by RateSettings names a template subfolder. With "Dark"
                ' the file read is Texts/Dark/AboutPhoto.txt, and an empty setting reads straight
                ' from Texts.
                Dim templates As String = Me("Template")
                If templates <> "" Then
                    templates = templates & "/"
                End If
                Dim template As String = Utility.ReadText(Server.MapPath(ModulePath & "/Texts/" & templates & templateFileName))

                ' Free-text fields such as titles, descriptions and tag names are HTML-encoded
                ' before insertion, while URLs and numeric ids go in unchanged.
                template = template.Replace("[TITLE]", Server.HtmlEncode(photo.Title))
                template = template.Replace("[DESCRIPTION]", Server.HtmlEncode(photo.Description))
                template = template.Replace("[CREATEDDATE]", Utility.FriendlyDateTime(photo.CreatedDate))

                Dim mediaUrl As String = ""
                Dim thumbnailUrl As String = ""
                Dim thumbnailFile As String = ""
                ' The three empty strings are handed to FormatedFilePaths for this photo. Only the
                ' two URLs are used below, and the thumbnail URL is reused in the add-to-cart
                ' block.
                FormatedFilePaths(photo, mediaUrl, thumbnailUrl, thumbnailFile)

                template = template.Replace("[THUMBNAIL]", thumbnailUrl)
                ' Optional placeholders are processed only when the template contains them. That
                ' skips the user lookup, the module lookups, the settings read and the EXIF file
                ' read for templates that don't use them.
                If (template.IndexOf("[MEDIAURL]") > 0) Then
                    template = template.Replace("[MEDIAURL]", mediaUrl)
                End If

                template = template.Replace("[PHOTOID]", photo.ItemId.ToString)

                If (template.IndexOf("[AUTHOR]") > 0) Then
                    Try
                        ' If the user-name lookup throws, the author is left blank instead of
                        ' failing the whole callback.
                        template = template.Replace("[AUTHOR]", Utility.GetUserName(photo.CreatedByUser, PortalId))
                    Catch err As Exception
                        template = template.Replace("[AUTHOR]", "")
                    End Try
                End If

                If (template.IndexOf("[SUBSCRIBETOAUTHOR]") > 0) Then
                    ' The feed link needs the tab of the gallery module that owns the album, so
                    ' the module is fetched by album.ModuleId with tab -1, and its TabID goes into
                    ' the query string next to the portal, module and author ids.
                    Dim galleryModuleBase As ModuleInfo = (New ModuleController).GetModule(album.ModuleId, -1)
                    template = template.Replace("[SUBSCRIBETOAUTHOR]", ResolveUrl("Feed.aspx?PortalId=" & PortalId.ToString & "&TabId=" & galleryModuleBase.TabID.ToString & "&ModuleId=" & album.ModuleId.ToString & "&UserId=" & photo.CreatedByUser.ToString))
                End If

                If (template.IndexOf("[AUTHORID]") > 0) Then
                    template = template.Replace("[AUTHORID]", photo.CreatedByUser.ToString)
                End If

                If (template.IndexOf("[TAKENDATE]") > 0) Then
                    ' A TakenDate equal to Nothing means the default DateTime and shows the
                    ' localized Unknown text. Otherwise the short date and long time are joined
                    ' with a space.
                    If photo.TakenDate = Nothing Then
                        template = template.Replace("[TAKENDATE]", Localize("Unknown"))
                    Else
                        template = template.Replace("[TAKENDATE]", photo.TakenDate.ToShortDateString & " " & photo.TakenDate.ToLongTimeString)
                    End If
                End If

                If (template.IndexOf("[ALBUMTITLE]") > 0) Then
                    template = template.Replace("[ALBUMTITLE]", Server.HtmlEncode(album.Title))
                End If

                If (template.IndexOf("[ALBUMID]") > 0) Then
                    template = template.Replace("[ALBUMID]", album.ItemId.ToString)
                End If

                If (template.IndexOf("[ALBUMDESCRIPTION]") > 0) Then
                    template = template.Replace("[ALBUMDESCRIPTION]", Server.HtmlEncode(album.Description))
                End If

                If (template.IndexOf("[AVERAGERATING]") > 0) Then
                    ' An average of zero or below shows the localized NotRated text instead of a
                    ' number.
                    If photo.AverageRating > 0 Then
                        template = template.Replace("[AVERAGERATING]", photo.AverageRating.ToString)
                    Else
                        template = template.Replace("[AVERAGERATING]", Localize("NotRated"))
                    End If
                End If

                If (template.IndexOf("[GPSCOORDINATES]") > 0) Then
                    If photo.GPSCoordinates = Nothing Then
                        template = template.Replace("[GPSCOORDINATES]", Localize("Unknown"))
                    Else
                        template = template.Replace("[GPSCOORDINATES]", Server.HtmlEncode(photo.GPSCoordinates))
                    End If
                End If

                ' Values are read from the photo file itself. A URL source is passed as is, and a
                ' local file is found under the portal home directory, the album's server path and
                ' the file name. Each tag the reader returns fills its own [EXIF:Name]
                ' placeholder.
                If (template.IndexOf("[EXIF:") > 0) Then
                    Dim filename As String
                    If (Utility.IsURL(photo.Src)) Then
                        filename = photo.Src
                    Else
                        filename = (PortalSettings.HomeDirectoryMapPath & album.ServerPath & "\" & photo.Src)
                    End If

                    Dim exif As New ExifReader
                    exif.Read(filename)

                    For x As Integer = 0 To exif.ExifMetadata.Count - 1
                        Dim tag As ExifReader.ExifMetadataInfo = exif.ExifMetadata(x)
                        If (template.IndexOf("[EXIF:" & tag.Name & "]") > 0) Then
                            template = template.Replace("[EXIF:" & tag.Name & "]", Server.HtmlEncode(tag.Value))
                        End If
                    Next
                End If

                'The non-supported EXIF tags are deleted
                If (template.IndexOf("[EXIF:") > 0) Then
                    ' The pattern matches "[EXIF:" followed by letters, digits, underscores or
                    ' spaces and a closing bracket. For each match, one occurrence is removed, so
                    ' tags the file did not supply never appear as raw text.
                    Dim reg_exif As String = "\[EXIF:[\w ]*\]"
                    Dim r As Regex
                    ' Create a new Regex object.
                    r = New Regex(reg_exif, RegexOptions.Multiline)
                    If r.IsMatch(template) Then
                        Dim oMatches As System.Text.RegularExpressions.MatchCollection = r.Matches(template)
                        Dim oMatch As System.Text.RegularExpressions.Match
                        For Each oMatch In oMatches
                            Dim tag As String = oMatch.Value
                            If LCase(Left(tag, 4)) <> "[EXIF" Then
                                template = Replace(template, tag, "", 1, 1)
                            End If
                        Next
                    End If
                End If

                'AddToCart
                If (template.IndexOf("[ADDTOCART]") > 0) Then
                    ' The cart block appears only when the photo has a ResName and the owning
                    ' gallery module's Price setting parses to more than zero. In every other case
                    ' the placeholder is cleared.
                    If photo.ResName = "" Then
                        template = template.Replace("[ADDTOCART]", "")
                    Else
                        Dim settings As Hashtable = (New ModuleController).GetModuleSettings(album.ModuleId)
                        Dim Price As Decimal = 0
                        If settings.Contains(UPGSettingKey_String.Price.ToString) Then Price = Utility.SafeToDecimal(CStr(settings(UPGSettingKey_String.Price.ToString)))

                        If Price <= 0 Then
                            template = template.Replace("[ADDTOCART]", "")
                        Else
                            ' AddToCart.txt comes from the same template folder as the main
                            ' template and has its own [PHOTOID] and [THUMBNAIL] placeholders.
                            Dim addToCartHTML As String = Utility.ReadText(Server.MapPath(ModulePath & "/Texts/" & templates & "AddToCart.txt"))
                            addToCartHTML = addToCartHTML.Replace("[PHOTOID]", photo.ItemId.ToString)
                            addToCartHTML = addToCartHTML.Replace("[THUMBNAIL]", thumbnailUrl)

                            template = template.Replace("[ADDTOCART]", addToCartHTML)
                        End If
                    End If
                End If

                If (template.IndexOf("[TAGS]") > 0) Then
                    Dim galleryModuleBase As ModuleInfo = (New ModuleController).GetModule(album.ModuleId, -1)
                    Dim tags As String = ""
                    Dim list As ArrayList = photo.Tags
                    For y As Integer = 0 To list.Count - 1
                        Dim tag As TagInfo = list.Item(y)
                        ' A tag shared by more than one photo becomes a link to the gallery's
                        ' search view filtered by that tag id, and a tag used once is plain text.
                        ' A photo with no tags shows the localized NoTags text.
                        If tag.Photos > 1 Then
                            tags &= " <a href='" & NavigateURL(galleryModuleBase.TabID, "", "mid=" & album.ModuleId.ToString & "&ctl=search&tagId=" & tag.ItemId.ToString) & "'>" & Server.HtmlEncode(tag.Tag) & "</a>"
                        Else
                            tags &= " " & Server.HtmlEncode(tag.Tag)
                        End If
                    Next
                    If tags = "" Then
                        tags = Localize("NoTags")
                    End If
                    template = template.Replace("[TAGS]", tags)
                End If

                ' The summary is put in front of the HTML so the client can split off the first
                ' eight characters. This assumes fewer than 100,000 votes and a single-digit
                ' average.
                Return photo.AverageRating.ToString("0.0") & photo.TotalRatings.ToString("00000") & template

            Case "post"
                Dim s As String = Utility.GetUMGDefault("LoginToRate")
                ' When the LoginToRate default is "true" in any letter case and the visitor is
                ' anonymous (UserId below 0), no vote is stored. The reply is the current summary
                ' plus the LoginToRate message.
                If s.ToLower = "true" And Me.UserId < 0 Then
                    'Get the PhotoInfo
                    Dim photo As PhotoInfo = PhotoController.Get(FileId)
                    Return photo.AverageRating.ToString("0.0") & photo.TotalRatings.ToString("00000") & Localize("LoginToRate")
                End If


                ' The remote address, together with the user id and photo id, is used for
                ' duplicate detection. A repeat vote gets the unchanged summary plus the
                ' Duplicated message.
                Dim deviceIP As String = Request.ServerVariables("REMOTE_ADDR")
                ' The rating comes from the third token and is parsed with SafeParse; its range is
                ' not checked here.
                Dim rating As Integer = Utility.SafeParse(tokens(2))

                If RatingController.IsDuplicated(FileId, UserId, deviceIP) Then
                    Dim photo2 As PhotoInfo = PhotoController.Get(FileId)
                    Return photo2.AverageRating.ToString("0.0") & photo2.TotalRatings.ToString("00000") & Localize("Duplicated")
                End If

                Dim newRating As New RatingInfo
                newRating.Rating = rating
                newRating.UserId = UserId
                newRating.UserIP = deviceIP
                newRating.PhotoId = FileId
                RatingController.Add(newRating)

                ' The photo is read again after the vote is added, so the returned summary is
                ' fetched fresh. A successful post replies with the summary only and no trailing
                ' text.
                Dim photo3 As PhotoInfo = PhotoController.Get(FileId)
                Return photo3.AverageRating.ToString("0.0") & photo3.TotalRatings.ToString("00000")

            Case Else
                Return ""
        End Select
    End Function
End Class
