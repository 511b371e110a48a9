' Installs or upgrades the Publish module across the site and builds its admin pages.
' UpgradeModule reads the current portal ID and hands it to UpgradeModuleDoWork, which mixes two
' scopes. Module registration, the one-time locale conversion and the author module-ID upgrade
' loop over every portal from PortalController.GetPortals, while dashboard pages, demo pages and
' the related-file transfer act on the passed portal only. Progress gathers as properties on one
' LogInfo that is written once at the end. Each step is caught on its own, so failures append " |
' Failed ..." text instead of stopping the run, and the DNN major version picks which admin pages
' get built.
Imports System
Imports System.Collections
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Net.Mail

Imports DotNetNuke
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Security
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.UI
Imports DotNetNuke.Services.FileSystem

Imports DotNetNuke.Common
Imports DotNetNuke.Entities.Modules.Actions
Imports DotNetNuke.Services.Search
Imports DotNetNuke.Security.Roles

Imports RalroRio.DNN.Modules.Publishing.DAL
Imports RalroRio.DNN.Modules.Publishing.Social
Imports RalroRio.DNN.Modules.Publishing.Base
imports DotNetNuke.Entities.Portals

Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Common.Utilities.XmlUtils

Public Class ModuleDashboardControllerPublish
    Implements IUpgradeable

