#Region " Namespaces "
Imports System.Collections.Generic
Imports System.Security.Cryptography
Imports System.IO
Imports System.Xml.Serialization
Imports System.Text.RegularExpressions
Imports System.Text
#End Region

''' <summary>
''' Turns article templates into HTML by replacing bracket tokens with article values, links, images
''' and conditional blocks. The string-returning ProcessTokens is the central path: it applies
''' permission and role blocks, a language overlay and a fixed series of helper passes, each working
''' on the text the previous pass produced. Detail-view entry points first expand print, back, edit,
''' next/previous and paged-content tokens, then call it, and finally hand the text to
''' ControlTokensProcessor to add controls to a placeholder. The shared GetViewURL methods pick a
''' tab and build the article's friendly URL from its title. Two per-instance dictionaries cache
''' module permissions and portal home directories across calls on the same instance.
''' </summary>
Public Class TokenProcessor
    ''' <summary>
    ''' Builds the article's view URL on the given tab from a query of tab id, ArticleId and any
    ''' extra parameters, plus a page name derived from the title when friendly URLs are in use. It
    ''' writes a single space into obj.Title when the title is empty, so the caller's object
    ''' changes.
    ''' </summary>
    Private Shared Function GetFriendlyViewURL(ByVal obj As DNNArticleInfo, ByVal TabInfo As DotNetNuke.Entities.Tabs.TabInfo, ByVal ParamArray AdditionalParameters() As String) As String
        Dim strURL As String = String.Empty
        Dim strTitle As String
        Dim additionalURL As String

        ' Extra parameters are appended verbatim after "&", so each one must already be in
        ' "name=value" form and URL-encoded by the caller.
        additionalURL = "~/default.aspx?tabid=" & TabInfo.TabID & "&ArticleId=" & obj.ItemId
        If Not (AdditionalParameters Is Nothing) Then
            Dim parameter As String
            For Each parameter In AdditionalParameters
                additionalURL &= "&" & parameter
            Next
        End If
        ' Only an explicit host setting other than "Y" turns friendly URLs off; when the key is
        ' absent the method goes on and builds the friendly form.
        If DotNetNuke.Common.Globals.HostSettings.ContainsKey("UseFriendlyUrls") Then
            If DotNetNuke.Common.Globals.HostSettings("UseFriendlyUrls").ToString <> "Y" Then
                Return DotNetNuke.Common.Globals.ResolveUrl(additionalURL)
            End If
        End If
        Dim language As String
        ' The language parameter is added only when more than one locale is enabled and the
        ' language-in-URL option is on; a language in the current request wins, otherwise the
        ' current thread culture name, such as "en-US", is used.
        If DotNetNuke.Services.Localization.Localization.GetEnabledLocales.Count > 1 Then
            If DotNetNuke.Services.Localization.Localization.UseLanguageInUrl Then
                language = System.Web.HttpContext.Current.Request("language")
                If [language] = "" Then
                    additionalURL &= "&language=" & System.Threading.Thread.CurrentThread.CurrentCulture.Name
                Else
                    additionalURL &= "&language=" & Web.HttpUtility.UrlEncode([language])
                End If
            End If
        End If
        Dim options As RegexOptions = RegexOptions.IgnoreCase
        ' An empty title becomes one space, which the character filter below turns into "-", and
        ' the trailing-dash rule then strips, giving the page name ".aspx".
        If obj.Title = "" Then obj.Title = " "
        strTitle = obj.Title.Replace("'", String.Empty)

        ' Accented Latin letters are folded to plain ASCII one letter family per call, so a title
        ' such as "Café Über" becomes "Cafe Uber" before the filter runs.
        strTitle = Regex.Replace(strTitle, "Ă|Ā|À|Á|Â|Ã|Ä|Å", "A")
        strTitle = Regex.Replace(strTitle, "ă|ā|à|á|â|ã|ä|å|ą", "a")
        strTitle = Regex.Replace(strTitle, "Æ", "AE")
        strTitle = Regex.Replace(strTitle, "æ", "ae")
        strTitle = Regex.Replace(strTitle, "ß", "ss")
        strTitle = Regex.Replace(strTitle, "Ç|Ć|Ĉ|Ċ|Č", "C")
        strTitle = Regex.Replace(strTitle, "ć|ĉ|ċ|č|ç", "c")
        strTitle = Regex.Replace(strTitle, "Ď|Đ", "D")
        strTitle = Regex.Replace(strTitle, "ď|đ", "d")
        strTitle = Regex.Replace(strTitle, "Ē|Ĕ|Ė|Ę|Ě|É|Ę|È|É|Ê|Ë", "E")
        strTitle = Regex.Replace(strTitle, "ē|ĕ|ė|ę|ě|ê|ë|è|é", "e")
        strTitle = Regex.Replace(strTitle, "Ĝ|Ğ|Ġ|Ģ|Ģ", "G")
        strTitle = Regex.Replace(strTitle, "ĝ|ğ|ġ|ģ|ģ", "g")
        strTitle = Regex.Replace(strTitle, "Ĥ|Ħ", "H")
        strTitle = Regex.Replace(strTitle, "ĥ|ħ", "h")
        strTitle = Regex.Replace(strTitle, "Ì|Í|Î|Ï|Ĩ|Ī|Ĭ|Į|İ|İ", "I")
        strTitle = Regex.Replace(strTitle, "ì|í|î|ï|ĩ|ī|ĭ|į", "i")
        strTitle = Regex.Replace(strTitle, "Ĳ", "IJ")
        strTitle = Regex.Replace(strTitle, "Ĵ", "J")
        strTitle = Regex.Replace(strTitle, "ĵ", "j")
        strTitle = Regex.Replace(strTitle, "Ķ", "K")
        strTitle = Regex.Replace(strTitle, "ķ", "k")
        strTitle = Regex.Replace(strTitle, "Ñ|Ñ", "N")
        strTitle = Regex.Replace(strTitle, "ñ", "n")
        strTitle = Regex.Replace(strTitle, "Ò|Ó|Ô|Õ|Ö|Ø|Ő", "O")
        strTitle = Regex.Replace(strTitle, "ò|ó|ô|õ|ö|ø|ő", "o")
        strTitle = Regex.Replace(strTitle, "Œ", "OE")
        strTitle = Regex.Replace(strTitle, "œ", "oe")
        strTitle = Regex.Replace(strTitle, "Ŕ|Ř|Ŗ|Ŕ", "R")
        strTitle = Regex.Replace(strTitle, "ř|ŗ|ŕ", "r")
        strTitle = Regex.Replace(strTitle, "Š|Ş|Ŝ|Ś", "S")
        strTitle = Regex.Replace(strTitle, "š|ş|ŝ|ś", "s")
        strTitle = Regex.Replace(strTitle, "Ť|Ţ", "T")
        strTitle = Regex.Replace(strTitle, "ť|ţ", "t")
        strTitle = Regex.Replace(strTitle, "Ų|Ű|Ů|Ŭ|Ū|Ũ|Ù|Ú|Û|Ü", "U")
        strTitle = Regex.Replace(strTitle, "ų|ű|ů|ŭ|ū|ũ|ú|û|ü|ù", "u")
        strTitle = Regex.Replace(strTitle, "Ŵ", "W")
        strTitle = Regex.Replace(strTitle, "ŵ", "w")
        strTitle = Regex.Replace(strTitle, "Ÿ|Ŷ|Ý", "Y")
        strTitle = Regex.Replace(strTitle, "ŷ|ÿ|ý", "y")
        strTitle = Regex.Replace(strTitle, "Ž|Ż|Ź", "Z")
        strTitle = Regex.Replace(strTitle, "ž|ż|ź", "z")

        ' Remove illegal characters
        strTitle = Regex.Replace(strTitle, "™|©|" & ChrW(31) & "®", "-")
        ' Every run of characters outside the allowed class, compared case-insensitively, becomes
        ' one "-"; for "Hello World!" the space and "!" give "Hello-World-".
        strTitle = Regex.Replace(strTitle, "[^a-z0-9_-ĂăĀāÀÁÂÃÄÅàáâãäåąæÆßÇĆćĈĉĊċČčçĎďĐđĒēĔĕĖėĘęĚěÉêëĘÈÉÊËèéĜĝĞğĠġĢģĢģĤĥĦħÌÍÎÏĨĩĪīĬĭĮįİÌíîïìĲĴĵĶķÑÑÒÓÔÕÖŐØòóôõőöøñŒœŔřŘŗŖŕŔšŠşŞŝŜśŚťŤţŢųŲűŰůŮŭŬūŪũŨÙÚÛÜÙúûüùŵŴŸŷŶÝÿýžŽżŻźŹ]+", "-", options)
        ' Collapse dashes
        strTitle = strTitle.Replace("---", "-")

        ' The name is cut to 100 characters before the ".aspx" extension is added, so the page
        ' name is at most 105 characters long.
        If strTitle.Length > 100 Then
            strTitle = strTitle.Substring(0, 100)
        End If

        ' add extension
        Dim Extension As String = ".aspx"

        strTitle = strTitle & Extension

        ' A dash left at the end by the filter is dropped: "Hello-World-" plus ".aspx" becomes
        ' "Hello-World.aspx". Because "." is itself filtered to "-", the title part can't contain
        ' ".aspx", so only the ending is affected.
        If strTitle.EndsWith("-.aspx") Then
            strTitle = strTitle.Replace("-.aspx", ".aspx")
        End If

        ' FriendlyUrl receives the tab, the full query path and the page name; the platform's URL
        ' provider decides the final shape.
        strURL = DotNetNuke.Common.Globals.FriendlyUrl(TabInfo, additionalURL, strTitle)
        Return strURL
    End Function

    ''' <summary>
    ''' Forwards Null.NullInteger as the tab, so the tab is always taken from the fallback chain in
    ''' the overload below.
    ''' </summary>
    Public Shared Function GetViewURL(ByVal obj As DNNArticleInfo, ByVal tabid As Integer, ByVal rtab As Integer) As String
        Return GetViewURL(obj, DotNetNuke.Common.Utilities.Null.NullInteger)
    End Function
    ''' <summary>
    ''' Picks the tab for an article view and returns its URL, or "" when no tab can be found. A
    ''' null tabid is replaced by the module's configured view tab, then by the tab the module sits
    ''' on; if the chosen tab does not exist in the article's portal, the same chain is tried once
    ''' more with a fresh lookup.
    ''' </summary>
    Public Shared Function GetViewURL(ByVal obj As DNNArticleInfo, ByVal tabid As Integer, ByVal ParamArray AdditionalParameters() As String) As String
        If DotNetNuke.Common.Utilities.Null.IsNull(tabid) Then
            tabid = pubModule.GetViewTabidByModuleID(obj.ModuleId)
            If DotNetNuke.Common.Utilities.Null.IsNull(tabid) Then
                tabid = pubModule.GetTabIDByModuleId(obj.ModuleId)
            End If
        End If
        Dim TabInfo As DotNetNuke.Entities.Tabs.TabInfo = New DotNetNuke.Entities.Tabs.TabController().GetTab(tabid, obj.PortalID, False)
        If TabInfo Is Nothing Then
            tabid = pubModule.GetViewTabidByModuleID(obj.ModuleId)
            If DotNetNuke.Common.Utilities.Null.IsNull(tabid) Then
                tabid = pubModule.GetTabIDByModuleId(obj.ModuleId)
            End If
            TabInfo = New DotNetNuke.Entities.Tabs.TabController().GetTab(tabid, obj.PortalID, False)
        End If
        If TabInfo Is Nothing = False Then
            Return GetFriendlyViewURL(obj, TabInfo, AdditionalParameters)
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Per-instance cache of permission objects keyed by module id; entries are created on first
    ''' use and never removed, so one instance reuses the same permission object for every article
    ''' of that module.
    ''' </summary>
    Dim ModulePermissions As Dictionary(Of Integer, DNNArticlePermission) = New Dictionary(Of Integer, DNNArticlePermission)
    ''' <summary>
    ''' Per-instance cache of resolved portal home directory URLs keyed by portal id, filled in
    ''' ProcessTokens.
    ''' </summary>
    Dim HomeDir As Dictionary(Of Integer, String) = New Dictionary(Of Integer, String)
    ''' <summary>
    ''' Get module permission from cache
    ''' </summary>
    ''' <param name="ModuleID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetModulePermission(ByVal ModuleID As Integer) As DNNArticlePermission
        ' Returns the cached permission object for the module, creating it through
        ' DNNArticlePermissionController on the first request.
        Dim objPermission As DNNArticlePermission
        If ModulePermissions.ContainsKey(ModuleID) = False Then
            objPermission = DNNArticlePermissionController.CreateDNNArticlePermission(ModuleID)
            ModulePermissions.Add(ModuleID, objPermission)
        Else
            objPermission = ModulePermissions.Item(ModuleID)
        End If
        Return objPermission
    End Function
    ''' <summary>
    ''' Get related url of detail
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetRelatedURL(ByVal obj As DNNArticleInfo, ByVal RootDir As String) As String
        ' Resolves the article's related link. With the module's TrackLinkClicks setting true the
        ' result is a platform link-click URL; otherwise it is "" when empty, a page URL when the
        ' value is a number (a tab id), the value unchanged when it contains "://", and otherwise
        ' a path under RootDir.
        Dim istracklink As Boolean = False
        Dim objController As New DotNetNuke.Entities.Modules.ModuleController
        Dim moduleid As Integer = obj.ModuleId
        Dim Settings As Hashtable = objController.GetModuleSettings(moduleid)
        ' A missing setting reads as Nothing, which compares equal to "" in Visual Basic, so
        ' tracking stays off unless the setting is present.
        If CType(Settings("TrackLinkClicks"), String) <> "" Then
            istracklink = CType(Settings("TrackLinkClicks"), Boolean)
        End If

        If (istracklink = True) Then
            Dim strURL As String
            ' With RefreshTrackLinkClicks on, the link is registered with UrlController before the
            ' click URL is built, using type "T" for a numeric tab id, "F" for a "FileID=" value
            ' or a file path found in the portal, and "U" for an absolute URL. A file path that is
            ' not found is not registered.
            If Not CType(Settings("RefreshTrackLinkClicks"), String) = "" Then
                If CType(Settings("RefreshTrackLinkClicks"), Boolean) = True Then
                    Dim url As DotNetNuke.Common.Utilities.UrlController = New DotNetNuke.Common.Utilities.UrlController
                    If obj.ReleatedURL <> "" Then
                        If obj.ReleatedURL.IndexOf("://") < 0 Then
                            If IsNumeric(obj.ReleatedURL) = True Then
                                url.UpdateUrl(obj.PortalID, obj.RelatedURL, "T", True, True, obj.ModuleId, False)
                            Else
                                If obj.RelatedURL.StartsWith("FileID=") = True Then
                                    url.UpdateUrl(obj.PortalID, obj.RelatedURL, "F", True, True, obj.ModuleId, False)
                                Else
                                    Dim f As New DotNetNuke.Services.FileSystem.FileController
                                    Dim objFile As DotNetNuke.Services.FileSystem.FileInfo = f.GetFile(obj.RelatedURL, obj.PortalID)
                                    If objFile Is Nothing = False Then
                                        url.UpdateUrl(obj.PortalID, "FileID=" & objFile.FileId.ToString, "F", True, True, obj.ModuleId, False)
                                    End If
                                End If
                            End If
                        Else
                            url.UpdateUrl(obj.PortalID, obj.RelatedURL, "U", True, True, obj.ModuleId, False)
                        End If
                    End If
                End If
            End If

            ' LinkClick is given the tab the module sits on, not the view tab.
            strURL = DotNetNuke.Common.Globals.LinkClick(obj.RelatedURL, pubModule.GetTabIDByModuleId(obj.ModuleId), obj.ModuleId, False)
            Return strURL
        Else
            If obj.ReleatedURL <> "" Then
                If obj.ReleatedURL.IndexOf("://") < 0 Then
                    If IsNumeric(obj.ReleatedURL) Then
                        Return DotNetNuke.Common.Globals.NavigateURL(Integer.Parse(obj.ReleatedURL))
                    Else
                        Return RootDir & obj.ReleatedURL
                    End If
                Else
                    Return obj.ReleatedURL
                End If
            Else
                Return ""
            End If
        End If
    End Function

#Region " List Items Tokens "
    ''' <summary>
    ''' Renders one article into a template string. The passes run in a fixed order and each sees
    ''' the previous output: permission and role blocks, language overlay, generic string tokens,
    ''' categories, tags, edit link, condition blocks, shortened fields, images, related and view
    ''' URLs, dates, rating, property tokens, extra fields and finally [VIEWURL2:n]. HomeDirectory
    ''' is used only when the portal's home directory can't be resolved.
    ''' </summary>
    Public Function ProcessTokens(ByVal obj As DNNArticleInfo, ByVal Template As String, ByVal TabID As Integer, ByVal RatingImageWidth As String, ByVal RatingImageHeight As String, ByVal HomeDirectory As String, Optional ByVal reftabid As Integer = -1, Optional ByVal DateFormat As String = "dd/MM/yyyy") As String
        Dim portalid As Integer = obj.PortalID

        Dim strHomeDirectory As String
        Try
            ' The resolved home directory is cached per portal; if resolution throws, the
            ' HomeDirectory argument is used for this call and nothing is cached, so the lookup is
            ' tried again on the next call.
            If HomeDir.ContainsKey(portalid) Then
                strHomeDirectory = HomeDir.Item(portalid)
            Else
                strHomeDirectory = DotNetNuke.Common.Globals.ResolveUrl("~/" & New DotNetNuke.Entities.Portals.PortalController().GetPortal(obj.PortalID).HomeDirectory & "/")
                HomeDir.Add(portalid, strHomeDirectory)
            End If
        Catch ex As Exception
            strHomeDirectory = HomeDirectory
        End Try
        Dim strContent As String
        strContent = Template
        ' The view permission decides which of CANVIEW and CANNOTVIEW goes to ProcessBlock and
        ' which to ProcessNoBlock; the same pairing is used below for ISFEATURED, NOTAPPROVED and
        ' IFEXIST:ATTACHMENT.
        If CanViewArticle(obj) Then
            strContent = pubModule.ProcessBlock("CANVIEW", strContent)
            strContent = pubModule.ProcessNoBlock("CANNOTVIEW", strContent)
        Else
            strContent = pubModule.ProcessNoBlock("CANVIEW", strContent)
            strContent = pubModule.ProcessBlock("CANNOTVIEW", strContent)
        End If
        ' Role blocks are resolved before any article values are inserted, and ProcessRoles also
        ' strips all line breaks from a non-empty template, so every later pass works on a single
        ' line.
        strContent = ProcessRoles(strContent)
        If obj Is Nothing Then
            Return ""
        End If
        ' The language overlay changes obj itself, so afterwards the caller's article object holds
        ' the translated title, content, tags and description.
        obj = GetDNNArticleLanguage(obj)
        strContent = StringTokenProcessor.Instance.Process(obj, strContent, strHomeDirectory)
        ' Category and tag passes query the database, so they run only when their placeholders
        ' appear in the template.
        If strContent.IndexOf("[CATEGORIES]") >= 0 Or strContent.IndexOf("[CATEGORYNAME]") >= 0 Then
            strContent = ProcessCategories(obj, strContent)
        End If

        If strContent.IndexOf("[TAGS]") >= 0 Then
            strContent = ProcessTags(obj, strContent)
        End If
        If strContent.IndexOf("[CSSTAGS]") >= 0 Then
            strContent = ProcessCSSTags(obj, strContent, reftabid)
        End If

        strContent = pubModule.ProcessTopCategory(obj, strContent)

        strContent = ProcessEditURL(obj, reftabid, strContent)

        If obj.Featured Then
            strContent = pubModule.ProcessBlock("ISFEATURED", strContent)
        Else
            strContent = pubModule.ProcessNoBlock("ISFEATURED", strContent)
        End If

        ' NOTAPPROVED goes to ProcessBlock only for an unapproved article seen by its author, an
        ' editor or an approver; every other case goes to ProcessNoBlock.
        If CanViewApproved(obj) And obj.IsApproved = False Then
            strContent = pubModule.ProcessBlock("NOTAPPROVED", strContent)
        Else
            strContent = pubModule.ProcessNoBlock("NOTAPPROVED", strContent)
        End If
        ' Attachments are loaded on every call only to decide the IFEXIST:ATTACHMENT block.
        Dim objController As New DNNArticleFileController
        Dim objFiles As List(Of DNNArticleFileInfo)
        objFiles = objController.GetDNNArticleFileByArticle(obj.ItemId)
        If objFiles.Count > 0 Then
            strContent = pubModule.ProcessBlock("IFEXIST:ATTACHMENT", strContent)
        Else
            strContent = pubModule.ProcessNoBlock("IFEXIST:ATTACHMENT", strContent)
        End If
        ' SHORTENDESCRIPTION and DESCRIPTION both take the description; the shortening rules live
        ' in pubModule.ProcessShortenByKey.
        strContent = pubModule.ProcessShortenByKey("SHORTENDESCRIPTION", strContent, obj.Description)
        strContent = pubModule.ProcessShortenByKey("DESCRIPTION", strContent, obj.Description)
        strContent = pubModule.ProcessShortenByKey("TITLE", strContent, obj.Title)
        strContent = pubModule.ProcessShortenByKey("CONTENT", strContent, obj.Content)
        ' Thumbnail tokens come before plain image tokens because ProcessThumbImageURL may rename
        ' [THUMBNAILIMAGE...] to [IMAGE...] and handle them itself; for local images it leaves
        ' [IMAGE] tokens to the ProcessImageURL call on the next lines.
        strContent = ProcessThumbImageURL(strContent, obj, strHomeDirectory)

        strContent = ProcessImageURL(strContent, obj, strHomeDirectory)
        strContent = ProcessRatingImage(strContent, obj, strHomeDirectory)
        strContent = ProcessRelatedURL(strContent, obj, strHomeDirectory)
        strContent = ProcessDate(strContent, obj)
        ' VIEWURL falls back to the detail page when the article has neither content nor a related
        ' URL, while EXTERNURL becomes empty in that case; the view URL is computed separately for
        ' each call.
        strContent = ProcessExternURL("VIEWURL", strContent, obj, strHomeDirectory, GetViewURL(obj, TabID), True)
        strContent = ProcessExternURL("EXTERNURL", strContent, obj, strHomeDirectory, GetViewURL(obj, TabID), False)
        ' [RATINGIMAGE] is filled here with the size passed in, while [RATINGIMAGE:w,h] tokens
        ' were already handled by ProcessRatingImage.
        strContent = strContent.Replace("[RATINGIMAGE]", GetRating(obj.VoteNumber, obj.VoteTotal, RatingImageWidth, RatingImageHeight))
        ' Any [DATE] still present after ProcessDate is filled from CreatedDate in DateFormat,
        ' which defaults to dd/MM/yyyy.
        strContent = strContent.Replace("[DATE]", obj.CreatedDate.ToString(DateFormat))
        strContent = pubModule.ProcessProfileImage(obj.CreatedByUser, obj.PortalID, strContent)
        ' [URL] takes an absolute image URL as is, prefixes a relative one with the home
        ' directory, and falls back to the module's noimage.gif when the article has no image.
        If obj.URL <> "" Then
            If obj.URL.IndexOf("://") > 0 Then
                strContent = strContent.Replace("[URL]", obj.URL)
            Else
                strContent = strContent.Replace("[URL]", strHomeDirectory & obj.URL)
            End If
        Else
            strContent = strContent.Replace("[URL]", DotNetNuke.Common.Globals.ResolveUrl("~/desktopmodules/dnnarticle/images/noimage.gif"))
        End If
        ' If the template has been reduced to an empty string, the article content itself becomes
        ' the output.
        If strContent <> "" Then
            strContent = pubModule.ProcessPropertyTokens(obj, GetType(DNNArticleInfo), strContent)
        Else
            strContent = obj.Content
        End If
        ' Extra fields and VIEWURL2 run after the property-token pass, so the values they insert
        ' are not scanned for property tokens.
        strContent = ProcessExtraFields(obj, strContent)
        strContent = ProcessViewURL2(strContent, obj, TabID)
        Return strContent
    End Function
    ''' <summary>
    ''' Replaces each [VIEWURL2:n] with the article's view URL on tab n, and [VIEWURL2:] with the
    ''' Tabid argument; "[VIEWURL2:56]" yields GetViewURL(obj, 56), which still falls back to the
    ''' module's tabs if tab 56 doesn't exist in the portal.
    ''' </summary>
    Public Function ProcessViewURL2(ByVal Template As String, ByVal obj As DNNArticleInfo, ByVal Tabid As Integer) As String
        Dim strContent As String = Template
        Dim re As New Regex("\[VIEWURL2:\d*\]")
        Dim matches As MatchCollection = re.Matches(strContent)
        For Each match As Match In matches
            Dim tabidstring As String = match.Value.Replace("[VIEWURL2:", "").Replace("]", "")
            Dim tabid_ As Integer
            If tabidstring <> "" Then
                tabid_ = Integer.Parse(tabidstring)
            Else
                tabid_ = Tabid
            End If
            Dim viewurl_ As String = GetViewURL(obj, tabid_)
            ' String.Replace substitutes every copy of the token at once, so a repeated token
            ' matched again later finds nothing left to replace.
            strContent = strContent.Replace(match.Value, viewurl_)
        Next
        Return strContent
    End Function
    ''' <summary>
    ''' Using for all tokens processing on DNNArticle
    ''' </summary>
    ''' <param name="obj">DNNArticleInfo object</param>
    ''' <param name="Template">List Template</param>
    ''' <param name="TabID">Using for Viewing Detaip</param>
    ''' <param name="Settings">Using for processing DNNArticle Control Tokens</param>
    ''' <param name="RootDIR">RootDirectory Url</param>
    ''' <remarks></remarks>
    Public Sub ProcessTokens(ByVal obj As DNNArticleInfo, ByVal Template As String, ByVal TabID As Integer, ByVal Settings As Hashtable, ByVal RootDIR As String, ByVal ctlmodule As DotNetNuke.Entities.Modules.PortalModuleBase, ByVal plContent As System.Web.UI.WebControls.PlaceHolder, ByVal reftabid As Integer)
        ' Renders the article template to a string with no rating image size, then lets
        ' ControlTokensProcessor turn the remaining control tokens into controls inside plContent.
        Dim strContent As String = ProcessTokens(obj, Template, TabID, "", "", RootDIR, reftabid)
        ControlTokensProcessor.Instance.Process(obj, strContent, plContent, Settings, RootDIR, ctlmodule, TabID, Nothing)
    End Sub
    ''' <summary>
    ''' Using for all tokens processing on DNNArticle for page content (not main binding - but binding on action,...)
    ''' </summary>
    ''' <param name="obj">DNNArticleInfo object</param>
    ''' <param name="Template">List Template</param>
    ''' <param name="TabID">Using for Viewing Detaip</param>
    ''' <param name="Settings">Using for processing DNNArticle Control Tokens</param>
    ''' <param name="RootDIR">RootDirectory Url</param>
    ''' <param name="IsKey">Let by default</param>
    ''' <param name="reftabid">Refer to Tab dynamic</param>
    ''' <param name="DateFormat">Date format</param>
    ''' <remarks></remarks>
    Public Function ProcessTokens(ByVal obj As DNNArticleInfo, ByVal Template As String, ByVal TabID As Integer, ByVal Settings As Hashtable, ByVal RootDIR As String, Optional ByVal reftabid As Integer = -1, Optional ByVal IsKey As Boolean = True, Optional ByVal DateFormat As String = "dd/MM/yyyy") As String
        ' Same rendering as the string overload, followed by the platform's TokenReplace in
        ' Configuration scope so environment tokens left in the text are resolved last.
        Dim objToken As New DotNetNuke.Services.Tokens.TokenReplace(DotNetNuke.Services.Tokens.Scope.Configuration)
        Dim strResult As String = ProcessTokens(obj, Template, TabID, "", "", RootDIR, reftabid, DateFormat)
        strResult = objToken.ReplaceEnvironmentTokens(strResult)
        Return strResult
    End Function
    ''' <summary>
    ''' Process Token [ISINROLES]roles list separated by ";"[/ISINROLES]
    ''' </summary>
    ''' <param name="template"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ProcessRoles(ByVal template As String) As String
        ' Keeps or removes [ISINROLES:roles]...[/ISINROLES] blocks. With the user in one of the
        ' listed roles, "[ISINROLES:Administrators]<b>x</b>[/ISINROLES]" becomes "<b>x</b>";
        ' otherwise the whole block disappears.
        Dim strContent As String = template
        Dim re As New Regex("\[ISINROLES:[\w\s;]+\].+\[/ISINROLES\]")
        If strContent <> "" Then
            ' CR and LF characters are removed first because "." in the block pattern doesn't
            ' match line breaks; the whole template, not only the blocks, ends up on one line.
            strContent = strContent.Replace(vbCrLf, "")
        End If
        If strContent <> "" Then
            strContent = strContent.Replace(vbCr, "")
        End If

        If strContent <> "" Then
            strContent = strContent.Replace(vbLf, "")
        End If
        Dim matches As MatchCollection = re.Matches(strContent)
        For Each match As Match In matches
            Dim valuematch As String
            valuematch = match.Value
            Dim re2 As New Regex("\[ISINROLES:[\w\s;]+\]")
            Dim matches2 As MatchCollection = re2.Matches(valuematch)
            For Each match2 As Match In matches2
                Dim roles As String = match2.Value.Replace("[ISINROLES:", "").Replace("]", "")
                If DotNetNuke.Security.PortalSecurity.IsInRoles(roles) Then

                    ' The block's own opening and closing tags are removed and the remaining text
                    ' replaces the block wherever it appears.
                    Dim rtnvalue As String = match.Value.Replace(match2.Value, "").Replace("[/ISINROLES]", "")
                    strContent = strContent.Replace(match.Value, rtnvalue)
                Else
                    strContent = strContent.Replace(match.Value, "")
                End If
            Next
        Next

        Return strContent
    End Function
