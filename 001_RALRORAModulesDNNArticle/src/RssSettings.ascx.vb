' Edits the RSS channel and item settings of a module. Page_Load fills every caption and help text
' from this control's resource file. GetData copies a settings Hashtable into the text boxes,
' falling back to portal values or bracketed token text when a key is empty. SaveData writes each
' box back as a module setting under the same key GetData reads, so the host must call GetData
' before showing the form and SaveData with the target module id.
Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Services.Cache
Imports DotNetNuke.Services.Localization
Imports System.Web

Partial Public Class RssSettings
    Inherits DotNetNuke.Framework.UserControlBase
    ''' <summary>
    ''' GetResourceFile resolves resources from this name relative to the control, so renaming the
    ''' .ascx means changing this string.
    ''' </summary>
    Private Myfilename As String = "RssSettings.ascx"
#Region " Event Handlers "
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Every label follows the key pattern "<control>.Text" for its caption and
        ' "<control>.Help" for its tooltip text.
        dshRssSettings.Text = Localization.GetString("dshRssSettings.Text", Localization.GetResourceFile(Me, Myfilename))
        dshChannelSettings.Text = Localization.GetString("dshChannelSettings.Text", Localization.GetResourceFile(Me, Myfilename))
        dshItemSettings.Text = Localization.GetString("dshItemSettings.Text", Localization.GetResourceFile(Me, Myfilename))

        lbChannelTitle.Text = Localization.GetString("lbChannelTitle.Text", Localization.GetResourceFile(Me, Myfilename))
        lbChannelTitle.HelpText = Localization.GetString("lbChannelTitle.Help", Localization.GetResourceFile(Me, Myfilename))
        lbChannelDescription.Text = Localization.GetString("lbChannelDescription.Text", Localization.GetResourceFile(Me, Myfilename))
        lbChannelDescription.HelpText = Localization.GetString("lbChannelDescription.Help", Localization.GetResourceFile(Me, Myfilename))
        lbChannelLink.Text = Localization.GetString("lbChannelLink.Text", Localization.GetResourceFile(Me, Myfilename))
        lbChannelLink.HelpText = Localization.GetString("lbChannelLink.Help", Localization.GetResourceFile(Me, Myfilename))
        lbChannelCopyright.Text = Localization.GetString("lbChannelCopyright.Text", Localization.GetResourceFile(Me, Myfilename))
        lbChannelCopyright.HelpText = Localization.GetString("lbChannelCopyright.Help", Localization.GetResourceFile(Me, Myfilename))
        lbChannelWebMaster.Text = Localization.GetString("lbChannelWebMaster.Text", Localization.GetResourceFile(Me, Myfilename))
        lbChannelWebMaster.HelpText = Localization.GetString("lbChannelWebMaster.Help", Localization.GetResourceFile(Me, Myfilename))

        lbItemTitle.Text = Localization.GetString("lbItemTitle.Text", Localization.GetResourceFile(Me, Myfilename))
        lbItemTitle.HelpText = Localization.GetString("lbItemTitle.Help", Localization.GetResourceFile(Me, Myfilename))
        lbItemDescription.Text = Localization.GetString("lbItemDescription.Text", Localization.GetResourceFile(Me, Myfilename))
        lbItemDescription.HelpText = Localization.GetString("lbItemDescription.Help", Localization.GetResourceFile(Me, Myfilename))
        lbItemCreator.Text = Localization.GetString("lbItemCreator.Text", Localization.GetResourceFile(Me, Myfilename))
        lbItemCreator.HelpText = Localization.GetString("lbItemCreator.Help", Localization.GetResourceFile(Me, Myfilename))
        lblPublishDate.Text = Localization.GetString("lblPublishDate.Text", Localization.GetResourceFile(Me, Myfilename))
        lblPublishDate.HelpText = Localization.GetString("lblPublishDate.Help", Localization.GetResourceFile(Me, Myfilename))
        lbShowArticleNumber.Text = Localization.GetString("lbShowArticleNumber.Text", Localization.GetResourceFile(Me, Myfilename))
        lbShowArticleNumber.HelpText = Localization.GetString("lbShowArticleNumber.Help", Localization.GetResourceFile(Me, Myfilename))

    End Sub
