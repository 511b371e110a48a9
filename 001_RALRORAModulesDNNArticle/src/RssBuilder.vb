' Builds an RSS 2.0 feed as a string for a list of articles. The constructor reads the module
' settings once and settles every channel and item field, falling back to portal values or token
' templates when a setting is empty. BuildRSS then writes the channel header and calls BuildItem
' for each article. BuildItem expands the item templates with TokenProcessor and gets the article
' link through the overridable GetViewURL. All elements go through WriteElement, and text values
' are escaped by CleanXmlString. BuildRSS and BuildItem always read HttpContext.Current, and the
' constructor does too when some settings are empty, so the class needs a live request.
Imports System.Web
Imports System.Web.HttpContext
Imports System.Text
Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities.Users
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Entities.Tabs
Imports DotNetNuke.Entities.Portals
Public Class RssBuilder

    ''' <summary>
    ''' Module settings, kept because TokenProcessor receives them again for every item.
    ''' </summary>
    Private Settings As Hashtable
    Private Portal As PortalInfo
    Private ChannelTitle As String
    Private ChannelDescription As String
    Private ChannelLink As String
    Private ChannelCopyright As String
    Private ChannelWebMaster As String
    Private ItemTitle As String
    Private ItemDescription As String
    Private ItemCreator As String
    Private PublishDate As String
    ''' <summary>
    ''' Tab used to build item links; Null.NullInteger when the module has no ViewTab setting.
    ''' </summary>
    Private ViewTab As Integer
    Private PortalSettings As PortalSettings

    Public Sub New(ByVal ModuleID As Integer, ByVal PortalSettings As PortalSettings)
        Settings = New ModuleController().GetModuleSettings(ModuleID)
        Me.PortalSettings = PortalSettings
        ' In VB a missing key casts to Nothing, and Nothing <> "" is False, so a missing setting
        ' and an empty one both take the fallback.
        If CType(Settings.Item("RssChannelTitle"), String) <> "" Then
            ChannelTitle = CType(Settings.Item("RssChannelTitle"), String)
        Else
            ChannelTitle = PortalSettings.PortalName
        End If
        If CType(Settings.Item("RssChannelDescription"), String) <> "" Then
            ChannelDescription = CType(Settings.Item("RssChannelDescription"), String)
        Else
            ChannelDescription = PortalSettings.PortalName
        End If
        If CType(Settings.Item("RssChannelLink"), String) <> "" Then
            ChannelLink = CType(Settings.Item("RssChannelLink"), String)
        Else
            ' With no configured link, the channel link is the current request's domain with a
            ' scheme added.
            Dim objHttpContext As System.Web.HttpContext = System.Web.HttpContext.Current
            ChannelLink = Globals.AddHTTP(Globals.GetDomainName(objHttpContext.Request))
        End If
        If CType(Settings.Item("RssChannelCopyright"), String) <> "" Then
            ChannelCopyright = CType(Settings.Item("RssChannelCopyright"), String)
        Else
            ChannelCopyright = PortalSettings.FooterText
        End If
        If CType(Settings.Item("RssChannelwebmaster"), String) <> "" Then
            ChannelWebMaster = CType(Settings.Item("RssChannelwebmaster"), String)
        Else
            ChannelWebMaster = PortalSettings.Email
        End If
        If CType(Settings.Item("RssItemTitle"), String) <> "" Then
            ItemTitle = CType(Settings.Item("RssItemTitle"), String)
        Else
            ' Item defaults are token templates, not text; BuildItem expands them separately for
            ' each article.
            ItemTitle = "[TITLE]"
        End If
        If CType(Settings.Item("RssItemDescription"), String) <> "" Then
            ItemDescription = CType(Settings.Item("RssItemDescription"), String)
        Else
            ' An empty description setting falls back to a template that pubModule.GetTemplate
            ' loads using the RSS template settings and the DNNArticle Templates folder.
            ItemDescription = pubModule.GetTemplate(Settings, "RSSTemplateTypeSetting", "RSSTemplateFileSetting", "RSSTemplate", "[DESCRIPTION]", "~/DesktopModules/DNNArticle/Templates/", System.Web.HttpContext.Current.Server)
        End If
        If CType(Settings.Item("RssItemCreator"), String) <> "" Then
            ItemCreator = CType(Settings.Item("RssItemCreator"), String)
        Else
            ItemCreator = "[CREATEDBYUSERNAME]"
        End If
        If Settings.Item("ViewTab") IsNot Nothing AndAlso CType(Settings.Item("ViewTab"), String) <> "" Then
            ' The value is converted with CType, so a stored value that is not numeric raises an
            ' InvalidCastException here.
            ViewTab = CType(Settings.Item("ViewTab"), Integer)
        Else
            ViewTab = Null.NullInteger
        End If
        ' Unlike the other settings, only a missing key gets the default. A stored empty string is
        ' kept, and BuildItem then leaves out pubDate.
        If Settings.Item("RSSPublishDate") IsNot Nothing Then
            PublishDate = CType(Settings.Item("RSSPublishDate"), String)
        Else
            PublishDate = "[PUBLISHDATE:r]"
        End If
    End Sub

    Public Function BuildRSS(ByVal lst As List(Of DNNArticleInfo)) As String
        Dim sb As New StringBuilder(1024)

        sb.Append("<?xml version=""1.0"" ?>" + vbCrLf)
        sb.Append("<rss version=""2.0""")
        sb.Append(" xmlns:atom=""http://www.w3.org/2005/Atom"" xmlns:dc=""http://purl.org/dc/elements/1.1/"">" + vbCrLf)

        sb.Append(WriteElement("channel", 1))
        ' The self link repeats the URL of the current request, escaped. It is appended without
        ' WriteElement, so it gets no line break or indentation.
        sb.Append("<atom:link href=""" & CleanXmlString(System.Web.HttpContext.Current.Request.Url.AbsoluteUri) & """ rel=""self"" type=""application/rss+xml"" />")
        sb.Append(WriteElement("title", ChannelTitle, 2))
        sb.Append(WriteElement("link", ChannelLink, 2))
        sb.Append(WriteElement("description", ChannelDescription, 2))
        sb.Append(WriteElement("language", PortalSettings.DefaultLanguage, 2))
        sb.Append(WriteElement("copyright", ChannelCopyright, 2))
        sb.Append(WriteElement("webMaster", ChannelWebMaster, 2))

        ' An empty list still produces a valid channel with no items.
        For Each objResult As DNNArticleInfo In lst
            sb.Append(BuildItem(ViewTab, objResult, 2))
        Next
        ' The one-argument WriteElement writes only an opening bracket form, so passing "/channel"
        ' gives the closing tag "</channel>".
        sb.Append(WriteElement("/channel", 1))
        sb.Append("</rss>")
        Return sb.ToString

    End Function

    Private Function BuildItem(ByVal viewtabid As Integer, ByVal objResult As DNNArticleInfo, ByVal Indent As Integer) As String
        Dim tk As New TokenProcessor
        Dim sb As New StringBuilder(1024)

        Dim ArticleURL As String = GetViewURL(objResult, viewtabid)
        ' A link that does not contain the request host is treated as relative and prefixed with
        ' the host, for example "/Article.aspx" becomes the host URL followed by "/Article.aspx".
        If ArticleURL.IndexOf(System.Web.HttpContext.Current.Request.Url.Host) = -1 Then
            ArticleURL = Globals.AddHTTP(System.Web.HttpContext.Current.Request.Url.Host) & ArticleURL
        End If
        sb.Append(WriteElement("item", Indent))
        ' Token output is HTML-decoded first because WriteElement escapes again: "&amp;" is
        ' decoded to "&" and written once as "&amp;", not "&amp;amp;".
        sb.Append(WriteElement("title", System.Web.HttpUtility.HtmlDecode(tk.ProcessTokens(objResult, Me.ItemTitle, -1, Settings, PortalSettings.HomeDirectory, -1, True, "dd/MM/yyyy")), Indent + 1))
        ' guid and link both carry the same article URL.
        sb.Append(WriteElement("guid", ArticleURL, Indent + 1))


        sb.Append(WriteElement("description", System.Web.HttpUtility.HtmlDecode(tk.ProcessTokens(objResult, Me.ItemDescription, -1, Settings, PortalSettings.HomeDirectory, -1, True, "dd/MM/yyyy")), Indent + 1))
        sb.Append(WriteElement("link", (ArticleURL), Indent + 1))
        sb.Append(WriteElement("dc:creator", System.Web.HttpUtility.HtmlDecode(tk.ProcessTokens(objResult, Me.ItemCreator, -1, Settings, PortalSettings.HomeDirectory, -1, True, "dd/MM/yyyy")), Indent + 1))

        If PublishDate <> "" Then
            ' pubDate is the only token output that is not HTML-decoded before it is written.
            sb.Append(WriteElement("pubDate", (tk.ProcessTokens(objResult, Me.PublishDate, -1, Settings, PortalSettings.HomeDirectory, -1, True, "dd/MM/yyyy")), Indent + 1))
        End If
        sb.Append(WriteElement("/item", Indent))
        Return sb.ToString

    End Function
    ''' <summary>
    ''' BuildItem gets links only through this method, so a subclass can change every item link by
    ''' overriding it.
    ''' </summary>
    Protected Overridable Function GetViewURL(ByVal obj As DNNArticleInfo, ByVal viewtabid As Integer) As String
        Dim value As String = TokenProcessor.GetViewURL(obj, viewtabid)

        Return value

    End Function

    Private Function WriteElement(ByVal Element As String, ByVal Indent As Integer) As String
        Dim IntialSize As Integer = Element.Trim.Length + 20
        Dim sb As New StringBuilder(IntialSize)
        ' vbCrLf is two characters, and padding it to Indent + 2 adds Indent tabs, so an Indent of
        ' 2 gives a CRLF followed by two tabs.
        sb.Append(vbCrLf.PadRight(Indent + 2, ControlChars.Tab))
        sb.Append("<").Append(Element).Append(">")
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Writes a complete element with its escaped value. ElementValue must not be Nothing, because
    ''' .Trim is called on it to size the buffer.
    ''' </summary>
    Private Function WriteElement(ByVal Element As String, ByVal ElementValue As String, ByVal Indent As Integer) As String
        Dim IntialSize As Integer = Element.Trim.Length + ElementValue.Trim.Length + 20
        Dim sb As New StringBuilder(IntialSize)
        sb.Append(vbCrLf.PadRight(Indent + 2, ControlChars.Tab))
        sb.Append("<").Append(Element).Append(">")
        sb.Append(CleanXmlString(ElementValue))
        sb.Append("</").Append(Element).Append(">")
        Return sb.ToString
    End Function

    Private Function CleanXmlString(ByVal XmlString As String) As String
        ' "&" is replaced first so the "&" inside the "&lt;" and "&gt;" added later is not escaped
        ' again. For example, "a<b&c" becomes "a&lt;b&amp;c". Only these three characters are
        ' replaced.
        XmlString = Replace(XmlString, "&", "&amp;")
        XmlString = Replace(XmlString, "<", "&lt;")
        XmlString = Replace(XmlString, ">", "&gt;")
        Return XmlString
    End Function

End Class
