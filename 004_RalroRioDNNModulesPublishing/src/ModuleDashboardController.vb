' Installs and configures the publishing modules for a portal. It registers the module family and
' a not-found message in the module's own data layer, creates an Admin dashboard page and hidden
' demo pages with modules placed on them, and registers a recurring scheduled job. The
' page-building methods all go through AddModuleToTab, which places a module and then passes its
' settings to AddModuleSettings. They also go through AddGlobalSettingsToDB, which stores page and
' module IDs only when no value is stored yet. Each page is created only when no page of that name
' exists, and the follow-up steps run only for a page created in the same call. Progress and
' failures are recorded as properties on the caller's LogInfo rather than returned.
Imports System.Reflection
Imports System.Collections.Generic

Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Security
Imports DotNetNuke.Security.Permissions
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Log
Imports DotNetNuke.Services.Log.EventLog
Imports DotNetNuke.Services.Scheduling
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Entities.Users
Imports DotNetNuke.Entities.Portals
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Entities.Modules.Subscriptions
Imports DotNetNuke.Entities.Tabs
Imports DotNetNuke.Framework

Imports DotNetNuke.Entities.Controllers
Imports DotNetNuke.Entities.Modules.Definitions

Public Class ModuleDashboardController

    ''' <summary>
    ''' Registers every module name of the family for the portal, then writes the record of the one
    ''' being installed a second time. The returned string is never assigned, so callers always get
    ''' an empty string.
    ''' </summary>
    Shared Function CreateRalroRioModulesAndContentTypes(ByVal portalId As Integer, ByVal currentlyInstallingModule As String) As String
        Dim m As String = String.Empty
        Dim oControllerContentType As New DAL.ControllerContentType()
        Dim oControllerRalroRioModule As New Base.ControllerRalroRioModule()
        ' Only the keys of this dictionary are used; each list value stays Nothing.
        Dim dictRalroRioModules As New System.Collections.Generic.Dictionary(Of String, System.Collections.Generic.List(Of String))
        ' Stays 0 if currentlyInstallingModule equals none of the keys, and the update further
        ' down then carries ID 0.
        Dim currentlyInstallingModuleID As Integer = 0
        dictRalroRioModules.Add("RalroRioPublish", Nothing)
        dictRalroRioModules.Add("RalroRioEvents", Nothing)
        dictRalroRioModules.Add("RalroRioLocations", Nothing)
        dictRalroRioModules.Add("RalroRioGallery", Nothing)
        dictRalroRioModules.Add("RalroRioContacts", Nothing)
        dictRalroRioModules.Add("RalroRioVideo", Nothing)
        dictRalroRioModules.Add("RalroRioUniversalVideo", Nothing)
        dictRalroRioModules.Add("RalroRioUniversalDocument", Nothing)
        dictRalroRioModules.Add("RalroRioUniversalAudio", Nothing)
        dictRalroRioModules.Add("RalroRioSlideshow", Nothing)
        '0) Update/Add not found record for ControllerNotFoundMessage
        Dim objNotFoundMessage As New DAL.ControllerNotFoundMessage()
        Dim objInfoNotFoundMessage As New DAL.InfoNotFoundMessage()
        ' Any exception from building or saving the not-found record is swallowed, including the
        ' lookup of the portal's default language, so module registration below still runs.
        Try
            objInfoNotFoundMessage.PortalID = portalId
            objInfoNotFoundMessage.Locale = PortalController.GetCurrentPortalSettings.DefaultLanguage
            objInfoNotFoundMessage.Title = "Information Requested is Not Found"
            objInfoNotFoundMessage.Description = "Information Requested is Not Found"
            objNotFoundMessage.UpdateNotFoundMessage(objInfoNotFoundMessage)
        Catch ex As Exception
        End Try

        '1) Add records for each module 
        For Each RalroRioModuleItem As System.Collections.Generic.KeyValuePair(Of String, System.Collections.Generic.List(Of String)) In dictRalroRioModules
            Dim objInfoRalroRioModule As New Base.InfoRalroRioModule()
            objInfoRalroRioModule.IsInstalled = True
            objInfoRalroRioModule.IsLicensed = False
            objInfoRalroRioModule.RalroRioModuleName = RalroRioModuleItem.Key
            objInfoRalroRioModule.PortalID = portalId
            ' Each name is added with IsInstalled True and IsLicensed False. The returned ID is
            ' kept only for the key equal to currentlyInstallingModule; for example, installing
            ' "RalroRioGallery" keeps the ID returned for that entry and ignores the other nine.
            Dim moduleID As Integer = oControllerRalroRioModule.AddRalroRioModule(objInfoRalroRioModule)
            If currentlyInstallingModule = RalroRioModuleItem.Key Then
                currentlyInstallingModuleID = moduleID
            End If
        Next

        ' A second write for the module being installed, using the ID captured in the loop, so
        ' that record is updated after all names have been added.
        Dim objInfoRalroRioModuleCurrent As New Base.InfoRalroRioModule()
        objInfoRalroRioModuleCurrent.IsInstalled = True
        objInfoRalroRioModuleCurrent.IsLicensed = False
        objInfoRalroRioModuleCurrent.RalroRioModuleName = currentlyInstallingModule
        objInfoRalroRioModuleCurrent.PortalID = portalId
        objInfoRalroRioModuleCurrent.RalroRioModuleID = currentlyInstallingModuleID
        oControllerRalroRioModule.UpdateRalroRioModule(objInfoRalroRioModuleCurrent)


        Return m
    End Function

    '**********************************************************************************
    '*
    '* Name:     CreateDashboardInAdmin
    '*
    '* Purpose:  Create the Admin Tab in a RalroRio dashboard.
    '*           
    '* Inputs:   portalId - ID of the portal
    '*           DashboardTabName - Name of the tab that will 
    '*           contain the module
    '*           DashboardModuleName - Name of the desktop module
    '*           DashboardModuleDefinitionName - Name of the module definition to add
    '*           DashboardTabSmallIcon - Small Icon for the tab
    '*           DashboardTabLargeIcon - Large Icon for the tab
    '*           oLogInfo - Logging object.
    '*           dnnVersion - Major version of the platform
    '*
    '* Outputs:  String of messages (if any).
    '*
    '**********************************************************************************
    Public Shared Function CreateDashboardInAdmin(ByVal portalId As Integer, ByVal DashboardTabName As String, ByVal DashboardModuleName As String, ByVal DashboardModuleDefinitionName As String, ByVal DashboardTabSmallIcon As String, ByVal DashboardTabLargeIcon As String, ByVal oLogInfo As LogInfo, ByVal dnnVersion As Integer) As String

        ' s is never assigned below, so the function returns an empty string; outcomes are
        ' reported only through oLogInfo.
        Dim s As String = String.Empty                 ' Return string
        Dim numModules As Integer = 0                  ' Number of modules on the new tab
        Dim newDashboardTabId As Integer = 0           ' ID of the new tab

        Dim dmc As New DesktopModuleController()
        Dim desktopModuleInfo As DesktopModuleInfo = dmc.GetDesktopModuleByModuleName(DashboardModuleName)

        ' Nothing is created unless both the desktop module and its named definition exist, and
        ' neither missing case is logged.
        If desktopModuleInfo IsNot Nothing Then
            Dim moduleDefCtrl As New ModuleDefinitionController
            Dim objModuleDef As ModuleDefinitionInfo = moduleDefCtrl.GetModuleDefinitionByName(desktopModuleInfo.DesktopModuleID, DashboardModuleDefinitionName)

            If objModuleDef IsNot Nothing Then

                Dim objModuleController As New ModuleController
                Dim objModule As ModuleInfo = objModuleController.GetModuleByDefinition(portalId, DashboardModuleDefinitionName)
                If True Then


                    ' ******************************************
                    ' * Step 1: Create the module
                    ' ******************************************
                    Dim newModule As New ModuleInfo()

                    ' The module object is filled in here but saved only after the page exists,
                    ' since its TabID comes from the new page's ID further down.
                    newModule.ModuleDefID = objModuleDef.ModuleDefID
                    newModule.ModuleTitle = DashboardModuleDefinitionName
                    newModule.AllTabs = False
                    newModule.IsDeleted = False
                    newModule.InheritViewPermissions = True
                    newModule.PortalID = portalId
                    ' ******************************************
                    ' * Step 2: Create the page on which the module will reside
                    ' *         in case it doesn't already exist
                    ' ******************************************

                    Dim tabController As New TabController()
                    Dim adminTab As TabInfo

                    ' The dashboard page goes under the portal page named exactly "Admin"; if
                    ' there is none, no page or module is created.
                    adminTab = tabController.GetTabByName("Admin", portalId)

                    If adminTab IsNot Nothing Then
                        ' This will return an ArrayList of all tabs that are not deleted with parentID = adminTab.TabID
                        Dim allTabsInAdminList As ArrayList = tabController.GetTabsByParentId(adminTab.TabID, portalId)

                        'Now find the highest order number
                        Dim maxOrderNumber As Integer = 0

                        Dim adminSubTabInfo As TabInfo
                        ' Finds the highest TabOrder among the Admin children. With children
                        ' ordered 1, 3 and 7 the result is 7, and with no children it stays 0.
                        For Each adminSubTabInfo In allTabsInAdminList
                            If adminSubTabInfo.TabOrder > maxOrderNumber Then
                                maxOrderNumber = adminSubTabInfo.TabOrder
                            End If
                        Next adminSubTabInfo


                        ' The lookup is limited to children of Admin, so a page of the same name
                        ' elsewhere does not block creation. If the page already exists under
                        ' Admin, nothing further happens: no module, permissions or log entry are
                        ' added.
                        Dim tabInformation As TabInfo = tabController.GetTabByName(DashboardTabName, portalId, adminTab.TabID)

                        If tabInformation Is Nothing Then

                            ' The page doesn't exist - create it
                            Dim newDashboardTab As New TabInfo()
                            ' With the example above the new page gets order 8, placing it after
                            ' every existing Admin child; with no children it gets 1.
                            newDashboardTab.TabOrder = maxOrderNumber + 1      ' Call it the next possible Admin Child page 
                            newDashboardTab.PortalID = portalId
                            newDashboardTab.TabName = DashboardTabName        ' Assign the name to the tab
                            newDashboardTab.IsVisible = True
                            newDashboardTab.ParentId = adminTab.TabID
                            newDashboardTab.Level = 1
                            newDashboardTab.IconFile = DashboardTabSmallIcon
                            newDashboardTab.DisableLink = False
                            newDashboardTab.Title = DashboardTabName
                            newDashboardTab.Description = String.Empty
                            newDashboardTab.KeyWords = String.Empty
                            newDashboardTab.IsDeleted = False
                            newDashboardTab.Url = String.Empty
                            ' Spaces are removed from the name for the path, so "Publishing
                            ' Dashboard" becomes "//Admin//PublishingDashboard".
                            newDashboardTab.TabPath = "//Admin" & "//" & DashboardTabName.Replace(" ", "")
                            ' Set through reflection so the same code runs on platform versions
                            ' whose TabInfo has no IconFileLarge property; when the property is
                            ' missing, the large icon is simply not set.
                            Dim pInfo As PropertyInfo = newDashboardTab.GetType.GetProperty("IconFileLarge")
                            If (pInfo IsNot Nothing) Then pInfo.SetValue(newDashboardTab, DashboardTabLargeIcon, Nothing)

                            newDashboardTabId = tabController.AddTab(newDashboardTab)

                            ' The Admin page's permissions are copied only on major version 6 and
                            ' later; on earlier versions this method gives the new page no
                            ' explicit permissions.
                            If dnnVersion >= 6 Then
                                ' Add permissions
                                Try
                                    Dim adminTabPermissions As TabPermissionCollection = adminTab.TabPermissions
                                    Dim tabPermissionController As New TabPermissionController
                                    ' Each permission entry of the Admin page is copied to the new
                                    ' page with the same role, permission and allow flag. A
                                    ' failure stops the remaining copies and is logged, but it
                                    ' does not prevent the module from being added afterwards.
                                    For i As Integer = 0 To adminTabPermissions.Count - 1
                                        Dim tabpermission As New TabPermissionInfo
                                        tabpermission.AllowAccess = adminTabPermissions(i).AllowAccess
                                        tabpermission.RoleID = adminTabPermissions(i).RoleID
                                        tabpermission.RoleName = adminTabPermissions(i).RoleName
                                        tabpermission.TabID = newDashboardTabId

                                        tabpermission.PermissionID = adminTabPermissions(i).PermissionID
                                        tabPermissionController.AddTabPermission(tabpermission)
                                    Next
                                Catch ex As Exception
                                    oLogInfo.AddProperty("PF_Publish_Install_MSG", "FAILED in adding permissions to Admin dashboard page: " & ex.ToString)
                                End Try

                            End If

                            ' The module from Step 1 is placed first in "Top Pane" with caching
                            ' off. InheritViewPermissions set earlier makes it follow the new
                            ' page's view permissions.
                            newModule.TabID = newDashboardTabId
                            newModule.PaneName = "Top Pane"
                            newModule.ModuleOrder = 1
                            newModule.CacheTime = 0
                            newModule.Visibility = VisibilityState.None
                            newModule.DisplayTitle = True
                            newModule.DisplayPrint = True
                            newModule.DisplaySyndicate = False
                            ' numModules receives whatever AddModule returns and is not read
                            ' afterwards.
                            numModules = objModuleController.AddModule(newModule)
                            oLogInfo.AddProperty("PF_Publish_Install_MSG", "Completed creation of " & DashboardTabName)
                        End If
                    End If

                End If
            End If
        End If

        Return s

    End Function

    ''' <summary>
    ''' Loads demo content only into a portal with no articles and no categories. The result is the
    ''' mapped path of the test data file followed by whatever ReadXMLFile returns. When content
    ''' already exists, the result is an empty string and no file is read.
    ''' </summary>
    Public Shared Function ImportData(ByVal portalID As Integer) As String
        Dim sData As String = ""
        If Not ArticlesAndCategoriesExist(portalID) Then
            ' Relies on HttpContext.Current, so this path can only be mapped while a web request
            ' is being handled.
            Dim physicalPath As String = System.Web.HttpContext.Current.Server.MapPath(Common.PathToResources & "/testdata/test_data.xml")
            sData = sData & physicalPath
            sData += ImportExport.ReadXMLFile(physicalPath, "")
            Return sData
        Else
            Return sData
        End If
    End Function
    ''' <summary>
    ''' Registers the social networking job and replaces any existing registration of the same type,
    ''' so installing again does not leave two schedules of that type.
    ''' </summary>
    Public Shared Sub CreateSchedules(ByVal oLogInfo As LogInfo)
        'Start Jobs
        Dim allScheduleItems As New List(Of String)
        Dim schedulesNeedToDieDuringUpgrade As New List(Of String)
        ' The entry is a type name with its assembly, used both as TypeFullName for the new
        ' schedule and as the key for finding and deleting an earlier registration.
        allScheduleItems.Add("RalroRio.DNN.Modules.Publishing.SocialNetworking.ScheduleSocialNetworking, RalroRio.DNN.Modules.Publishing")

        ' The first pass only records which type names are already registered, before anything is
        ' deleted or added.
        For Each itemSchedule As String In allScheduleItems
            Dim scheduleItem As ScheduleItem = SchedulingProvider.Instance().GetSchedule(itemSchedule, "")
            If scheduleItem IsNot Nothing Then
                schedulesNeedToDieDuringUpgrade.Add(itemSchedule)

            End If
        Next

        oLogInfo.AddProperty("PF_Publish_Install_MSG", "Creating schedule: After Skip")
        For Each itemSchedule As String In allScheduleItems
            Try
                oLogInfo.AddProperty("PF_Publish_Install_MSG", "Creating schedule: " & itemSchedule)

                ' An existing schedule is deleted before the new one is added. If the deletion
                ' throws, the catch below logs it and the add for this item is skipped.
                If schedulesNeedToDieDuringUpgrade.Count > 0 Then

                    For Each schedule As String In schedulesNeedToDieDuringUpgrade
                        If schedule = itemSchedule Then
                            SchedulingProvider.Instance().DeleteSchedule(SchedulingProvider.Instance().GetSchedule(itemSchedule, ""))
                        End If
                    Next
                End If

                ' The job runs every 20 minutes, retries 20 minutes after a failure, keeps 50
                ' history entries, does not catch up missed runs and starts enabled.
                Dim item As New ScheduleItem
                item.TypeFullName = itemSchedule
                item.TimeLapse = 20
                item.TimeLapseMeasurement = "m"
                item.Servers = Nothing
                item.RetryTimeLapse = 20
                item.RetryTimeLapseMeasurement = "m"
                item.RetainHistoryNum = 50
                item.AttachToEvent = ""
                item.CatchUpEnabled = False
                item.Enabled = True
                item.ObjectDependencies = "PF_Publishing_Article"

                ' The Friendly Name property is new to DNN 5.1. To write code
                ' that will compile against DNN 5.0 and DNN 5.1, use Reflection
                ' to see if the property is avaiable; if so, set it, otherwise
                ' skip it
                oLogInfo.AddProperty("PF_Publish_Install_MSG", "Creating schedule: Before Set Friendly Name")

                Dim t As Type = item.GetType
                Dim pInfo As PropertyInfo = t.GetProperty("FriendlyName")
                ' When the property is absent, the schedule is added without a friendly name.
                If Not pInfo Is Nothing Then
                    pInfo.SetValue(item, "Social NetWork Scheduler", Nothing)
                End If

                oLogInfo.AddProperty("PF_Publish_Install_MSG", "Creating schedule: After Set Friendly Name")
                SchedulingProvider.Instance.AddSchedule(item)
                oLogInfo.AddProperty("PF_Publish_Install_MSG", "Schedule creation complete for : " & itemSchedule)


            Catch ex As Exception

                ' Exceptions are caught per type name, so one failing schedule is logged and the
                ' loop moves on to the next.
                oLogInfo.AddProperty("PF_Publish_Install_MSG", "Schedule creation exception for  " & itemSchedule.ToString() & " : " & ex.ToString())

            End Try

        Next
    End Sub
    ''' <summary>
    ''' Creates a hidden top-level "Video Player Page", places the video details module on it and
    ''' records both IDs as global settings. If a page of that name already exists, VideoPlayerTabID
    ''' stays 0 and every later step is skipped, so an existing page never receives a second module.
    ''' Returns an empty string.
    ''' </summary>
    Public Shared Function CreateDemoRalroRioVideoPage(ByVal portalID As Integer, ByVal oLogInfo As LogInfo) As String

        Dim s As String = String.Empty                      ' Return string
        Const TARGET_TAB_NAME As String = "Video Player Page" ' Name of new tab to create
        Const IMAGEFILENAME As String = "icon_tabs_16px.gif"  ' Name of the icon file to use for the tab

        Dim objTabController As New TabController
        Dim objPageInfo As New TabInfo

        Dim VideoPlayerTabID As Integer = 0

        Dim objExistingInfo As TabInfo = objTabController.GetTabByName(TARGET_TAB_NAME, portalID)
        If objExistingInfo Is Nothing Then

            ' The page doesn't exist - create it
            objPageInfo.PortalID = portalID
            objPageInfo.TabName = TARGET_TAB_NAME
            ' IsVisible False keeps the page out of navigation menus.
            objPageInfo.IsVisible = False
            objPageInfo.Level = 0
            objPageInfo.IconFile = IMAGEFILENAME
            objPageInfo.DisableLink = False
            objPageInfo.Title = TARGET_TAB_NAME
            objPageInfo.Description = String.Empty
            objPageInfo.KeyWords = String.Empty
            objPageInfo.IsDeleted = False
            objPageInfo.Url = String.Empty
            objPageInfo.TabPath = "//VideoPlayerPage"
            VideoPlayerTabID = objTabController.AddTab(objPageInfo)
            oLogInfo.AddProperty("PF_Publish_Install_MSG", "Added demo page:  Video Player Page")

        End If
        If VideoPlayerTabID > 0 Then
            ' AddGlobalSettingsToDB writes only when no value is stored, so a page ID recorded
            ' earlier is kept even when this page is newly created.
            AddGlobalSettingsToDB(portalID, Common.GlobalSettingsKeys.VideoPlayerPageID, VideoPlayerTabID.ToString())
        End If

        Dim ModuleID As Integer = 0
        If VideoPlayerTabID > 0 Then
            ' The empty Hashtable makes AddModuleSettings apply the default settings for
            ' PublishVideoDetails.
            ModuleID = AddModuleToTab("PF_Video", "PF-Video", portalID, "Video Player", VideoPlayerTabID, "ContentPane", 1, New Hashtable, Common.RalroRioModuleTypes.PublishVideoDetails, oLogInfo)
            oLogInfo.AddProperty("PF_Publish_Install_MSG", "Added Video details to video player tab")
        End If
        ' AddModuleToTab returns -1 when the module or its definition is missing, so only a real
        ' module ID is recorded.
        If ModuleID > 0 Then
            AddGlobalSettingsToDB(portalID, Common.GlobalSettingsKeys.VideoPayerPageModuleID, ModuleID.ToString)
        End If

        Return s

    End Function
    '**********************************************************************************
    '*
    '* Name:     CreateDemoRalroRioGalleryDetailPage
    '*
    '* Date:     June 2014
    '*
    '* Purpose:  Create the Gallery Detail Page.
    '*           
    '* Inputs:   portalID - ID of the portal
    '*           oLogInfo - Log file for debug purposes
    '*
    '* Outputs:  String of messages (if any).
    '*
    '**********************************************************************************
    Public Shared Function CreateDemoRalroRioGalleryDetailPage(ByVal portalID As Integer, ByVal oLogInfo As LogInfo) As String

        ' Follows the same pattern as the video page, for "Gallery Details Page". The new module
        ' gets the defaults for the article details type, and its module ID is not stored as a
        ' setting.
        Dim s As String = String.Empty                      ' Return string
        Const TARGET_TAB_NAME As String = "Gallery Details Page" ' Name of new tab to create
        Const IMAGEFILENAME As String = "icon_tabs_16px.gif"  ' Name of the icon file to use for the tab

        Dim objTabController As New TabController
        Dim objPageInfo As New TabInfo

        Dim GalleryDetailTabID As Integer = 0

        Dim objExistingInfo As TabInfo = objTabController.GetTabByName(TARGET_TAB_NAME, portalID)
        If objExistingInfo Is Nothing Then

            ' The page doesn't exist - create it
            objPageInfo.PortalID = portalID
            objPageInfo.TabName = TARGET_TAB_NAME
            objPageInfo.IsVisible = False
            objPageInfo.Level = 0
            objPageInfo.IconFile = IMAGEFILENAME
            objPageInfo.DisableLink = False
            objPageInfo.Title = TARGET_TAB_NAME
            objPageInfo.Description = String.Empty
            objPageInfo.KeyWords = String.Empty
            objPageInfo.IsDeleted = False
            objPageInfo.Url = String.Empty
            objPageInfo.TabPath = "//GalleryDetailsPage"
            GalleryDetailTabID = objTabController.AddTab(objPageInfo)
            oLogInfo.AddProperty("PF_Publish_Install_MSG", "Added demo page:  Gallery Details Page")

        End If
        If GalleryDetailTabID > 0 Then
            AddGlobalSettingsToDB(portalID, Common.GlobalSettingsKeys.DefaultGalleryDetailsPage, GalleryDetailTabID.ToString())
        End If

        Dim ModuleID As Integer = 0
        If GalleryDetailTabID > 0 Then
            ModuleID = AddModuleToTab("RalroRio_GalleryDetails", "PF-Gallery", portalID, "RalroRio Gallery", GalleryDetailTabID, "ContentPane", 1, New Hashtable, Common.RalroRioModuleTypes.PublishArticleDetails, oLogInfo)
            oLogInfo.AddProperty("PF_Publish_Install_MSG", "Added Video details to video player tab")
        End If


        Return s

    End Function
    ''' <summary>
    ''' Creates hidden "Landing Page" and "Details Page" pages, places the list, search, navigation
    ''' and details modules on them, and points the category, author, search results, content type
    ''' and article detail settings at them. Each page is handled on its own, so one can be created
    ''' while the other already exists.
    ''' </summary>
    Public Shared Function CreateDemoRalroRioCommonPages(ByVal portalID As Integer, ByVal oLogInfo As LogInfo) As String

        Dim s As String = String.Empty        ' Return string

        If True Then
            Dim objTabController As New TabController
            Dim objPageInfo As New TabInfo

            Dim publishingTabID As Integer = 0
            Dim objExistingInfo As TabInfo = objTabController.GetTabByName("Landing Page", portalID)
            If objExistingInfo Is Nothing Then

                ' The page doesn't exist - create it
                objPageInfo.PortalID = portalID
                objPageInfo.TabName = "Landing Page"
                objPageInfo.IsVisible = False
                objPageInfo.Level = 0
                objPageInfo.IconFile = "icon_tabs_16px.gif"
                objPageInfo.DisableLink = False
                objPageInfo.Title = "Landing Page"
                objPageInfo.Description = String.Empty
                objPageInfo.KeyWords = String.Empty
                objPageInfo.IsDeleted = False
                objPageInfo.Url = String.Empty
                objPageInfo.TabPath = "//LandingPage"
                publishingTabID = objTabController.AddTab(objPageInfo)
                oLogInfo.AddProperty("PF_Publish_Install_MSG", "Added demo page:  Landing Page")

            End If
            Dim objPageInfoD As New TabInfo

            Dim PublishingTabIDDetails As Integer = 0
            Dim objExistingInfoD As TabInfo = objTabController.GetTabByName("Details Page", portalID)
            If objExistingInfoD Is Nothing Then
                objPageInfoD.PortalID = portalID
                objPageInfoD.TabName = "Details Page"
                objPageInfoD.IsVisible = False
                objPageInfoD.Level = 0
                objPageInfoD.IconFile = "icon_tabs_16px.gif"
                objPageInfoD.DisableLink = False
                objPageInfoD.Title = "Details Page"
                objPageInfoD.Description = String.Empty
                objPageInfoD.KeyWords = String.Empty
                objPageInfoD.IsDeleted = False
                objPageInfoD.Url = String.Empty
                objPageInfoD.TabPath = "//DetailsPage"
                PublishingTabIDDetails = objTabController.AddTab(objPageInfoD)
                oLogInfo.AddProperty("PF_Publish_Install_MSG", "Added demo page:  Details Page")
            End If

            ' Modules are added only to a landing page created in this call, never to one that
            ' already existed.
            If publishingTabID > 0 Then
                AddModuleToTab("RalroRio_PublishList", "PF-List", portalID, "RalroRio List", publishingTabID, "ContentPane", 1, New Hashtable, Common.RalroRioModuleTypes.PublishArticleList, oLogInfo)
                oLogInfo.AddProperty("PF_Publish_Install_MSG", "Added publish list to ContentPane of Landing Page")
                ' A non-empty settings table replaces the defaults entirely, because
                ' AddModuleSettings writes only these keys. The search results page is the landing
                ' page itself.
                Dim hSearchSettings As New Hashtable
                hSearchSettings.Add("SearchDisplayOptions", "2")
                hSearchSettings.Add("SearchResultsPage", publishingTabID.ToString)

                AddModuleToTab("RalroRio_PublishSearch", "PF-Search", portalID, "RalroRio Search", publishingTabID, "LeftPane", 1, hSearchSettings, Common.RalroRioModuleTypes.PublishSearch, oLogInfo)
                oLogInfo.AddProperty("PF_Publish_Install_MSG", "Added publish search to leftPane of Landing Page")
                Dim hSettings As New Hashtable
                hSettings.Add("ListType", "ACDNavigation")
                hSettings.Add("NavDateTab", publishingTabID.ToString)
                hSettings.Add("NavCategoriesHeader", "Categories")
                hSettings.Add("NavAuthorsHeader", "People")
                hSettings.Add("NavDatesHeader", "Archives")

                ' A second list module is placed in LeftPane at order 2, below the search module
                ' at order 1. It is set to ListType "ACDNavigation" with headers for categories,
                ' people and archives, and its date navigation targets the landing page.
                Dim ModuleID As Integer = AddModuleToTab("RalroRio_PublishList", "PF-List", portalID, "Navigation", publishingTabID, "LeftPane", 2, hSettings, Common.RalroRioModuleTypes.PublishArticleList, oLogInfo)

            End If

            Dim ModuleIDDetails As Integer = 0
            ' The details module is added only when the Details Page was created in this call.
            If PublishingTabIDDetails > 0 Then
                ModuleIDDetails = AddModuleToTab("RalroRio_PublishDetails", "PF-Details", portalID, "RalroRio Details", PublishingTabIDDetails, "ContentPane", 1, New Hashtable, Common.RalroRioModuleTypes.PublishArticleDetails, oLogInfo)
                oLogInfo.AddProperty("PF_Publish_Install_MSG", "Added publish details to Details tab")
            End If

            ' All four settings point at the landing page, so category, author, search and content
            ' type views share that one page.
            If publishingTabID > 0 Then
                AddGlobalSettingsToDB(portalID, Common.GlobalSettingsKeys.DefaultCategoryPage, publishingTabID.ToString())
                AddGlobalSettingsToDB(portalID, Common.GlobalSettingsKeys.DefaultAuthorPage, publishingTabID.ToString())
                AddGlobalSettingsToDB(portalID, Common.GlobalSettingsKeys.DefaultSearchResultsPage, publishingTabID.ToString())
                AddGlobalSettingsToDB(portalID, Common.GlobalSettingsKeys.DefaultContentTypePage, publishingTabID.ToString())
            End If
            If PublishingTabIDDetails > 0 Then
                AddGlobalSettingsToDB(portalID, Common.GlobalSettingsKeys.DefaultArticleDetailPage, PublishingTabIDDetails.ToString())
            End If

            ' Both role settings default to "Administrators" and, like the others, are written
            ' only when empty. These two are attempted even when neither page was created.
            AddGlobalSettingsToDB(portalID, Common.GlobalSettingsKeys.RoleIDsEditor, "Administrators")
            AddGlobalSettingsToDB(portalID, Common.GlobalSettingsKeys.RoleIDsPublisher, "Administrators")

        Else
            oLogInfo.AddProperty("PF_Publish_Install_MSG", "Demo pages already exist; bypass demo setup process")
        End If

        Return s

    End Function
    ''' <summary>
    ''' With no entries, the defaults for ModuleType are applied through
    ''' Common.GetDefaultModuleSettings. Otherwise every key is written as a module setting with its
    ''' value converted to a string, and no defaults are added.
    ''' </summary>
    Private Shared Sub AddModuleSettings(ByVal ModuleSettings As Hashtable, ByVal ModuleID As Integer, ByVal PortalID As Integer, ByVal TabID As Integer, ByVal ModuleType As Common.RalroRioModuleTypes)
        If ModuleSettings.Count = 0 Then
            ' no module settings, go with the defaults
            ' this is hard coding, consider moving to an XML file
            Common.GetDefaultModuleSettings(ModuleSettings, ModuleID, PortalID, TabID, ModuleType)
        Else
            Dim oModuleCtrl As New ModuleController
            For Each strSetting As Object In ModuleSettings.Keys
                oModuleCtrl.UpdateModuleSetting(ModuleID, CType(strSetting, String), CType(ModuleSettings(strSetting), String))
            Next
        End If
    End Sub
    ''' <summary>
    ''' Places one module on a page and returns the new module's ID, or -1 when the desktop module
    ''' or the named definition cannot be found. Settings are applied only after AddModule, because
    ''' they need the returned ID.
    ''' </summary>
    Private Shared Function AddModuleToTab(ByVal DesktopModuleName As String, ByVal FriendlyName As String, ByVal PortalID As Integer, _
       ByVal ModuleTitle As String, ByVal TabID As Integer, ByVal PaneName As String, ByVal ModuleOrder As Integer, _
       ByVal ModuleSettings As Hashtable, ByVal ModuleType As Common.RalroRioModuleTypes, ByVal oLogInfo As LogInfo) As Integer

        ' pre-load result
        Dim iResult As Integer = -1
        Dim desktopController As New DesktopModuleController
        Dim objModuleDefCtrl As New ModuleDefinitionController
        Dim objModuleCtrl As New ModuleController
        Dim desktopModule As DesktopModuleInfo = desktopController.GetDesktopModuleByModuleName(DesktopModuleName)
        If desktopModule IsNot Nothing Then
            ' The definition is looked up by friendly name within the desktop module found above;
            ' for example, "PF-List" within "RalroRio_PublishList".
            Dim objModuleDef As ModuleDefinitionInfo = objModuleDefCtrl.GetModuleDefinitionByName(desktopModule.DesktopModuleID, FriendlyName)
            If objModuleDef IsNot Nothing Then
                ' ready to add the module
                Dim ObjModule As New ModuleInfo
                ObjModule.ModuleDefID = objModuleDef.ModuleDefID
                ObjModule.ModuleTitle = ModuleTitle
                ObjModule.AllTabs = False
                ObjModule.IsDeleted = False
                ObjModule.InheritViewPermissions = True
                ObjModule.PortalID = PortalID
                ObjModule.TabID = TabID
                ObjModule.PaneName = PaneName
                ObjModule.ModuleOrder = ModuleOrder
                ObjModule.CacheTime = 0
                ObjModule.Visibility = VisibilityState.None
                ObjModule.DisplayTitle = True
                ObjModule.DisplayPrint = True
                ObjModule.DisplaySyndicate = False

                iResult = objModuleCtrl.AddModule(ObjModule)
                ' now add the module settings
                AddModuleSettings(ModuleSettings, iResult, PortalID, TabID, ModuleType)
            Else
                oLogInfo.AddProperty("PF_Publish_Install_MSG", "'AddModuleToTab' request fails because the module, '" & FriendlyName & "', did not have a ModuleDefinition with DesktopModuleID = " & desktopModule.DesktopModuleID.ToString())
            End If
        Else
            oLogInfo.AddProperty("PF_Publish_Install_MSG", "'AddModuleToTab' request fails because DesktopModuleInfo was not found for " & DesktopModuleName & ", and the request to add the module to TabID " & TabID.ToString() & " failed")
        End If
        ' This entry is written on every path, including the two failure branches above.
        oLogInfo.AddProperty("PF_Publish_Install_MSG", DesktopModuleName & " was added to the " & PaneName & " pane of TabID " & TabID.ToString() & " where PortalID = " & PortalID.ToString())
        Return iResult
    End Function
    ''' <summary>
    ''' Returns True when the portal has at least one article or one category. For example, 0
    ''' articles and 3 categories sum to 3, which is above 0. Categories are counted for the
    ''' portal's default language.
    ''' </summary>
    Private Shared Function ArticlesAndCategoriesExist(ByVal PortalID As Integer) As Boolean
        Dim bExist As Boolean = False
        ' first, check for existence of categories
        ' if categories already exist, bypass test data load
        Dim objArticleCtrl As New DAL.ControllerArticle
        Dim objCategoryCtrl As New DAL.ControllerCategory
        Dim iArticleCount As Integer = 0
        Dim iCat As Integer = 0
        Dim objArticleList As List(Of DAL.InfoArticle) = objArticleCtrl.GetArticles(False, PortalID, False, False, String.Empty, String.Empty, True, False)
        iArticleCount += objArticleList.Count
        Dim objCategoryList As List(Of DAL.InfoCategory) = objCategoryCtrl.GetCategories(PortalID, False, 0, PortalController.GetCurrentPortalSettings.DefaultLanguage)
        iCat += objCategoryList.Count
        Dim iSum As Integer = iArticleCount + iCat
        If iSum > 0 Then bExist = True
        Return bExist
    End Function
    ''' <summary>
    ''' Writes a global setting only when its current value is empty. Values already stored are
    ''' never overwritten, and repeated installs leave them unchanged.
    ''' </summary>
    Private Shared Sub AddGlobalSettingsToDB(ByVal PortalID As Integer, ByVal SettingName As Common.GlobalSettingsKeys, ByVal SettingValue As String)
        Dim objSetCtrl As New DAL.ControllerGlobalSettings
        Dim s As String = objSetCtrl.GetGlobalSettingLogical(PortalID, SettingName)
        If s = "" Then
            objSetCtrl.UpdateGlobalSettingByNameDB(PortalID, SettingName, SettingValue)
        End If
    End Sub

End Class
