Imports Pelviza.DNN.Modules.ModuleWorkflows.Business
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Common
Imports DotNetNuke.Entities
Imports DotNetNuke.Common.Utilities

Namespace UI.Controls
Partial Public Class EditRelatedContents
    Inherits ContentModuleBase


    ''' <summary>
    ''' On the first request the selector is filled from the stored related contents. On postbacks
    ''' it keeps the user's selection, so only the trial checks run again.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        Try
            If Not Me.IsPostBack Then

                DataBind()

            End If
            ' The trial checks run on every request, postbacks included, so a limited module has
            ' its save button disabled again after each round trip.
            Dim trialCtrl As Pelviza.DNN.Security.Trial.TrialController = Pelviza.DNN.Security.Trial.TrialController.Instance(New ModuleWorkflows.Security.TrialProvider())
            trialCtrl.LimitEdit(Me)
            If trialCtrl.LimitModule(Me) Then
                cmdSave.Enabled = False

            End If

        Catch exc As Exception

            ProcessModuleLoadException(Me, exc)

        End Try

    End Sub

    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSave.Click

        Try
            ' The list from the selector replaces the whole RelatedContents list of the content
            ' that GetContent picks.
            Dim updatedRelatedContents As List(Of PageInfo) = Me.ctlContents.SelectedContents
            Dim content As ContentInfo = Me.GetContent
            content.RelatedContents = updatedRelatedContents

            ' No redirect follows the save, so the user stays on this page with the selector as
            ' submitted.
            Me.SaveContent(content)


        Catch exc As Exception

            ProcessModuleLoadException(Me, exc)

        End Try

    End Sub

    Protected Sub cmdReturn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdReturn.Click

        Response.Redirect(NavigateURL())

    End Sub

    ''' <summary>
    ''' This is true only when RelatedMid and RelatedContentId are both present and non-empty. If
    ''' either is missing, this module's own wrapper content is edited instead.
    ''' </summary>
    Private ReadOnly Property IsSpecificContent() As Boolean
        Get
            Return Not Request("RelatedMid") Is Nothing AndAlso Request("RelatedMid") <> "" _
              AndAlso Not Request("RelatedContentId") Is Nothing AndAlso Request("RelatedContentId") <> ""
        End Get
    End Property

    Public Overrides Sub DataBind()

        Dim content As ContentInfo = Me.GetContent
        Me.ctlContents.SelectedContents = content.RelatedContents
        Me.ctlContents.DataBind()

    End Sub

    ''' <summary>
    ''' Picks the content to edit: either the wrapper content from this module's settings, or the
    ''' item that the query string names in another module.
    ''' </summary>
    Private Function GetContent() As ContentInfo

        If Not IsSpecificContent Then
            Return Me.WrapperSettings.WrapperContent
        Else
            ' A non-numeric query value makes CType throw, and that exception ends up in the
            ' caller's ProcessModuleLoadException handler.
            Dim moduleId As Integer = CType(Request("RelatedMid"), Integer)
            Dim contentId As Integer = CType(Request("RelatedContentId"), Integer)
            Dim contentCtrl As New ContentController

            ' The target module must pass CanEditRelatedModule before its content is read.
            If Not CanEditRelatedModule(moduleId) Then
                Throw New UnauthorizedAccessException("Access denied")
            End If

            Return contentCtrl.GetContent(moduleId, contentId)
        End If

    End Function

    ''' <summary>
    ''' Writes back to the same place GetContent read from, chosen again by IsSpecificContent.
    ''' </summary>
    Private Sub SaveContent(ByVal content As ContentInfo)

        If Not IsSpecificContent Then

            Me.WrapperSettings.WrapperContent = content
            ' The whole WrapperSettings object is stored in this module's settings, not only the
            ' changed content.
            Pelviza.DNN.Settings.SettingsController.SetModuleSettings(Of ModuleWorkflows.Settings.WrapperSettings)(Pelviza.DNN.Settings.SettingsScope.ModuleSettings, Me.ModuleId, Me.WrapperSettings)
        Else
            Dim moduleId As Integer = CType(Request("RelatedMid"), Integer)
            Dim contentId As Integer = CType(Request("RelatedContentId"), Integer)
            Dim contentCtrl As New ContentController

            ' The permission check is repeated here because the postback reads the query string
            ' anew, and on that request it is the only check before the update.
            If Not CanEditRelatedModule(moduleId) Then
                Throw New UnauthorizedAccessException("Access denied")
            End If

            contentCtrl.UpdateContent(moduleId, content, ContentController.UpdateType.Settings)
        End If

    End Sub

    ''' <summary>
    ''' Returns true only when the module exists, belongs to the current portal, and the current
    ''' user may edit its content.
    ''' </summary>
    Private Function CanEditRelatedModule(ByVal moduleId As Integer) As Boolean
        Dim objModule As DotNetNuke.Entities.Modules.ModuleInfo = New DotNetNuke.Entities.Modules.ModuleController().GetModule(moduleId, Null.NullInteger)
        Return objModule IsNot Nothing AndAlso objModule.PortalID = Me.PortalId _
          AndAlso DotNetNuke.Security.Permissions.ModulePermissionController.CanEditModuleContent(objModule)
    End Function


End Class
End Namespace