#Region "Shared/Modularized Methods"

    ''' <summary>
    ''' DNN's IUpgradeable entry point. The portal ID is read here so that the public
    ''' UpgradeModuleDoWork can also be called with a chosen portal.
    ''' </summary>
    Public Function UpgradeModule(ByVal Version As String) As String Implements IUpgradeable.UpgradeModule

        Dim PortalID As Integer = Common.GetCurrentPortalID
        Return UpgradeModuleDoWork(Version, PortalID)

    End Function

    ''' <summary>
    ''' Returns the accumulated result string. The steps run in a fixed order: per-portal module
    ''' registration, schedules, locale conversion, version-dependent admin pages, the related-file
    ''' transfer for portalID, then the per-portal author upgrade.
    ''' </summary>
    Public Function UpgradeModuleDoWork(ByVal Version As String, ByVal portalID As Integer)

        ' Successes append whatever the called method returns, and failures append " | Failed ..."
        ' plus the full exception text. A leading "Success" therefore does not mean nothing
        ' failed.
        Dim result As String = "Success"

        Dim _log As New Services.Log.EventLog.LogController
        Dim log As New Services.Log.EventLog.LogInfo
        Dim objPortalSecurity As New Entities.Users.UserController
        Dim objUserInfo As Entities.Users.UserInfo = Entities.Users.UserController.GetCurrentUserInfo

        log.LogUserID = objUserInfo.UserID
        log.LogUserName = "RalroRio Installer"
        log.LogTypeKey = Services.Log.EventLog.EventLogController.EventLogType.ADMIN_ALERT.ToString
        log.BypassBuffering = True
        ' Unlike the other module upgraders, nothing is written here. Properties keep accumulating
        ' on this LogInfo, and AddLog runs only at the end.
        log.AddProperty("PF_Publish_Install_MSG", "Begin RalroRio Publish initialization and config process.  This process will create a page, under the Admin menu, for managing the Publish content, and install the Publish Dashboard on that page.  Pages will also be created in order to demo the product.")
        log.AddProperty("PF_Publish_Install_MSG", "Version passed into the upgrade script was " & Version)


        ' These are filled by Common.GetDNNVersion further down. pid is a separate variable from
        ' portalID and is not read after that call.
        Dim majorversion, minorversion, build As Integer
        Dim pid As Integer



        Dim pc As New PortalController
        ' The same portal list feeds all three per-portal loops below.
        Dim _portals As ArrayList = pc.GetPortals
        For Each portal As PortalInfo In _portals

            ' A failure in one portal is logged with its ID, and the loop moves on to the next
            ' portal.
            Try
                log.AddProperty("PF_Publish_Install_MSG", "Starting  Creating RalroRioModules in " & portal.PortalID.ToString & " : ")
                result &= ModuleDashboardController.CreateRalroRioModulesAndContentTypes(portal.PortalID, "RalroRioPublish")
                log.AddProperty("PF_Publish_Install_MSG", "Finished  Creating RalroRioModules in " & portal.PortalID.ToString & " : ")
            Catch ex As System.Exception
                log.AddProperty("PF_Publish_Install_MSG", "FAILED in Creating RalroRioModules in " & portal.PortalID.ToString & ": " & ex.ToString)
                result &= " | Failed in in Creating RalroRioModules: " & ex.ToString
            End Try

        Next

        Try
            ' Runs once for the whole site, not per portal, and receives the shared log.
            ModuleDashboardController.CreateSchedules(log)
        Catch ex As System.Exception
            log.AddProperty("PF_Publish_Install_MSG", "FAILED creating schedule for social networking integration: " & ex.ToString)
            result &= " | Failed creating schedules: " & ex.ToString
        End Try

        Try
            ' This initial value is never used, because each portal's DefaultLanguage overwrites
            ' it before the update calls.
            Dim current_locale As String = "en-US"

            log.AddProperty("PF_Publish_Install_MSG", "Starting updating locale columns with default language ")
            For Each portal As PortalInfo In _portals
                Dim dal As New ControllerGlobalSettings
                ' An empty or missing MLDefaultLanguage setting marks a portal as not yet
                ' converted. For example, a portal with DefaultLanguage "fr-FR" and no setting
                ' gets all entities stamped "fr-FR" and the setting saved as "fr-FR", so later
                ' runs skip it.
                Dim v As String = dal.GetGlobalSettingLogical(portal.PortalID, Common.GlobalSettingsKeys.MLDefaultLanguage)
                If String.IsNullOrEmpty(v) Then
                    Dim dal2 As New ControllerArticle
                    ' UpdateAllEntitiesForVideoUpgrade takes no portal ID yet sits in the
                    ' per-portal loop, so it runs once for each portal still lacking the setting.
                    ' Its own Try keeps a conversion failure from blocking the locale update that
                    ' follows.
                    Try
                        log.AddProperty("PF_Publish_Install_MSG", "Starting  Video Data Conversion from 2.x to 3.x: ")
                        dal2.UpdateAllEntitiesForVideoUpgrade()
                        log.AddProperty("PF_Publish_Install_MSG", "End  Video Data Conversion from 2.x to 3.x: ")
                    Catch ex As System.Exception
                        log.AddProperty("PF_Publish_Install_MSG", "FAILED in Video Data Conversion from 2.x to 3.x: " & ex.ToString)
                        result &= " | Failed in Video Data Conversion from 2.x to 3.x: " & ex.ToString
                    End Try
                    current_locale = portal.DefaultLanguage
                    ' This call and the setting save are not wrapped separately. An exception here
                    ' jumps to the outer Catch, which ends the loop and leaves the remaining
                    ' portals unconverted until the next run.
                    dal2.UpdateAllEntitiesLocale(portal.PortalID, current_locale)
                    dal.UpdateGlobalSettingByNameDB(portal.PortalID, Common.GlobalSettingsKeys.MLDefaultLanguage, current_locale)
                End If
               
            Next
            log.AddProperty("PF_Publish_Install_MSG", "Finished  updating locale columns with default language ")
        Catch ex As System.Exception
            log.AddProperty("PF_Publish_Install_MSG", "Failed in updating locale columns with default language " & ex.ToString)
            result &= " | Failed in updating locale columns with default language: " & ex.ToString
        End Try

        ' Zeroed before GetDNNVersion fills them. If that call leaves majorversion at 0, the pre-6
        ' branch below runs.
        majorversion = 0
        minorversion = 0
        build = 0
        pid = 0
        Common.GetDNNVersion(majorversion, minorversion, build, pid)

        ' For example, major version 5 builds the Publish, Events, Gallery and Video dashboards,
        ' three demo pages and the Slideshow dashboard, while 6 or higher builds only the
        ' Constellation page. Every CreateDashboardInAdmin call also receives majorversion.
        If majorversion < 6 Then
            'ONLY CREATE DASHBOARD FOR DNN V5.x SINCE WE USE A FULL PAGE we CREATE ONE.

            Try
                ' Every dashboard call has the same shape: a page title, two name strings, 16px
                ' and 32px icon paths under the RalroRioPublish resources, the shared log and the
                ' major version.
                result &= ModuleDashboardController.CreateDashboardInAdmin(portalID,
                                            "PF News Dashboard",
                                            "RalroRio_PublishDashboard",
                                            "PF-NewsDashboard",
                                            "~/DesktopModules/RalroRioPublish/Resources/images/publish_16px.png",
                                            "~/DesktopModules/RalroRioPublish/Resources/images/publish_32px.png",
                                            log, majorversion)
                log.AddProperty("PF_Publish_Install_MSG", "Created Publish dashboard in Admin")
            Catch ex As System.Exception
                log.AddProperty("PF_Publish_Install_MSG", "FAILED creating Publish dashboard page: " & ex.ToString)
                result &= " | Failed in Create Publish Dashboard In Admin: " & ex.ToString
            End Try

            Try
                result &= ModuleDashboardController.CreateDashboardInAdmin(portalID,
                                           "PF Events Dashboard",
                                            "RalroRio_EventsDashboard",
                                           "PF-EventsDashboard",
                                           "~/DesktopModules/RalroRioPublish/Resources/images/events_16px.png",
                                           "~/DesktopModules/RalroRioPublish/Resources/images/events_32px.png",
                                           log, majorversion)
                log.AddProperty("PF_Publish_Install_MSG", "Created Events dashboard in Admin")
            Catch ex As System.Exception
                log.AddProperty("PF_Publish_Install_MSG", "FAILED creating Events dashboard page: " & ex.ToString)
                result &= " | Failed in Create Events Dashboard In Admin :  " & ex.ToString
            End Try

            Try
                result &= ModuleDashboardController.CreateDashboardInAdmin(portalID,
                                          "PF Gallery Dashboard",
                                          "RalroRio_GalleryDashboard",
                                          "PF-GalleryDashboard",
                                          "~/DesktopModules/RalroRioPublish/Resources/images/gallery_16px.png",
                                          "~/DesktopModules/RalroRioPublish/Resources/images/gallery_32px.png",
                                          log, majorversion)
                log.AddProperty("PF_Publish_Install_MSG", "Created Gallery dashboard in Admin")
            Catch ex As System.Exception
                log.AddProperty("PF_Publish_Install_MSG", "FAILED creating Gallery dashboard page: " & ex.ToString)
                result &= " | Failed in Create Gallery Dashboard In Admin: " & ex.ToString
            End Try

            Try
                result &= ModuleDashboardController.CreateDashboardInAdmin(portalID,
                                           "PF Video Dashboard",
                                           "PF_Video_Dashboard",
                                           "PF-VideoDashboard",
                                           "~/DesktopModules/RalroRioPublish/Resources/images/video_16px.png",
                                           "~/DesktopModules/RalroRioPublish/Resources/images/video_32px.png",
                                           log, majorversion)
                log.AddProperty("PF_Publish_Install_MSG", "Created Video dashboard in Admin")
            Catch ex As System.Exception
                log.AddProperty("PF_Publish_Install_MSG", "FAILED  creating Video dashboard page: " & ex.ToString)
                result &= " | Failed in Create Video Dashboard In Admin : " & ex.ToString
            End Try



            'Create what we refer to as common demo pages
            'pages for users to get a taste, one for DNN and one for ASP when we go full page.
            Try

                ' The demo page calls take only the portal and the log. Each is caught separately,
                ' so a failed demo page does not stop the Slideshow dashboard after it.
                result &= ModuleDashboardController.CreateDemoRalroRioCommonPages(portalID, log)
                log.AddProperty("PF_Publish_Install_MSG", "Created RalroRio Common Pages")
            Catch ex As System.Exception
                log.AddProperty("PF_Publish_Install_MSG", "FAILED  creating RalroRio Common Pages: " & ex.ToString)
                result &= " | Failed in Creating RalroRio common Pages : " & ex.ToString
            End Try

            Try
                result &= ModuleDashboardController.CreateDemoRalroRioGalleryDetailPage(portalID, log)
                log.AddProperty("PF_Publish_Install_MSG", "Created RalroRio Gallery detail Page")
            Catch ex As System.Exception
                log.AddProperty("PF_Publish_Install_MSG", "FAILED  creating RalroRio Gallery detail Page: " & ex.ToString)
                result &= " | Failed in Creating RalroRio Gallery detail Page : " & ex.ToString
            End Try

            Try
                result &= ModuleDashboardController.CreateDemoRalroRioVideoPage(portalID, log)
                log.AddProperty("PF_Publish_Install_MSG", "Created RalroRio video player Page")
            Catch ex As System.Exception
                log.AddProperty("PF_Publish_Install_MSG", "FAILED  creating RalroRio video player Page: " & ex.ToString)
                result &= " | Failed in Creating RalroRio video player Page : " & ex.ToString
            End Try

            Try
                result &= ModuleDashboardController.CreateDashboardInAdmin(portalID,
                                           "PF Slideshow Dashboard",
                                           "PF-SlideshowDashboard",
                                           "PF-SlideshowDashboard",
                                           "~/DesktopModules/RalroRioPublish/Resources/images/slideshow_16px.png",
                                           "~/DesktopModules/RalroRioPublish/Resources/images/slideshow_32px.png",
                                           log, majorversion)
                log.AddProperty("PF_Publish_Install_MSG", "Created Slideshow dashboard in Admin")
            Catch ex As System.Exception
                log.AddProperty("PF_Publish_Install_MSG", "FAILED  creating Slideshow dashboard page: " & ex.ToString)
                result &= " | Failed in Create Slideshow Dashboard In Admin : " & ex.ToString
            End Try


        Else
            'JUst create The Constellation Admin page (use same name as canonical name for module)
            Try
                ' This is the only admin page created when the major version is 6 or higher.
                result &= ModuleDashboardController.CreateDashboardInAdmin(portalID,
                           "PF Constellation",
                           "PF-Constellation",
                           "PF-Constellation",
                           "~/DesktopModules/RalroRioPublish/Resources/images/constellation_16px.png",
                           "~/DesktopModules/RalroRioPublish/Resources/images/constellation_32px.png",
                           log, majorversion)
                log.AddProperty("PF_Publish_Install_MSG", "Created PF Constellation Page in Admin")
            Catch ex As System.Exception
                log.AddProperty("PF_Publish_Install_MSG", "FAILED creating Constellation Page in Admin: " & ex.ToString)
                result &= " | Failed in Create Constellation Page In Admin: " & ex.ToString
            End Try

        End If

        Try
            Dim dal54 As New ControllerArticleFile
            ' Acts on the passed portalID alone, unlike the loops over _portals.
            dal54.StartTransfer_RelatedFiles_ToArticles(portalID)
        Catch ex As System.Exception
            log.AddProperty("PF_Publish_Install_MSG", "FAILED in Transfer related content files to article: " & ex.ToString)
            result &= " | Failed in Transfer related content files to article: " & ex.ToString
        End Try


        ' Runs after the module registration loop. Portals with no RalroRioPublishArticles
        ' module record are skipped.
        For Each portal As PortalInfo In _portals

            ' Each portal has its own Try, so a lookup or upgrade failure is logged with that
            ' portal's ID and the loop continues.
            Try
                Dim dal41 As New Base.ControllerRalroRioModule
                Dim mi As Base.InfoRalroRioModule = dal41.GetRalroRioModuleByName(Base.ControllerRalroRioModule.RalroRioModuleNames.RalroRioPublishArticles.ToString, portal.PortalID)


                Dim dal42 As New DAL.ControllerArticleAuthor

                If mi IsNot Nothing Then
                    ' Passes the found module's RalroRioModuleID together with the same portal ID
                    ' it was looked up in.
                    dal42.Upgrade_RalroRioModuleID(mi.RalroRioModuleID, portal.PortalID)
                End If
            Catch ex As System.Exception
                log.AddProperty("PF_Publish_Install_MSG", "FAILED in upgrade ralrorio moduleid in Portal " & portal.PortalID.ToString & ": " & ex.ToString)
                result &= " | Failed in upgrade ralrorio moduleid: " & ex.ToString
            End Try

        Next

        Try
            ' The final result is the last property added, and this AddLog is the only write of
            ' the whole entry. If it throws, the failure text goes in front of the result so the
            ' caller still receives everything.
            log.AddProperty("FINAL RESULT", result)
            _log.AddLog(log)
        Catch ex As System.Exception
            result = "Log write failed:" & ex.ToString & " | " & result
        End Try
        Return result
    End Function

#End Region 'Shared/Modularized Methods

End Class 'ModuleDashboardControllerPublish
