' Supplies DotNetNuke search indexing and settings import and export for the publishing module's
' detail and list modules. ModuleDetailController.GetSearchItems chooses a global-settings key, a
' fallback tab name and a set of source-module IDs based on which detail module is being indexed.
' It then resolves the detail tab and, only when that detail module is found on the tab, builds
' one search item per qualifying article returned by ControllerArticle. Both classes implement
' IPortable the same way: ExportModule writes each module setting as a child element of a settings
' root, and ImportModule reads those child elements back into module settings by element name.
Imports RalroRio.DNN.Modules.Publishing.DAL

Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Services.Search
Imports DotNetNuke.Entities
Imports DotNetNuke.Entities.Users
Imports DotNetNuke.Entities.Portals
Imports DotNetNuke.Security.Roles
Imports DotNetNuke.Entities.Tabs

Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Xml

Public Class ModuleDetailController
    Implements Entities.Modules.ISearchable
    Implements Entities.Modules.IPortable

#Region " Optional Interfaces "
#Region " ISearchable "

    Public Function GetSearchItems(ByVal ModInfo As Entities.Modules.ModuleInfo) As Search.SearchItemInfoCollection Implements Entities.Modules.ISearchable.GetSearchItems
        Dim aModuleName As String = ModInfo.ModuleName
        Dim ArticleCtrl As New ControllerGlobalSettings
        Dim aSQLKey As String = ""
        Dim aSQLValue As String = ""
        ' Comma-separated IDs of the source list modules whose articles are indexed, for example
        ' "12,15" once the trailing comma is trimmed.
        Dim aRalroRioModuleIDs As String = ""
        Dim aTabToUseDefaultDetailSetting As String = ""
        Dim aItemKeyValues As String = ""
        Dim aRalroRioModuleCtrl As New Base.ControllerRalroRioModule
        ' Stays "-1" when no player setting exists, and that value then appears in every video
        ' GUID.
        Dim aVideoPlayerModuleID As String = "-1"

        ' Each branch sets three things: the settings key holding the detail tab, the tab name
        ' used as a fallback, and the list modules whose content is searched.
        If aModuleName = Common.ArticleDetailModuleName Then
            aSQLKey = Common.GlobalSettingsKeys.DefaultArticleDetailPage.ToString
            aTabToUseDefaultDetailSetting = Common.TabToPutArticleDetailsOn

            Dim aPCLMod As Base.InfoRalroRioModule
            'Add in the Articles and Stories Modules
            aPCLMod = aRalroRioModuleCtrl.GetRalroRioModuleByName(Base.ControllerRalroRioModule.RalroRioModuleNames.ArticleList.ToString, ModInfo.PortalID)
            ' A list module that does not exist in the portal is skipped, so only existing modules
            ' contribute IDs.
            If aPCLMod Is Nothing = False Then
                aRalroRioModuleIDs &= aPCLMod.RalroRioModuleID.ToString & ","
                aPCLMod = Nothing
            End If
            aPCLMod = aRalroRioModuleCtrl.GetRalroRioModuleByName(Base.ControllerRalroRioModule.RalroRioModuleNames.StoryList.ToString, ModInfo.PortalID)
            If aPCLMod Is Nothing = False Then
                aRalroRioModuleIDs &= aPCLMod.RalroRioModuleID.ToString & ","
                aPCLMod = Nothing
            End If
            aPCLMod = aRalroRioModuleCtrl.GetRalroRioModuleByName(Base.ControllerRalroRioModule.RalroRioModuleNames.FlashRotatorHTML.ToString, ModInfo.PortalID)
            If aPCLMod Is Nothing = False Then
                aRalroRioModuleIDs &= aPCLMod.RalroRioModuleID.ToString & ","
                aPCLMod = Nothing
            End If
            aPCLMod = aRalroRioModuleCtrl.GetRalroRioModuleByName(Base.ControllerRalroRioModule.RalroRioModuleNames.FlashRotatorFLASH.ToString, ModInfo.PortalID)
            If aPCLMod Is Nothing = False Then
                aRalroRioModuleIDs &= aPCLMod.RalroRioModuleID.ToString & ","
                aPCLMod = Nothing
            End If
            ' Removes the trailing comma, so "7,9," becomes "7,9". If no module was found, the
            ' string stays empty.
            aRalroRioModuleIDs = aRalroRioModuleIDs.Trim(","c)
        ElseIf aModuleName = Common.GalleryDetailModuleName Then
            aSQLKey = Common.GlobalSettingsKeys.DefaultGalleryDetailsPage.ToString
            aTabToUseDefaultDetailSetting = Common.TabToPutGalleryDetailsOn
            Dim aPCLMod As Base.InfoRalroRioModule
            aPCLMod = aRalroRioModuleCtrl.GetRalroRioModuleByName(Base.ControllerRalroRioModule.RalroRioModuleNames.GalleryList.ToString, ModInfo.PortalID)
            If aPCLMod Is Nothing = False Then
                aRalroRioModuleIDs &= aPCLMod.RalroRioModuleID.ToString & ","
                aPCLMod = Nothing
            End If
            aRalroRioModuleIDs = aRalroRioModuleIDs.Trim(","c)
        ElseIf aModuleName = Common.VideoDetailModuleName Then
            aSQLKey = Common.GlobalSettingsKeys.VideoPlayerPageID.ToString
            aTabToUseDefaultDetailSetting = Common.TabToPutVideoDetailsOn
            Dim aPlayerSetting As InfoGlobalSettings
            ' The setting name is looked up exactly as written here.
            aPlayerSetting = ArticleCtrl.GetGlobalSettingByNameDB(ModInfo.PortalID, "VideoPayerPageModuleID")
            If aPlayerSetting Is Nothing = False Then
                aVideoPlayerModuleID = aPlayerSetting.SettingValue
            End If
            Dim aPCLMod As Base.InfoRalroRioModule = Nothing
            aPCLMod = aRalroRioModuleCtrl.GetRalroRioModuleByName(Base.ControllerRalroRioModule.RalroRioModuleNames.VideoList.ToString, ModInfo.PortalID)
            If aPCLMod Is Nothing = False Then
                aRalroRioModuleIDs &= aPCLMod.RalroRioModuleID.ToString & ","
                aPCLMod = Nothing
            End If
            aPCLMod = aRalroRioModuleCtrl.GetRalroRioModuleByName(Base.ControllerRalroRioModule.RalroRioModuleNames.YouTube.ToString, ModInfo.PortalID)
            If aPCLMod Is Nothing = False Then
                aRalroRioModuleIDs &= aPCLMod.RalroRioModuleID.ToString & ","
                aPCLMod = Nothing
            End If
            aRalroRioModuleIDs = aRalroRioModuleIDs.Trim(","c)
        End If

        Dim ArticleDetailTabID As Integer = -1
        Dim UsedDefault As Boolean = False
        Dim aSetting As InfoGlobalSettings
        aItemKeyValues = ""
        aSetting = ArticleCtrl.GetGlobalSettingByNameDB(ModInfo.PortalID, aSQLKey)
        If aSetting Is Nothing = False Then
            aItemKeyValues = aSetting.SettingValue
        End If
        ' TryParse leaves 0 when the setting is missing or not numeric. For example, "" gives 0
        ' and triggers the fallback, while "57" gives tab 57.
        Integer.TryParse(aItemKeyValues, ArticleDetailTabID)
        If ArticleDetailTabID = -1 Or ArticleDetailTabID = 0 Then
            ArticleDetailTabID = Common.IsTabInSystem(aTabToUseDefaultDetailSetting, ModInfo.PortalID)
        End If

        Dim ModCtrl As New Entities.Modules.ModuleController

        ' Any exception from the tab check counts as the module not being present, so the method
        ' returns an empty collection.
        Try
            If Common.IsDesktopModuleOnTab(ModInfo.ModuleName, ArticleDetailTabID, True, ModInfo.PortalID, "") = True Then
                UsedDefault = True
            End If
        Catch exc As Exception
            UsedDefault = False
        End Try
        Dim SearchItemCollection As New SearchItemInfoCollection
        ' Items are only produced when the detail module exists on the resolved detail tab.
        If UsedDefault = True Then
            Dim ModConIns As New Entities.Modules.ModuleController
            Dim aModDic As Generic.Dictionary(Of Integer, Entities.Modules.ModuleInfo)
            aModDic = ModConIns.GetTabModules(ArticleDetailTabID)
            Dim aID As Integer = 0
            Dim aModInfo As Entities.Modules.ModuleInfo
            ' Takes the first module on the detail tab with the same module name. aID stays 0 if
            ' none matches, and that blocks the first branch below.
            For Each Mod1 As KeyValuePair(Of Integer, Entities.Modules.ModuleInfo) In aModDic
                aModInfo = Mod1.Value
                If aModInfo.TabID = ArticleDetailTabID And aModInfo.ModuleName = ModInfo.ModuleName Then
                    aID = aModInfo.ModuleID
                    Exit For
                End If
            Next
            Dim aList As List(Of InfoArticle)
            Dim artCtrl As New ControllerArticle

            ' Fetches articles limited to the collected module IDs and the current culture,
            ' ordered by Title ascending.
            aList = artCtrl.GetArticlesDNNSearch(ModInfo.PortalID, False, True, True, "Title", "ASC", -1, False, Common.GetCurrentCulture, aRalroRioModuleIDs)
            For Each aItem As InfoArticle In aList
                Dim SearchItem As New SearchItemInfo
                ' This branch covers the module on the resolved detail tab, for articles that have
                ' no detail tab of their own (DetailTabID 0 or less). Example: with detail tab 40,
                ' an article with DetailTabID 0 is indexed here when tab 40's module is indexed.
                ' An article with DetailTabID 55 is indexed only by the module on tab 55, through
                ' the other branch.
                If ArticleDetailTabID = ModInfo.TabID And aItem.DetailTabID <= 0 And aID > 0 Then
                    SearchItem.Author = aItem.CreatedByUserID

                    SearchItem.Content = aItem.Title & " " & aItem.SubTitle & " " & aItem.Description & " " & aItem.SearchKeyWords & " " & aItem.PostedArticleText
                    SearchItem.Description = aItem.Description
                    If aModuleName = Common.VideoDetailModuleName Then
                        ' The GUID holds the query string a search result links with. Video items
                        ' carry the article and player module IDs, and other items carry only
                        ' ArticleID.
                        SearchItem.GUID = "lvid=" & aItem.ArticleID.ToString & "&mvid=" & aVideoPlayerModuleID
                    Else
                        SearchItem.GUID = "ArticleID=" & aItem.ArticleID.ToString
                    End If

                    SearchItem.HitCount = aItem.NumberOfViews
                    ' Credits the item to the matching module found on the detail tab, which is
                    ' not necessarily the module being indexed.
                    SearchItem.ModuleId = aID
                    SearchItem.PubDate = aItem.LastModifiedDate
                    ' The article ID serves as both item ID and search key, so each article maps
                    ' to one item per indexed module.
                    SearchItem.SearchItemId = aItem.ArticleID
                    SearchItem.SearchKey = aItem.ArticleID.ToString
                    SearchItem.Title = aItem.Title

                    SearchItemCollection.Add(SearchItem)

                ElseIf aItem.DetailTabID = ModInfo.TabID Then

                    ' Reached when the article names this module's own tab as its detail tab,
                    ' whether or not that tab is the default detail tab.
                    SearchItem.Author = aItem.CreatedByUserID

                    SearchItem.Content = aItem.Title & " " & aItem.SubTitle & " " & aItem.Description & " " & aItem.SearchKeyWords & " " & aItem.PostedArticleText
                    SearchItem.Description = aItem.Description
                    If aModuleName = Common.VideoDetailModuleName Then
                        SearchItem.GUID = "lvid=" & aItem.ArticleID.ToString & "&mvid=" & aVideoPlayerModuleID
                    Else
                        SearchItem.GUID = "ArticleID=" & aItem.ArticleID.ToString
                    End If
                    SearchItem.HitCount = aItem.NumberOfViews
                    ' Unlike the first branch, the item is credited to the module being indexed.
                    SearchItem.ModuleId = ModInfo.ModuleID
                    SearchItem.PubDate = aItem.LastModifiedDate
                    SearchItem.SearchItemId = aItem.ArticleID
                    SearchItem.SearchKey = aItem.ArticleID.ToString
                    SearchItem.Title = aItem.Title

                    SearchItemCollection.Add(SearchItem)
                End If

            Next

        End If
        Return SearchItemCollection

    End Function

