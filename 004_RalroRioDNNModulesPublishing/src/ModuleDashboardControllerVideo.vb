' Runs the upgrade step for the video module on the current portal only. It logs one admin-alert
' entry containing the supplied version. It then registers modules and content types for the video
' module name, starts the related-files-to-articles transfer and imports data, in that order. Each
' call is caught separately, so a failure appends text to the returned string and the remaining
' calls still run.
Imports System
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


Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Common.Utilities.XmlUtils

Public Class ModuleDashboardControllerVideo
    Implements IUpgradeable

#Region "Shared/Modularized Methods"

    ''' <summary>
    ''' Reached by DNN through IUpgradeable. Version is only written into the log message; every
    ''' step runs whatever it contains.
    ''' </summary>
    Public Function UpgradeModule(ByVal Version As String) As String Implements IUpgradeable.UpgradeModule


        ' Accumulates by appending each call's returned text or exception message with no
        ' separator. If registration and import both throw, the result is "Success", the
        ' registration exception message, any transfer text, then "Failed importing data".
        Dim result As String = "Success"

        Dim _log As New Services.Log.EventLog.LogController
        Dim log As New Services.Log.EventLog.LogInfo
        Dim objPortalSecurity As New Entities.Users.UserController
        Dim objUserInfo As Entities.Users.UserInfo = Entities.Users.UserController.GetCurrentUserInfo

        log.LogUserID = objUserInfo.UserID
        log.LogUserName = "RalroRio Installer"
        log.LogTypeKey = Services.Log.EventLog.EventLogController.EventLogType.ADMIN_ALERT.ToString
        log.BypassBuffering = True
        log.AddProperty("PF_Publish_Install_MSG", "Begin RalroRio Publish initialization and config process.  This process will create a page, under the Admin menu, for managing the Publish content, and install the Publish Dashboard on that page.  Pages will also be created in order to demo the product.")
        log.AddProperty("PF_Publish_Install_MSG", "Version passed into the upgrade script was " & Version)
        ' Written before the steps start, so the log records only the start notice and the
        ' version, and outcomes surface only in the returned string.
        _log.AddLog(log)

        ' VB identifiers ignore case, so PID in the calls below is this same variable.
        Dim pid As Integer = Common.GetCurrentPortalID


        Try

        Catch ex As System.Exception
            result = "Failed creating schedules"
        End Try


        Try

        Catch ex As System.Exception
            result &= ex.Message
        End Try


        Try
            ' The module name comes from the RalroRioModuleNames enum through ToString rather
            ' than from a literal.
            result &= ModuleDashboardController.CreateRalroRioModulesAndContentTypes(PID, Base.ControllerRalroRioModule.RalroRioModuleNames.RalroRioVideo.ToString)
        Catch ex As System.Exception
            result &= ex.Message
        End Try


        Try
            Dim dal54 As New ControllerArticleFile
            ' Nothing from the transfer is kept except a thrown exception's message.
            dal54.StartTransfer_RelatedFiles_ToArticles(pid)
        Catch ex As System.Exception
            result &= ex.Message
        End Try


        Try
            ' A failure here appends fixed text and discards the exception details.
            result &= ModuleDashboardController.ImportData(PID)
        Catch ex As System.Exception
            result &= "Failed importing data"
        End Try

        Return result
    End Function

#End Region 'Shared/Modularized Methods

End Class 'ModuleDashboardControllerVideo