#End Region

#Region " Detail Items Tokens "
    ''' <summary>
    ''' Overlays translated fields onto obj when the module is multi-language. An exact match for
    ''' the current language is used first; otherwise the first stored translation whose language
    ''' starts with the same two letters, so a current "fr-CA" can take a "fr-FR" translation. SEO
    ''' fields are copied only when the translation has them, keeping the original values otherwise.
    ''' </summary>
    Private Function GetDNNArticleLanguage(ByVal obj As DNNArticleInfo) As DNNArticleInfo
        If pubModule.EnableMultiLanguage(obj.ModuleId) Then
            Dim language As String = pubModule.CurrentLanguage
            Dim objController As New DNNArticleLanguageController
            Dim objDNNArticleLang As DNNArticleLanguageInfo = objController.GetDNNArticleLanguage(obj.ItemId, language)
            If objDNNArticleLang Is Nothing = False Then
                obj.Content = objDNNArticleLang.Content
                obj.Title = objDNNArticleLang.Title
                obj.Tags = objDNNArticleLang.Tags
                obj.Description = objDNNArticleLang.Description
                If objDNNArticleLang.SEOTags <> "" Then
                    obj.SEOTags = objDNNArticleLang.SEOTags
                End If
                If objDNNArticleLang.SEODescription <> "" Then
                    obj.SEODescription = objDNNArticleLang.SEODescription
                End If
                If objDNNArticleLang.SEOTitle <> "" Then
                    obj.SEOTitle = objDNNArticleLang.SEOTitle
                End If
            Else
                If language <> "" Then
                    Dim main As String = language.Substring(0, 2)

                    Dim objlangs As List(Of DNNArticleLanguageInfo) = objController.GetDNNArticleLanguages(obj.ItemId)
                    For Each objlang As DNNArticleLanguageInfo In objlangs
                        If objlang.Language.StartsWith(main) Then
                            obj.Content = objlang.Content
                            obj.Title = objlang.Title
                            obj.Tags = objlang.Tags
                            obj.Description = objlang.Description
                            If objlang.SEOTags <> "" Then
                                obj.SEOTags = objlang.SEOTags
                            End If
                            If objlang.SEODescription <> "" Then
                                obj.SEODescription = objlang.SEODescription
                            End If
                            If objlang.SEOTitle <> "" Then
                                obj.SEOTitle = objlang.SEOTitle
                            End If
                            Exit For
                        End If
                    Next
                End If
            End If
        End If
        Return obj
    End Function
    ''' <summary>
    ''' Upgrades a template that contains none of the seven control tokens by putting [EDIT] in
    ''' front and print, back, attachment, related articles, rating and comment tokens after it; a
    ''' template with any of them, or an empty one, is returned unchanged.
    ''' </summary>
    Public Shared Function ConvertOldDetailTemplate(ByVal oldTemplate As String) As String
        Dim strTemplate As String = oldTemplate
        If strTemplate <> "" Then
            If strTemplate.IndexOf("[BACK]") < 0 And strTemplate.IndexOf("[EDIT]") < 0 And strTemplate.IndexOf("[PRINTICON]") < 0 And strTemplate.IndexOf("[ATTACHMENT]") < 0 And strTemplate.IndexOf("[RELATEDARTICLES]") < 0 And strTemplate.IndexOf("[CTLRATING]") < 0 And strTemplate.IndexOf("[CTLCOMMENT]") < 0 Then
                strTemplate = "[EDIT]" & strTemplate & "[PRINTICON]<br/>[BACK]<br/>[ATTACHMENT]<br/>[RELATEDARTICLES]<br/>[CTLRATING]<br/>[CTLCOMMENT]"
            End If
        End If
        Return strTemplate
    End Function
    ''' <summary>
    ''' Process all Tokens on Detail Mode
    ''' </summary>
    ''' <param name="obj">DNNArticle Object</param>
    ''' <param name="ctl"></param>
    ''' <remarks></remarks>
    Public Sub ProcessDetailTokens(ByVal obj As DNNArticleInfo, ByVal ctl As ViewDNNArticle, ByVal Template As String)
        ' Renders the detail view into the control's plContent placeholder. Print, back,
        ' next/previous and edit tokens are expanded first from the view control's state; then
        ' paged content and article tokens are processed, the result is HTML-decoded, and
        ' ControlTokensProcessor builds the controls. An empty Template means the control's
        ' DisplayTemplate.
        obj = GetDNNArticleLanguage(obj)
        If Template = "" Then
            Template = ctl.DisplayTemplate
        End If
        Dim printURL As String
        Try
            ' The print link reopens the same article view with print mode, the module id and
            ' empty skin and container; "?" or "&" is chosen by whether NavigateURL already
            ' produced a query string.
            printURL = DotNetNuke.Common.Globals.NavigateURL(ctl.TabId, "", "articleid=" + obj.ItemId.ToString)
            If (printURL.IndexOf("?") > 0) Then
                printURL = printURL & "&"
            Else
                printURL = printURL & "?"
            End If
            printURL = printURL & "dnnprintmode=true&amp;amp;mid=" + ctl.ModuleId.ToString + "&amp;amp;SkinSrc=[G]Skins%2f_default%2fNo+Skin&amp;amp;ContainerSrc=[G]Containers%2f_default%2fNo+Container"
            printURL = "<a href='#' onclick=""window.open('" & printURL & "');return false;"" ><img src='" & DotNetNuke.Common.Globals.ResolveUrl("~/images/print.gif") & "' border='0' alt='print'/></a>"
            ' The icon is shown only outside print mode and when printing is enabled; any error
            ' while building it just removes [PRINTICON].
            If ctl.printmode = False And ctl.EnablePrint Then
                Template = Template.Replace("[PRINTICON]", printURL)
            Else
                Template = Template.Replace("[PRINTICON]", "")
            End If
        Catch ex As Exception
            Template = Template.Replace("[PRINTICON]", "")
        End Try
        Dim strReturnBack As String
        Try
            ' [BACK] and [BACKPAGE] become a localized back link only outside print mode and when
            ' the control has a return URL; the BACK link token is then handled by
            ' pubModule.ProcessLink with the same URL.
            If ctl.printmode = False Then
                If ctl.ReturnURL <> "" Then
                    strReturnBack = "<a href=""" & ctl.ReturnURL & """ class=""CommandButton"">" & DotNetNuke.Services.Localization.Localization.GetString("cmdBack", ctl.LocalResourceFile) & "</a>"
                    Template = Template.Replace("[BACKPAGE]", strReturnBack)
                    Template = Template.Replace("[BACK]", strReturnBack)
                Else
                    Template = Template.Replace("[BACK]", "")
                    Template = Template.Replace("[BACKPAGE]", "")
                End If
                Template = pubModule.ProcessLink(Template, "BACK", ctl.ReturnURL)
            Else
                Template = Template.Replace("[BACK]", "")
                Template = Template.Replace("[BACKPAGE]", "")
            End If
        Catch ex As Exception
            Template = Template.Replace("[BACK]", "")
            Template = Template.Replace("[BACKPAGE]", "")
        End Try
        ' Next and previous links are expanded before the edit icon and article tokens, and their
        ' inner content is rendered for the neighbouring article, not for obj.
        Template = ProcessNearLinks(Template, obj, ctl.UserId, "NEXTARTICLE")
        Template = ProcessNearLinks(Template, obj, ctl.UserId, "PREVARTICLE")
        Dim editURL As String
        Try

            ' The edit icon needs a real item id and edit or approve rights on the view control;
            ' [EDIT] is filled here before ProcessEditURL sees it, so in detail view the control's
            ' rights decide.
            If Not DotNetNuke.Common.Utilities.Null.IsNull(ctl.ItemID) AndAlso (ctl.CanEdit Or ctl.CanApprove) Then
                editURL = "<a href='" & pubModule.GetArticleEditURL(ctl.ItemID, ctl.MyModuleID, ctl.TabId, ctl.PortalSettings, ctl.TabId, True) & "' ><img src='" & DotNetNuke.Common.Globals.ResolveUrl("~/desktopmodules/dnnarticle/images/edit_link.png") & "' border='0' alt='edit'/></a>"
                Template = Template.Replace("[EDIT]", editURL)
            Else
                Template = Template.Replace("[EDIT]", "")
            End If
        Catch ex As Exception
            Template = Template.Replace("[EDIT]", "")
        End Try
        ' For an article from another portal, the portal id segment of the home directory path is
        ' swapped, so "/Portals/0/" becomes "/Portals/3/" when the control is on portal 0 and the
        ' article on portal 3.
        Dim RootDIR As String = ctl.PortalSettings.HomeDirectory
        If obj.PortalID <> ctl.PortalId Then
            RootDIR = ctl.PortalSettings.HomeDirectory.Replace("/" & ctl.PortalId.ToString & "/", "/" & obj.PortalID.ToString & "/")
        End If
        Dim strContent As String = ProcessDetailTokens(obj, Template, ctl.PaginationTemplate, ctl.TabId, ctl.Settings, RootDIR, ctl.RefTab)
        ' The rendered text is HTML-decoded before the controls are built, so entities such as
        ' &amp; in it become literal characters.
        strContent = Web.HttpUtility.HtmlDecode(strContent)

        Dim objPlaceHolder As System.Web.UI.WebControls.PlaceHolder = CType(ctl.FindControl("plContent"), System.Web.UI.WebControls.PlaceHolder)

        ' Exceptions from building the controls are caught with no further action, leaving
        ' whatever was already added to the placeholder.
        Try
            ControlTokensProcessor.Instance.Process(obj, strContent, objPlaceHolder, ctl.ViewSettings, RootDIR, ctl, ctl.TabId, ctl)

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Process Next/Prev articles link
    ''' </summary>
    ''' <param name="Temp"></param>
    ''' <param name="obj"></param>
    ''' <param name="userid"></param>
    ''' <param name="key"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ProcessNearLinks(ByVal Temp As String, ByVal obj As DNNArticleInfo, ByVal userid As Integer, ByVal key As String) As String
        ' Expands [KEY:c,v]...[/KEY] blocks for NEXTARTICLE or PREVARTICLE. c is a category id,
        ' with 0 meaning no category filter, and v is passed unchanged to GetNearArticlesBySQL;
        ' the inner text is rendered with the neighbouring article's tokens, or the whole block is
        ' removed when there is no neighbour.
        Dim strContent As String = Temp
        Dim re As New Regex("\[" + key + ":\d+,[\w\s]+\].+\[/" + key + "\]")
        Dim matches As MatchCollection = re.Matches(strContent)
        For Each match As Match In matches
            Dim valuematch As String
            valuematch = match.Value
            Dim re2 As New Regex("\[" + key + ":\d+,[\w\s]+\]")
            Dim matches2 As MatchCollection = re2.Matches(valuematch)
            For Each match2 As Match In matches2
                Dim rtnvalue As String = valuematch.Replace(match2.Value, "").Replace("[/" + key + "]", "")
                Dim objtmp As String = match2.Value.Replace("[" + key + ":", "").Replace("]", "")
                Dim arr As String() = objtmp.Split(",".ToCharArray, StringSplitOptions.RemoveEmptyEntries)

                Dim conds As New SearchCondition
                conds.modules = obj.ModuleId.ToString

                ' "[NEXTARTICLE:12,x]" searches the current module limited to category 12 with "x"
                ' as the second value, while "[NEXTARTICLE:0,x]" searches the whole module.
                If arr(0) <> "0" Then
                    conds.categories.Add(arr(0))
                End If
                Dim objController As New DNNArticleController
                Dim reltime As Integer = -1

                ' The direction flag is 1 for the next article and -1 for the previous one.
                If key = "NEXTARTICLE" Then
                    reltime = 1
                End If
                Dim objnear As DNNArticleInfo = objController.GetNearArticlesBySQL(obj.ItemId, conds, arr(1), reltime, userid, True)


                If (objnear Is Nothing = False) Then
                    ' The neighbour is rendered with tab -1, so its view URL comes from the
                    ' module's tab fallback, and with an empty home directory argument, which
                    ' matters only if its portal's home directory can't be resolved.
                    rtnvalue = ProcessTokens(objnear, rtnvalue, -1, "", "", "", -1)
                    strContent = strContent.Replace(valuematch, rtnvalue)
                Else
                    strContent = strContent.Replace(valuematch, "")
                End If

            Next
        Next
        Return strContent
    End Function

    ''' <summary>
    ''' Detail rendering with the control's own DisplayTemplate.
    ''' </summary>
    Public Sub ProcessDetailTokens(ByVal obj As DNNArticleInfo, ByVal ctl As ViewDNNArticle)
        ProcessDetailTokens(obj, ctl, "")
    End Sub

    ''' <summary>
    ''' Fills [PAGECONTENT] and then runs the general article token pass. Without extra pages the
    ''' article content is used directly; with pages, they are laid out through pageTemplate's
    ''' repeat section, or as title, line break and content one after another when pageTemplate has
    ''' no usable repeat section.
    ''' </summary>
    Public Function ProcessDetailTokens(ByVal obj As DNNArticleInfo, ByVal Template As String, ByVal pageTemplate As String, ByVal TabID As Integer, ByVal Settings As Hashtable, ByVal RootDIR As String, Optional ByVal reftabid As Integer = -1, Optional ByVal IsKey As Boolean = True, Optional ByVal DateFormat As String = "dd/MM/yyyy") As String

        Dim strContent As String = Template
        Dim objModController As New DotNetNuke.Entities.Modules.ModuleController
        Dim dictModSettings As Hashtable = objModController.GetModuleSettings(obj.ModuleId)
        Dim showingContentInPage As Boolean = True

        ' ShowContentInPage defaults to true; when on, the article's own content is put in front
        ' as page 0 so it appears as the first page.
        If CType(dictModSettings("ShowContentInPage"), String) <> "" Then
            showingContentInPage = CType(dictModSettings("ShowContentInPage"), Boolean)
        End If
        Dim pagectr As New DNNArticlePageController()
        Dim pages As List(Of DNNArticlePageInfo) = pagectr.GetDNNArticlePageByArticle(obj.ItemId)

        If pages.Count > 0 Then
            If showingContentInPage Then
                Dim objpage As New DNNArticlePageInfo
                objpage.Content = obj.Content
                objpage.ArticleID = obj.ItemId
                objpage.Page = 0
                pages.Insert(0, objpage)
            End If
            ' "<div>[REPEATPAGE:BEGIN]<h2>[TITLE]</h2>[CONTENT][REPEATPAGE:END]</div>" with two
            ' pages becomes "<div>", one "<h2>title</h2>content" line per page, then "</div>". The
            ' repeat section is used only when both markers exist and END comes after BEGIN.
            Dim sourceTemplate As String = pageTemplate.Replace("[MODULEID]", obj.ModuleId.ToString)
            Dim repeatBegin As Integer = sourceTemplate.IndexOf("[REPEATPAGE:BEGIN]")
            Dim repeatEND As Integer = sourceTemplate.IndexOf("[REPEATPAGE:END]")
            If repeatBegin >= 0 And repeatEND > 0 And repeatEND > repeatBegin Then
                Dim repeatTemplate As String
                repeatTemplate = sourceTemplate.Substring(repeatBegin, repeatEND - repeatBegin).Replace("[REPEATPAGE:BEGIN]", "").Replace("[REPEATPAGE:END]", "")
                Dim bitTemplate As New StringBuilder(sourceTemplate.Substring(0, repeatBegin))
                For Each page As DNNArticlePageInfo In pages
                    ' [TITLE] and [CONTENT] inside the repeat section are filled with page values
                    ' here, before the later article pass, so the article's own title and content
                    ' don't replace them.
                    bitTemplate.Append(repeatTemplate.Replace("[TITLE]", page.Title).Replace("[CONTENT]", page.Content) & vbCrLf)
                Next
                bitTemplate.Append(sourceTemplate.Substring(repeatEND).Replace("[REPEATPAGE:END]", "") & vbCrLf)
                strContent = strContent.Replace("[PAGECONTENT]", bitTemplate.ToString)
            Else

                Dim bitTemplate As New StringBuilder
                For Each page As DNNArticlePageInfo In pages
                    bitTemplate.Append(page.Title & "<br/>" & page.Content)
                Next
                strContent = strContent.Replace("[PAGECONTENT]", bitTemplate.ToString)
            End If
        Else
            strContent = strContent.Replace("[PAGECONTENT]", obj.Content)
        End If
        ' The article pass runs on the combined text, so tokens inside page content are processed
        ' too.
        strContent = ProcessTokens(obj, strContent, TabID, "", "", RootDIR, reftabid, DateFormat)
        Return strContent

    End Function


#End Region

#Region " Private Functions "
    ''' <summary>
    ''' Loads the rating user control from the module folder and lets the view control configure it
    ''' before returning it.
    ''' </summary>
    Private Function GetRating(ByVal ctl As ViewDNNArticle) As ctlRating
        Dim objctl As ctlRating = CType(ctl.LoadControl(ctl.ModulePath & "ctlRating.ascx"), ctlRating)
        ctl.SetRating(objctl)
        Return objctl
    End Function
    ''' <summary>
    ''' Loads the comment user control from the module folder and lets the view control configure it
    ''' before returning it.
    ''' </summary>
    Private Function GetComment(ByVal ctl As ViewDNNArticle) As ctlComment
        Dim objctl As ctlComment = CType(ctl.LoadControl(ctl.ModulePath & "ctlComment.ascx"), ctlComment)
        ctl.SetComment(objctl)
        Return objctl
    End Function

#End Region
    ''' <summary>
    ''' Formats a date token through pubModule.ProcessDateByKey.
    ''' </summary>
    Public Function ProcessDateByKey(ByVal key As String, ByVal strContent As String, ByVal dt As Date) As String
        Return pubModule.ProcessDateByKey(key, strContent, dt)
    End Function
    ''' <summary>
    ''' Replaces [CATEGORIES] with comma-separated links to each category's list on the module's tab
    ''' and [CATEGORYNAME] with comma-separated titles; categories "News" and "Tech" give
    ''' "News,Tech". Titles and descriptions are translated first on multi-language modules, and
    ''' with no categories both tokens become "".
    ''' </summary>
    Private Function ProcessCategories(ByVal obj As DNNArticleInfo, ByVal template As String) As String
        Dim strContent As String = template

        Dim ctrArticleCat As New ArticleAssignedCategoriesController()
        Dim Cats As List(Of CategoryInfo) = ctrArticleCat.GetArticleCategoriesByArticleID(obj.ItemId)
        Dim isMuliLanguage As Boolean = pubModule.EnableMultiLanguage(obj.ModuleId)
        Dim language As String = pubModule.CurrentLanguage

        Dim strcat As String = ""
        Dim catnames As String = ""
        For Each Category As CategoryInfo In Cats
            If isMuliLanguage Then
                Category.Title = Category.GetTitle(language)
                Category.Description = Category.GetDescription(language)
            End If
            strcat &= "<a href='" & DotNetNuke.Common.Globals.NavigateURL(pubModule.GetTabIDByModuleId(obj.ModuleId), "", "smid=" & obj.ModuleId.ToString, "ArticleCategory=" & Category.ItemID.ToString) & "'>" & Category.Title & "</a>,"
            catnames &= Category.Title & ","
        Next
        ' Removing the last character drops the trailing comma added after each entry.
        If strcat <> "" Then strcat = strcat.Substring(0, strcat.Length - 1)
        If catnames <> "" Then catnames = catnames.Substring(0, catnames.Length - 1)
        strContent = strContent.Replace("[CATEGORIES]", strcat)
        strContent = strContent.Replace("[CATEGORYNAME]", catnames)

        Return strContent
    End Function
    ''' <summary>
    ''' [TAGS] becomes each tag followed by one space, so tags "a" and "b" give "a b " and no tags
    ''' give "".
    ''' </summary>
    Private Function ProcessTags(ByVal obj As DNNArticleInfo, ByVal template As String) As String
        Dim strContent As String = template
        Dim tags As String

        Dim tagcontroller As New TagController()
        Dim Tagtmps As List(Of TagInfo) = tagcontroller.GetArticleTags(obj.ItemId)
        tags = ""
        For Each tag As TagInfo In Tagtmps
            tags &= tag.Tag & " "
        Next
        Return strContent.Replace("[TAGS]", tags)
    End Function
    ''' <summary>
    ''' Process Replace [CSSTAGS] by tags with CSS class
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <param name="template"></param>
    ''' <param name="tabid"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ProcessCSSTags(ByVal obj As DNNArticleInfo, ByVal template As String, ByVal tabid As Integer) As String
        ' Replaces [CSSTAGS] through TagTokenProcessor when the module has a tag cloud module
        ' selected, passing that module id and tabid; without one, [CSSTAGS] is renamed to [TAGS]
        ' and handled as plain tags.
        If template.IndexOf("[CSSTAGS]") >= 0 Then
            Dim controller As New DotNetNuke.Entities.Modules.ModuleController
            Dim Settings As Hashtable = controller.GetModuleSettings(obj.ModuleId)
            Dim tagmoduleid As Integer = DotNetNuke.Common.Utilities.Null.NullInteger
            If Not Settings("SelectedTagCloudModule") Is Nothing AndAlso (CType(Settings("SelectedTagCloudModule"), String) <> "") Then
                tagmoduleid = CType(Settings("SelectedTagCloudModule"), Integer)
            Else
                Return ProcessTags(obj, template.Replace("[CSSTAGS]", "[TAGS]"))
            End If
            Dim tag As New TagTokenProcessor(tagmoduleid, tabid)
            Return tag.ProcessCSSTag(obj, template)
        Else
            Return template
        End If
    End Function
    ''' <summary>
    ''' Builds the rating image tag from the average vote, total divided by count, rounded to a
    ''' whole number by the "#" format: 3 votes totalling 11 give 3.67 and images/4.gif. No votes,
    ''' or an average that rounds to zero, formats as "" and becomes 0.gif.
    ''' </summary>
    Private Function GetRating(ByVal VoteNumber As Integer, ByVal VoteTotal As Integer, ByVal RatingImageWidth As String, ByVal RatingImageHeight As String) As String
        Dim strrating As String

        Dim strImage As String

        Dim VotesCast As Integer = VoteNumber
        Dim VotesTotal As Integer = VoteTotal
        ' A negative vote count is treated as no votes, so the average stays 0.
        If VotesCast < 0 Then VotesCast = 0

        Dim fltRating As Double = 0

        If VotesCast > 0 Then
            fltRating = VotesTotal / VotesCast
        End If
        strImage = fltRating.ToString("#")

        If strImage = "" Then strImage = "0"
        Dim imagepath As String = ""
        Dim RootDir As String = DotNetNuke.Common.Globals.ResolveUrl("~/desktopmodules/DNNArticle")
        ' Width and height attributes are added only when both sizes are non-empty.
        If Not RatingImageWidth Is Nothing Then
            If RatingImageWidth <> "" Then
                If Not RatingImageHeight Is Nothing Then
                    If RatingImageHeight <> "" Then
                        imagepath = " Width=" & RatingImageWidth & " Height=" & RatingImageHeight
                    End If
                End If
            End If
        End If
        strrating = "<img src=""" & RootDir & "/images/" & strImage & ".gif"" border='0' alt='img' " & imagepath & "/>"
        Return strrating
    End Function
    ''' <summary>
    ''' Skips an item whose ItemId equals that of the item kept just before it, so only adjacent
    ''' duplicates are removed; the list must be ordered by ItemId for all duplicates to go.
    ''' </summary>
    Private Function GetArr(ByVal lst As List(Of DNNArticleInfo)) As List(Of DNNArticleInfo)
        Dim arr As New List(Of DNNArticleInfo)
        Dim lastmod As New DNNArticleInfo
        Dim modtmp As DNNArticleInfo
        For Each modtmp In lst
            If modtmp.ItemId <> lastmod.ItemId Then
                arr.Add(modtmp)
                lastmod = modtmp
            End If
        Next
        Return arr
    End Function
    ''' <summary>
    ''' Process [IMAGE] - [IMAGE:150] - [IMAGE:150,100]
    ''' </summary>
    ''' <param name="strContent"></param>
    ''' <param name="obj"></param>
    ''' <param name="RootDir"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ProcessImageURL(ByVal strContent As String, ByVal obj As DNNArticleInfo, ByVal RootDir As String) As String
        ' Replaces [IMAGE], [IMAGE:w,h] and [IMAGE:w] with img tags for the article image; each
        ' size may end in "%". An absolute URL is used as is, a relative one is prefixed with
        ' RootDir, and with no image every such token is removed.
        Dim strURL As String
        Dim strContent2 As String = strContent
        Dim strimage As String
        ''Process [IMAGEURL]
        If obj.URL <> "" Then
            If obj.URL.IndexOf("://") > 0 Then
                strURL = obj.URL
            Else
                strURL = RootDir & obj.URL
            End If
        Else
            strURL = ""
        End If
        If strURL = "" Then
            strContent2 = strContent2.Replace("[IMAGE]", "")
        Else
            strContent2 = strContent2.Replace("[IMAGE]", "<img src='" & strURL & "'  border='0' alt='image'/>")
        End If
        '' Process [IMAGE:w,h]
        Dim re As New Regex("\[IMAGE:\d+%?,\d+%?\]")
        Dim matches As MatchCollection = re.Matches(strContent2)
        For Each match As Match In matches

            If strURL = "" Then
                strContent2 = strContent2.Replace(match.Value, "")
            Else
                ' "[IMAGE:150,100]" gives "150,100", and turning the comma into "' height='"
                ' yields width='150' height='100'.
                strimage = match.Value.Replace("[IMAGE:", "").Replace("]", "")
                If strimage <> "" Then
                    ' Quotes are removed from the title before it goes into alt, so the attribute
                    ' stays well-formed.
                    strimage = "<img src='" & strURL & "' width='" & strimage.Replace(",", "' height='") & "' border='0' alt='" & obj.Title.Replace("'", "").Replace("""", "") & "'/>"
                End If
                strContent2 = strContent2.Replace(match.Value, strimage)
            End If
        Next
        ''Process [IMAGE:w]
        re = New Regex("\[IMAGE:\d+%?]")
        Dim h As String
        ' The two-size tokens are already gone, so only single-size tokens are left for this
        ' pattern.
        matches = re.Matches(strContent2)
        For Each match As Match In matches
            If strURL = "" Then
                strContent2 = strContent2.Replace(match.Value, "")
            Else
                h = match.Value.Replace("[IMAGE:", "").Replace("]", "")
                strimage = ""
                If h <> "" Then
                    strimage = "<img src='" & strURL & "' width='" & h & "' border='0' alt='" & obj.Title.Replace("'", "").Replace("""", "") & "' />"
                End If
                strContent2 = strContent2.Replace(match.Value, strimage)
            End If
        Next
        Return strContent2
    End Function

    ''' <summary>
    ''' Handles [THUMBNAILIMAGE:w,h,o] for local images by pointing the img at the module's
    ''' ThumbnailImage.aspx handler with the file path URL-encoded. For an absolute image URL the
    ''' thumbnail tokens are renamed to [IMAGE...] and handled as normal images; with no image,
    ''' processing goes straight to ProcessImageURL.
    ''' </summary>
    Private Function ProcessThumbImageURL(ByVal strContent As String, ByVal obj As DNNArticleInfo, ByVal RootDir As String) As String
        Dim strURL As String
        Dim strContent2 As String = strContent
        Dim strimage As String
        ''Process [IMAGEURL]
        If obj.URL <> "" Then
            If obj.URL.IndexOf("://") > 0 Then
                strURL = obj.URL
                strContent2 = strContent2.Replace("[THUMBNAILIMAGE", "[IMAGE")
                Return ProcessImageURL(strContent2, obj, RootDir)
            Else
                strURL = DotNetNuke.Common.Globals.ResolveUrl("~/desktopmodules/dnnarticle/ThumbnailImage.aspx") & "?FileName=" & Web.HttpUtility.UrlEncode(RootDir & obj.URL)
            End If
        Else
            Return ProcessImageURL(strContent2, obj, RootDir)
        End If
        ''  Process [THUMBNAILIMAGE:width,height,option]
        Dim re As New Regex("\[THUMBNAILIMAGE:\d*,?\d*,?\w?\]")
        ' All three parts are optional: "[THUMBNAILIMAGE:120,,]" gives width 120, no height and
        ' option "d", so the source gets width=120, q=d and the portal id, plus width='120' on the
        ' tag; "[THUMBNAILIMAGE:]" is replaced by "".
        Dim matches As MatchCollection = re.Matches(strContent2)
        For Each match As Match In matches
            If strURL = "" Then
                strContent2 = strContent2.Replace(match.Value, "")
            Else
                strimage = match.Value.Replace("[THUMBNAILIMAGE:", "").Replace("]", "")
                Dim strdata As String = ""
                If strimage <> "" Then
                    Dim strwidth As String
                    Dim strheight As String
                    Dim stroption As String
                    Dim arr As String() = strimage.Split(",".ToCharArray, StringSplitOptions.None)
                    strwidth = arr(0)
                    strheight = ""
                    stroption = "d"
                    If arr.Length > 1 Then
                        strheight = arr(1)
                    End If
                    If arr.Length > 2 Then
                        stroption = arr(2)
                        If stroption = "" Then stroption = "d"
                    End If
                    strdata = "<img src='" & strURL & ""
                    If strwidth <> "" Then strdata = strdata & "&amp;amp;width=" & strwidth
                    ' Height goes into the handler query only when numeric, but into the height
                    ' attribute whenever non-empty.
                    If strheight <> "" AndAlso IsNumeric(strheight) Then strdata = strdata & "&amp;amp;height=" & strheight
                    ' The option is always non-empty after the defaults above, so q and portalid
                    ' are always added.
                    If stroption <> "" Then strdata = strdata & "&amp;amp;q=" & stroption
                    If stroption <> "" Then strdata = strdata & "&amp;amp;portalid=" & obj.PortalID.ToString
                    strdata = strdata & "' "
                    If strwidth <> "" Then strdata = strdata & " width='" & strwidth & "' "
                    If strheight <> "" Then strdata = strdata & " height='" & strheight & "' "
                    strdata = strdata & " border='0' alt='" & obj.Title.Replace("'", "").Replace("""", "") & "' />"
                End If
                strContent2 = strContent2.Replace(match.Value, strdata)
            End If
        Next
        Return strContent2
    End Function
    ''' <summary>
    ''' [RATINGIMAGE:w,h] takes the two numbers as the image width and height, for example
    ''' [RATINGIMAGE:80,16].
    ''' </summary>
    Private Function ProcessRatingImage(ByVal strContent As String, ByVal obj As DNNArticleInfo, ByVal RootDir As String) As String
        Dim strContent2 As String = strContent
        ''Process [RatingImage:w,h]
        Dim re As New Regex("\[RATINGIMAGE:\d+,\d+\]")
        Dim matches As MatchCollection = re.Matches(strContent2)
        For Each match As Match In matches
            Dim fm As String = match.Value.Replace("[RATINGIMAGE:", "").Replace("]", "")
            Dim fms As String() = fm.Split(",".ToCharArray)
            fm = GetRating(obj.VoteNumber, obj.VoteTotal, fms(0), fms(1))
            strContent2 = strContent2.Replace(match.Value, fm)
        Next
        Return strContent2
    End Function
    ''' <summary>
    ''' Fills extra field tokens. Values stored on the article as XML are applied first, then the
    ''' module's field definitions, so a tag already replaced by the article value keeps it and a
    ''' tag missing from the article still gets its IFEXIST and IFNOTEXIST blocks resolved from the
    ''' definition's value. If the XML can't be read, only the definitions are used.
    ''' </summary>
    Private Function ProcessExtraFields(ByVal obj As DNNArticleInfo, ByVal Template As String) As String
        Dim strContent As String = Template
        ' Process [IFEXIST:<tag>] .... [/IFEXIST:<tag>]
        Dim extractls As List(Of ExtraFieldInfo)
        Dim econtroller As New ExtraFieldController
        extractls = econtroller.GetByModules(obj.ModuleId)
        If obj.ExtraFields <> "" Then
            Try
                Dim extraFieldList As New List(Of ExtraFieldInfo)

                Dim objstr As New StringReader(obj.ExtraFields)
                Dim x As New XmlSerializer(extraFieldList.GetType)
                extraFieldList = CType(x.Deserialize(objstr), List(Of ExtraFieldInfo))
                For Each field As ExtraFieldInfo In extraFieldList
                    strContent = ReplactExtraField(strContent, field)
                Next
                For Each newfield As ExtraFieldInfo In extractls

                    strContent = ReplactExtraField(strContent, newfield)

                Next
            Catch ex As Exception
                For Each newfield As ExtraFieldInfo In extractls
                    strContent = ReplactExtraField(strContent, newfield)
                Next
            End Try
        Else

            For Each newfield As ExtraFieldInfo In extractls
                strContent = ReplactExtraField(strContent, newfield)
            Next
        End If
        Return strContent
    End Function
    ''' <summary>
    ''' Replaces [TAG] with the field value, the tag uppercased, so template tokens must be written
    ''' in capitals. A non-empty value removes every [IFNOTEXIST:TAG]...[/IFNOTEXIST:TAG] block and
    ''' unwraps IFEXIST; an empty value does the reverse. Tag "Price" with value "10" turns
    ''' "[IFEXIST:PRICE]Cost: [PRICE][/IFEXIST:PRICE]" into "Cost: 10".
    ''' </summary>
    Private Function ReplactExtraField(ByVal strContent As String, ByVal o As ExtraFieldInfo) As String
        If o.Tag <> "" Then


            Dim maintag As String = o.Tag.ToUpper()
            Dim value As String = o.GetValue


            ' Replace main value tag
            strContent = strContent.Replace("[" & maintag & "]", value)


            If value <> "" Then
                ' Process [IFNOTEXIST:<tag>] .... [/IFNOTEXIST:<tag>]
                ' Remove all token from content
                Dim re As New Regex("\[IFNOTEXIST:" & maintag & "\][\s\S]*?\[/IFNOTEXIST:" & maintag & "\]")
                ' [\s\S]*? spans line breaks and stops at the first closing token, so consecutive
                ' blocks for the same tag are matched separately.
                Dim matches As MatchCollection = re.Matches(strContent)
                For Each match As Match In matches
                    strContent = strContent.Replace(match.Value, "")
                Next
                ' Remove start and end token
                strContent = strContent.Replace("[IFEXIST:" & maintag & "]", "").Replace("[/IFEXIST:" & maintag & "]", "")
            Else
                ' Process [IFEXIST:<tag>] .... [/IFEXIST:<tag>]
                ' Remove all token from content
                Dim re As New Regex("\[IFEXIST:" & maintag & "\][\s\S]*?\[/IFEXIST:" & maintag & "\]")
                Dim matches As MatchCollection = re.Matches(strContent)
                For Each match As Match In matches
                    strContent = strContent.Replace(match.Value, "")
                Next
                ' Remove start and end token
                strContent = strContent.Replace("[IFNOTEXIST:" & maintag & "]", "").Replace("[/IFNOTEXIST:" & maintag & "]", "")
            End If
        End If
        Return strContent
    End Function

    ''' <summary>
    ''' Process [RELATEDURL] - [RELATEDURL:target,CSSClass]
    ''' </summary>
    ''' <param name="strContent"></param>
    ''' <param name="obj"></param>
    ''' <param name="RootDir"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ProcessRelatedURL(ByVal strContent As String, ByVal obj As DNNArticleInfo, ByVal RootDir As String) As String
        ' [RELATEDURL] becomes the raw related URL; [RELATEDURL:t,text] becomes a link with target
        ' "_t", so "[RELATEDURL:blank,More]" gives "<a href='url' target='_blank' >More</a> ".
        ' With no related URL the token is removed.
        Dim strURL As String = GetRelatedURL(obj, RootDir)
        Dim strContent2 As String = strContent.Replace("[RELATEDURL]", strURL)
        Dim re As New Regex("\[RELATEDURL:\w+,.+?\]")
        Dim matches As MatchCollection = re.Matches(strContent2)

        For Each match As Match In matches
            Dim cssClass As String = match.Value.Replace("[RELATEDURL:", "").Replace("]", "")

            If strURL <> "" Then

                If cssClass <> "" Then
                    cssClass = "<a href='" & strURL & "' target='_" & cssClass.Replace(",", "' >") & "</a> "
                End If
            Else
                cssClass = ""
            End If
            strContent2 = strContent2.Replace(match.Value, cssClass)

        Next
        Return strContent2

    End Function
    ''' <summary>
    ''' Shorthand that falls back to the detail URL for articles without content or related URL.
    ''' </summary>
    Private Function ProcessExternURL(ByVal strkey As String, ByVal strContent As String, ByVal obj As DNNArticleInfo, ByVal RootDir As String, ByVal detailurl As String) As String
        Return ProcessExternURL(strkey, strContent, obj, RootDir, detailurl, True)
    End Function
    ''' <summary>
    ''' Chooses the URL for strkey: the detail URL when the article has content; for empty content
    ''' (blank, or a single non-breaking-space paragraph, raw or HTML-decoded) the related URL
    ''' resolved as in GetRelatedURL without tracking, or, when that is empty too, the detail URL or
    ''' "" depending on usingDetailwhenblank.
    ''' </summary>
    Private Function ProcessExternURL(ByVal strkey As String, ByVal strContent As String, ByVal obj As DNNArticleInfo, ByVal RootDir As String, ByVal detailurl As String, ByVal usingDetailwhenblank As Boolean) As String
        Dim strURL As String
        If obj.Content = "" Or obj.Content = "<p>&#160;</p>" Or obj.Content = "&#160;" Or Web.HttpUtility.HtmlDecode(obj.Content) = "<p>&#160;</p>" Or Web.HttpUtility.HtmlDecode(obj.Content) = "&#160;" Then
            ' Empty Content
            If obj.ReleatedURL = "" Then
                If usingDetailwhenblank Then
                    strURL = detailurl
                Else
                    strURL = ""
                End If
            Else

                If obj.ReleatedURL.IndexOf("://") < 0 Then
                    If IsNumeric(obj.ReleatedURL) Then
                        strURL = DotNetNuke.Common.Globals.NavigateURL(Integer.Parse(obj.ReleatedURL))
                    Else
                        strURL = RootDir & obj.ReleatedURL
                    End If
                Else
                    strURL = obj.ReleatedURL
                End If
            End If
        Else
            strURL = detailurl
        End If
        Dim strContent2 As String = strContent.Replace("[" & strkey & "]", strURL)
        ' "[KEY:text]", "[KEY:text,class]" and "[KEY:text,class,target]" become links, so
        ' "[VIEWURL:Read,link,blank]" gives "<a href='url'  target='_blank'
        ' class='link'>Read</a>". With an empty URL the token is removed.
        Dim re As New Regex("\[" & strkey & ":\w+,?.+?,?.+?\]")
        Dim matches As MatchCollection = re.Matches(strContent2)

        For Each match As Match In matches
            Dim cssClass As String = match.Value.Replace("[" & strkey & ":", "").Replace("]", "")

            If strURL <> "" Then

                If cssClass <> "" Then
                    Dim str As String() = cssClass.Split(",".ToCharArray)
                    cssClass = "<a href='" & strURL & "'"
                    If str.Length = 1 Then
                        cssClass = cssClass & ">" & str(0) & "</a>"
                    ElseIf str.Length = 2 Then
                        cssClass = "" & cssClass & "  class='" & str(1) & "'>" & str(0) & "</a>"
                    ElseIf str.Length = 3 Then
                        cssClass = "" & cssClass & "  target='_" & str(2) & "' class='" & str(1) & "'>" & str(0) & "</a>"
                    End If

                End If
            Else
                cssClass = ""
            End If
            strContent2 = strContent2.Replace(match.Value, cssClass)

        Next
        Return strContent2

    End Function

    ''' <summary>
    ''' Process [DATE] - [PUBLISHDATE] - [EXPIREDATE] - [CREATEDDATE]
    ''' </summary>
    ''' <param name="strContent"></param>
    ''' <param name="obj"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ProcessDate(ByVal strContent As String, ByVal obj As DNNArticleInfo) As String
        ' [DATE] and [PUBLISHDATE] both use the publish date; formatting is done by
        ' pubModule.ProcessDateByKey.
        Dim strContent2 As String = ProcessDateByKey("DATE", strContent, obj.PublishDate)
        strContent2 = ProcessDateByKey("PUBLISHDATE", strContent2, obj.PublishDate)
        strContent2 = ProcessDateByKey("EXPIREDATE", strContent2, obj.ExpireDate)
        strContent2 = ProcessDateByKey("CREATEDDATE", strContent2, obj.CreatedDate)
        strContent2 = ProcessDateByKey("UPDATEDATE", strContent2, obj.UpdateDate)
        Return strContent2
    End Function


    ''' <summary>
    ''' Fills [EDIT] with an edit icon only when the module permission allows editing articles by
    ''' this author; the edit URL is built before the check.
    ''' </summary>
    Private Function ProcessEditURL(ByVal obj As DNNArticleInfo, ByVal Tabid As Integer, ByVal strContent As String) As String
        Dim objPermission As DNNArticlePermission
        Dim editURL As String

        editURL = "<a href='" & pubModule.GetArticleEditURL(obj.ItemId, obj.ModuleId, -1, Nothing, Tabid, False) & "' ><img src='" & DotNetNuke.Common.Globals.ResolveUrl("~/desktopmodules/dnnarticle/images/edit_link.png") & "' border='0' alt='edit'/></a>"
        objPermission = GetModulePermission(obj.ModuleId)
        If objPermission.CanEdit(obj.CreatedByUser, Nothing) Then
            strContent = strContent.Replace("[EDIT]", editURL)
        Else
            strContent = strContent.Replace("[EDIT]", "")
        End If
        Return strContent
    End Function
    ''' <summary>
    ''' True for users who may edit the article, may approve articles, or created it.
    ''' </summary>
    Private Function CanViewApproved(ByVal obj As DNNArticleInfo) As Boolean
        Dim objPermission As DNNArticlePermission
        objPermission = GetModulePermission(obj.ModuleId)
        Dim tmp As Boolean = objPermission.CanEdit(obj.CreatedByUser, Nothing) Or objPermission.CanApproveArticle
        Dim tmp2 As Boolean = tmp Or obj.CreatedByUser = objPermission.CurrentUserID
        Return tmp2
    End Function
    ''' <summary>
    ''' Delegates to the module's cached permission object for this article's item id.
    ''' </summary>
    Private Function CanViewArticle(ByVal obj As DNNArticleInfo) As Boolean
        Dim objPermission As DNNArticlePermission
        objPermission = GetModulePermission(obj.ModuleId)
        Dim tmp As Boolean = objPermission.CanView(obj.ItemId)
        Return tmp
    End Function
End Class