#End Region
#Region " Methods "


    ''' <summary>
    ''' CStr of a missing key gives "", so absent and empty values both take the fallback in each
    ''' branch below.
    ''' </summary>
    Public Sub GetData(ByVal Settings As Hashtable)
        If CStr(Settings("RssChannelTitle")) <> "" Then
            txtChannelTitle.Text = Settings("RssChannelTitle")
        Else
            txtChannelTitle.Text = PortalSettings.PortalName
        End If
        If CStr(Settings("RssChannelDescription")) <> "" Then
            txtChannelDescription.Text = Settings("RssChannelDescription")
        Else
            txtChannelDescription.Text = PortalSettings.PortalName
        End If
        If CStr(Settings("RssChannelLink")) <> "" Then
            txtChannelLink.Text = Settings("RssChannelLink")
        Else
            ' With no saved link, the default is the current request's domain with an http prefix
            ' added by AddHTTP.
            txtChannelLink.Text = Common.Globals.AddHTTP(Common.Globals.GetDomainName(HttpContext.Current.Request))
        End If
        If CStr(Settings("RssChannelCopyright")) <> "" Then
            txtChannelCopyright.Text = Settings("RssChannelCopyright")
        Else
            txtChannelCopyright.Text = PortalSettings.FooterText
        End If
        If CStr(Settings("RssChannelwebmaster")) <> "" Then
            txtlbChannelWebMaster.Text = Settings("RssChannelwebmaster")
        Else
            txtlbChannelWebMaster.Text = PortalSettings.Email
        End If

        If CStr(Settings("RssItemTitle")) <> "" Then
            txtItemTitle.Text = Settings("RssItemTitle")
        Else
            ' Defaults are literal token strings, shown in the box and stored as typed once
            ' SaveData runs.
            txtItemTitle.Text = "[TITLE]"
        End If
        If CStr(Settings("RssItemDescription")) <> "" Then
            txtItemDescription.Text = Settings("RssItemDescription")
        Else
            ' The description default comes from pubModule.GetTemplate, using the RSS template
            ' type and file setting keys, "[DESCRIPTION:500]" and the templates folder, and Server
            ' is passed along.
            txtItemDescription.Text = pubModule.GetTemplate(Settings, "RSSTemplateTypeSetting", "RSSTemplateFileSetting", "RSSTemplate", "[DESCRIPTION:500]", "~/DesktopModules/DNNArticle/Templates/", Server)
        End If
        If CStr(Settings("RssItemCreator")) <> "" Then
            txtItemCreator.Text = Settings("RssItemCreator")
        Else
            txtItemCreator.Text = "[CREATEDBYUSERNAME]"
        End If
        ' Unlike the fields above, this checks only for Nothing. A publish date saved as empty
        ' therefore stays empty instead of reverting to "[PUBLISHDATE:r]".
        If Not Settings("RSSPublishDate") Is Nothing Then
            txtPublishDate.Text = Settings("RSSPublishDate")
        Else
            txtPublishDate.Text = "[PUBLISHDATE:r]"
        End If
        ' The display number has no fallback and is copied as stored.
        txtShowArticleNumber.Text = Settings("RssDisplayNumber")
    End Sub
    ''' <summary>
    ''' Every box is written whether or not it changed, and values go in as raw text, so the display
    ''' number is not checked to be numeric.
    ''' </summary>
    Public Sub SaveData(ByVal moduleid As Integer)
        Dim objModules As New DotNetNuke.Entities.Modules.ModuleController

        objModules.UpdateModuleSetting(moduleid, "RssChannelLink", txtChannelLink.Text)
        objModules.UpdateModuleSetting(moduleid, "RssChannelCopyright", txtChannelCopyright.Text)
        objModules.UpdateModuleSetting(moduleid, "RssChannelDescription", txtChannelDescription.Text)
        objModules.UpdateModuleSetting(moduleid, "RssChannelTitle", txtChannelTitle.Text)
        ' The key spelling "RssChannelwebmaster" must match the one GetData reads, or the saved
        ' value will not reload.
        objModules.UpdateModuleSetting(moduleid, "RssChannelwebmaster", txtlbChannelWebMaster.Text)
        objModules.UpdateModuleSetting(moduleid, "RssItemCreator", txtItemCreator.Text)
        objModules.UpdateModuleSetting(moduleid, "RssItemDescription", txtItemDescription.Text)
        objModules.UpdateModuleSetting(moduleid, "RssItemTitle", txtItemTitle.Text)
        ' "RSSPublishDate" is stored even when empty, and GetData then keeps that empty value
        ' because it tests only for a missing key.
        objModules.UpdateModuleSetting(moduleid, "RSSPublishDate", txtPublishDate.Text)
        objModules.UpdateModuleSetting(moduleid, "RssDisplayNumber", txtShowArticleNumber.Text)
    End Sub
#End Region
End Class