#End Region
#Region " IPortable "

    Public Sub ImportModule(ByVal ModuleID As Integer, ByVal Content As String, ByVal Version As String, ByVal userID As Integer) Implements Entities.Modules.IPortable.ImportModule
        Dim objModuleController As New Entities.Modules.ModuleController
        ' Pulls the settings element out of the exported content. Its child elements are the
        ' settings written by ExportModule.
        Dim xmlSettings As XmlNode = DotNetNuke.Common.Globals.GetContent(Content, "settings")

        Dim objNodeList As XmlNodeList = xmlSettings.ChildNodes
        Dim SettingName As String
        Dim node As XmlNode
        ' Each child element's name becomes the setting name and its inner text becomes the value,
        ' so XML entities escaped on export come back as plain text.
        For Each node In objNodeList
            SettingName = node.Name.ToString.Trim
            objModuleController.UpdateModuleSetting(ModuleID, SettingName, node.InnerText)
        Next
    End Sub

    Public Function ExportModule(ByVal ModuleID As Integer) As String Implements Entities.Modules.IPortable.ExportModule
        Dim sXML As String = ""
        Dim objModuleController As New Entities.Modules.ModuleController
        ' Hashtable enumeration has no defined order, so the element order in the export can vary
        ' between calls.
        Dim objModuleSettings As Hashtable = objModuleController.GetModuleSettings(ModuleID)
        Dim objKey As DictionaryEntry
        ' Keys are trimmed and used directly as element names, while values are escaped with
        ' SecurityElement.Escape. This is the exact shape ImportModule parses.
        sXML += "<settings>"
        For Each objKey In objModuleSettings
            'foreach key we write two xml nodes, one for the key itself and one
            'for the value.  

            'key xml node
            sXML += "<" & objKey.Key.ToString.Trim & ">"

            'value xml node
            sXML += System.Security.SecurityElement.Escape(objKey.Value.ToString)

            'closing of the key
            sXML += "</" & objKey.Key.ToString.Trim & ">"
        Next
        ' With no settings, the result is just an empty settings element, and importing it adds
        ' nothing.
        sXML += "</settings>"
        Return sXML
    End Function

