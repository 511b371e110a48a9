Imports System.Web
Imports System.Xml
Imports DotNetNuke.Common
Imports DotNetNuke.Security
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Entities.Users
Imports System.Web.SessionState
Imports DotNetNuke.Common.Utilities
Imports Affirma.ThreeSharp
Partial Public Class Feed
    Inherits AspxPageBase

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

    'Fields
    Private _moduleId As Int32 = 0, _tabId As Int32
    Private _moduleInfo As ModuleInfo
    Private _moduleSettings As Hashtable
    Private lstAlbums As ArrayList

    'Properties
    Private ReadOnly Property TabId() As Int32
        Get
            ' Parsed lazily from the query string. Because 0 means "not loaded yet", a TabId that
            ' parses to 0 is read again on every access.
            If _tabId = 0 Then _tabId = Utility.SafeParse(Request.QueryString("TabId"))
            Return _tabId
        End Get
    End Property
    ''' <summary>
    ''' Loaded once per request through ModuleController, using ModuleId and the TabId property. The
    ''' channel title reads ModuleTitle from it when no user is given.
    ''' </summary>
    Private ReadOnly Property ModuleInfo() As ModuleInfo
        Get
            If _moduleInfo Is Nothing Then
                Dim objModules As New ModuleController()
                _moduleInfo = objModules.GetModule(ModuleId, TabId())
            End If
            Return _moduleInfo
        End Get
    End Property
    ''' <summary>
    ''' Fetched on first use and reused for the rest of the request.
    ''' </summary>
    Private ReadOnly Property ModuleSettings() As Hashtable
        Get
            If _moduleSettings Is Nothing Then
                Dim objModules As New ModuleController()
                _moduleSettings = objModules.GetModuleSettings(ModuleId)
            End If
            Return _moduleSettings
        End Get
    End Property
    Private ReadOnly Property PathPrefix() As String
        Get
            Return Request.Url.ToString().Substring(0, Request.Url.ToString().IndexOf("/", 9))
        End Get
    End Property

    ''' <summary>
    ''' Writes the whole RSS 2.0 response straight to the output stream: the channel header, the
    ''' image block, then one item per photo. It then ends the response so no page markup follows.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Response.Clear()
        Response.ContentType = "text/xml"
        Dim intModuleId As Int32
        ' Read from the same query value as the TabId property. Item links use this local copy,
        ' while the channel link uses the property.
        Dim intTabId As Int32 = Utility.SafeParse(Request.QueryString("TabId"))
        intModuleId = Utility.SafeParse(Request.QueryString("ModuleId"))
        Dim intUserId As Int32 = Utility.SafeParse(Request.QueryString("UserId"))

        ' Writes UTF-8 XML directly into the response stream, bypassing the page's normal
        ' rendering.
        Dim objXmlTextWriter As New XmlTextWriter(Response.OutputStream, System.Text.Encoding.UTF8)
        objXmlTextWriter.WriteStartDocument()

        '=========================================================================================
        ' write RSS root
        '=========================================================================================
        objXmlTextWriter.WriteStartElement("rss")
        objXmlTextWriter.WriteAttributeString("version", "2.0")
        ' Declares the media prefix that the media:content and media:thumbnail elements of each
        ' item use.
        objXmlTextWriter.WriteAttributeString("xmlns:media", "http://search.yahoo.com/mrss")
        objXmlTextWriter.WriteStartElement("channel")

        ' A positive UserId turns the feed into that user's channel, titled with the user's name.
        ' Otherwise the module title names it.
        If intUserId > 0 Then
            'user specific channel
            objXmlTextWriter.WriteElementString("title", CurrentPortalSettings.PortalName & " :: " & Utility.GetUserName(intUserId, CurrentPortalSettings.PortalId))
        Else
            objXmlTextWriter.WriteElementString("title", CurrentPortalSettings.PortalName & " :: " & ModuleInfo.ModuleTitle)
        End If
        objXmlTextWriter.WriteElementString("link", DotNetNuke.Common.Globals.NavigateURL(TabId))
        objXmlTextWriter.WriteElementString("description", "") 'besides we need not the description of the whole RSS, we must give rss a description, otherwise, the rss will be invalid
        objXmlTextWriter.WriteElementString("copyright", CurrentPortalSettings.FooterText)
        objXmlTextWriter.WriteElementString("language", CurrentPortalSettings.DefaultLanguage)
        objXmlTextWriter.WriteElementString("webMaster", GetAuthor(CurrentPortalSettings.AdministratorId))
        ' "R" gives the RFC 1123 date form that RSS expects, taken here in UTC.
        objXmlTextWriter.WriteElementString("pubDate", System.DateTime.UtcNow.ToString("R"))
        objXmlTextWriter.WriteElementString("generator", "Ultra Media Gallery")
        objXmlTextWriter.WriteStartElement("image")
        objXmlTextWriter.WriteElementString("title", CurrentPortalSettings.PortalName)
        objXmlTextWriter.WriteElementString("link", GlbControlBase.GetAbsoluteUrl("", CurrentPortalSettings))
        ' PathPrefix makes the portal logo path absolute by putting scheme and host in front of
        ' the home directory and logo file name.
        objXmlTextWriter.WriteElementString("url", PathPrefix & CurrentPortalSettings.HomeDirectory & CurrentPortalSettings.LogoFile)
        objXmlTextWriter.WriteEndElement()

        '=========================================================================================
        ' write RSS items
        '=========================================================================================
        Dim lstPhotos As ArrayList
        ' A user feed lists that user's photos in the module. Otherwise the newest photos are
        ' listed, capped by the RssMaxResults default setting.
        If intUserId > 0 Then
            lstPhotos = PhotoController.ListByUserId(intModuleId, intUserId, 0)
        Else
            lstPhotos = PhotoController.List(intModuleId, -1, Utility.SafeParse(Utility.GetUMGDefault("RssMaxResults")), "latest", 0)
        End If
        ' A Nothing list yields a channel with no items instead of failing.
        If Not lstPhotos Is Nothing Then
            For i As Integer = 0 To lstPhotos.Count - 1
                Dim objPhoto As PhotoInfo = DirectCast(lstPhotos(i), PhotoInfo)
                ' The album is fetched for every photo because the image path, the category and
                ' the thumbnail size all come from it.
                Dim objAlbumInfo As AlbumInfo = AlbumController.Get(objPhoto.AlbumId)

                ' Example: tab 5 with photo 12 in album 3 gives an absolute link to tab 5 carrying
                ' PhotoId=12&AlbumId=3.
                Dim strLink As String = GlbControlBase.GetAbsoluteUrl(DotNetNuke.Common.Globals.NavigateURL(intTabId, "", "PhotoId=" & objPhoto.ItemId.ToString() & "&AlbumId=" & objPhoto.AlbumId.ToString()), PortalSettings)
                Dim authorName As String = GetAuthor(objPhoto.CreatedByUser)
                Dim strDomain As String = GlbControlBase.GetDomain()
                Dim strTnSrc As String = "", strSrc As String = ""
                ' A thumbnail stored as a full URL is used as is, together with Src for the large
                ' image. Otherwise both are built under the album's folder in the portal home
                ' directory, with the thumbnail in its "thumbs" subfolder. For example, Src
                ' "a.jpg" gives domain + home + album path + "/thumbs/a.jpg" and domain + home +
                ' album path + "/a.jpg".
                If Utility.IsURL(objPhoto.TnSrc) Then
                    strTnSrc = objPhoto.TnSrc
                    strSrc = objPhoto.Src
                Else
                    Dim sPath As String = PortalSettings.HomeDirectory & objAlbumInfo.ServerPath_Left
                    strTnSrc = strDomain + sPath + "/thumbs/" & objPhoto.Src
                    strSrc = strDomain + sPath + "/" & objPhoto.Src
                End If
                objXmlTextWriter.WriteStartElement("item")
                objXmlTextWriter.WriteElementString("title", objPhoto.SafeTitle)
                ' The HTML is passed as text, so the writer escapes its angle brackets and feed
                ' readers receive it as encoded markup.
                objXmlTextWriter.WriteElementString("description", "<a href='" & strLink & "'><img src='" & strTnSrc & "' align='left' border=0></a>" & objPhoto.Description)
                objXmlTextWriter.WriteElementString("author", authorName)
                objXmlTextWriter.WriteElementString("link", strLink)
                objXmlTextWriter.WriteElementString("category", objAlbumInfo.Title)
                objXmlTextWriter.WriteElementString("guid", objPhoto.ItemId.ToString())
                objXmlTextWriter.WriteElementString("pubDate", objPhoto.CreatedDate.ToUniversalTime().ToString("R"))

                ' Add the thumbnails
                objXmlTextWriter.WriteStartElement("media:content")
                objXmlTextWriter.WriteAttributeString("url", strSrc)
                objXmlTextWriter.WriteEndElement()
                objXmlTextWriter.WriteStartElement("media:thumbnail")
                objXmlTextWriter.WriteAttributeString("url", strTnSrc)
                ' The size comes from the album's thumbnail settings, not from the image file
                ' itself.
                objXmlTextWriter.WriteAttributeString("width", objAlbumInfo.TnWidth.ToString())
                objXmlTextWriter.WriteAttributeString("height", objAlbumInfo.TnHeight.ToString())
                objXmlTextWriter.WriteEndElement()
                objXmlTextWriter.WriteEndElement()
            Next
        End If

        ' Closes channel and then rss, in that order.
        objXmlTextWriter.WriteEndElement()
        objXmlTextWriter.WriteEndElement()
        objXmlTextWriter.WriteEndDocument()
        objXmlTextWriter.Flush()
        objXmlTextWriter.Close()
        ' Ends the response so nothing from the page is appended after the XML.
        Response.End()
    End Sub

    ''' <summary>
    ''' Builds "email (display name)" for the given user in the current portal; this is the form
    ''' used for webMaster and for each item's author. An unknown user yields an empty string.
    ''' </summary>
    Private Function GetAuthor(ByVal userId As Integer) As String
        Dim objUser As New UserController
        Dim userInfo As UserInfo = objUser.GetUser(CurrentPortalSettings.PortalId, userId)
        If userInfo Is Nothing Then Return ""
        Return userInfo.Email & " (" & userInfo.DisplayName & ")"
    End Function

End Class