#End Region
#End Region


End Class
''' <summary>
''' Handles import and export for the list modules. The logic matches ModuleDetailController, but
''' this class does not take part in search indexing.
''' </summary>
Public Class ModuleListController
    Implements Entities.Modules.IPortable

#Region " Optional Interfaces "

#Region " IPortable "

    ''' <summary>
    ''' Writes each child element of the settings node to the given module as a setting, using the
    ''' element name as the key.
    ''' </summary>
    Public Sub ImportModule(ByVal ModuleID As Integer, ByVal Content As String, ByVal Version As String, ByVal userID As Integer) Implements Entities.Modules.IPortable.ImportModule
        Dim objModuleController As New Entities.Modules.ModuleController
        Dim xmlSettings As XmlNode = DotNetNuke.Common.Globals.GetContent(Content, "settings")

        Dim objNodeList As XmlNodeList = xmlSettings.ChildNodes
        Dim SettingName As String
        Dim node As XmlNode
        For Each node In objNodeList
            SettingName = node.Name.ToString.Trim
            objModuleController.UpdateModuleSetting(ModuleID, SettingName, node.InnerText)
        Next
    End Sub

    ''' <summary>
    ''' Serialises all of the module's settings into the same settings XML that ImportModule reads
    ''' back.
    ''' </summary>
    Public Function ExportModule(ByVal ModuleID As Integer) As String Implements Entities.Modules.IPortable.ExportModule
        Dim sXML As String = ""
        Dim objModuleController As New Entities.Modules.ModuleController
        Dim objModuleSettings As Hashtable = objModuleController.GetModuleSettings(ModuleID)
        Dim objKey As DictionaryEntry
        sXML += "<settings>"
        For Each objKey In objModuleSettings
            'foreach key we write two xml nodes, one for the key itself and one
            'for the value.  

            'key xml node
            sXML += "<" & objKey.Key.ToString.Trim & ">"

            'value xml node
            sXML += System.Security.SecurityElement.Escape(objKey.Value.ToString)

            'closing of the key
            sXML += "</" & objKey.Key.ToString.Trim & ">"
        Next
        sXML += "</settings>"
        Return sXML
    End Function

#End Region

#End Region


End Class
