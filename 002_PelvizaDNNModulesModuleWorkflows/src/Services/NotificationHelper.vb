' Sends workflow notification e-mails and reports the outcome as module messages instead of
' exceptions. Notify loads a localized subject and body for the action and fills in the comment,
' page URL and object tokens. It then checks the host SMTP settings and mails each address that
' GetUsersToNotify returns. GetUsersToNotify maps one target value to a table of e-mail address to
' display name. It uses the tab and module IDs given to the constructor and the portal settings
' captured when the helper is created.
Imports Pelviza.DNN.Modules.ModuleWorkflows.Business
Imports Pelviza.DNN.Modules.ModuleWorkflows.Security
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Entities.Portals
Imports DotNetNuke.Entities.Tabs
Imports DotNetNuke.Entities.Users
Imports DotNetNuke.Security.Permissions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Services.Mail
Imports DotNetNuke.UI.Skins.Controls
Imports DotNetNuke.UI.Skins.Controls.ModuleMessage


Namespace Services
    Public Class NotificationHelper

        Public Tabid As Integer
        Public ModuleID As Integer
        Public LocalResourceFile As String
        ''' <summary>
        ''' Captured once per instance from the current portal; GetUsersToNotify reads it, while
        ''' Notify fetches its own settings on each call.
        ''' </summary>
        Public PortalSettings As PortalSettings = GetPortalSettings()

        ''' <summary>
        ''' Kept private so callers must supply tab, module and resource file; chaining to it still
        ''' runs the field initializer above.
        ''' </summary>
        Private Sub New()

        End Sub

        Public Sub New(ByVal newTabId As Integer, ByVal newModuleId As Integer, ByVal newLocalResourceFile As String)
            Me.New()
            Tabid = newTabId
            ModuleID = newModuleId
            LocalResourceFile = newLocalResourceFile
        End Sub

        ''' <summary>
        ''' The result is keyed by message text, so the same text added twice keeps only one entry.
        ''' It is empty when there are no targets or when every send succeeded.
        ''' </summary>
        Public Function Notify(ByVal notifMessage As WorkflowAction, ByVal notifTargets As NotificationTarget, ByVal comments As CommentInfo, Optional ByVal author As UserInfo = Nothing, Optional ByVal contentInfo As ContentInfo = Nothing) As Dictionary(Of String, ModuleMessageType)
            Dim retMessages As New Dictionary(Of String, ModuleMessageType)
            Dim objPortalSettings As PortalSettings = GetPortalSettings()

            ' None returns an empty result before any resource, user or SMTP lookup.
            If notifTargets = NotificationTarget.None Then
                Return retMessages
            End If

            ' Resource keys come from the action's enum name: a member named X reads
            ' NotificationObject.X and NotificationContent.X from LocalResourceFile.
            Dim subject As String = Localization.GetString("NotificationObject." & notifMessage.ToString(), LocalResourceFile)
            Dim body As String = Localization.GetString("NotificationContent." & notifMessage.ToString(), LocalResourceFile)


            ' The base tag makes relative links in the HTML body resolve against the portal alias;
            ' AddHTTP adds the scheme when the alias lacks one.
            body = "<Base Href='" & AddHTTP(objPortalSettings.PortalAlias.HTTPAlias) & "'>" & vbCrLf & body

            Dim objModule As ModuleInfo = (New ModuleController).GetModule(ModuleID, Tabid, False)

            Dim objTab As TabInfo = (New TabController).GetTab(Tabid, objPortalSettings.PortalId, False)

            ' Defaults to the portal administrator, so the UserSender tokens and the AuthorOnly
            ' and SiteAdminOnly cases have a user to read.
            If author Is Nothing Then
                author = (New UserController).GetUser(objPortalSettings.PortalId, objPortalSettings.AdministratorId)
            End If

            ' Decoding first keeps pre-encoded text from being encoded twice: "&amp;" stays
            ' "&amp;", not "&amp;amp;". comments must not be Nothing.
            body = body.Replace("[Comments]", System.Web.HttpUtility.HtmlEncode(System.Web.HttpUtility.HtmlDecode(comments.Comment)))
            ' Builds an absolute page link by removing the '~' from the tab's app-relative URL and
            ' appending the rest to the alias.
            body = body.Replace("[url]", _
                                AddHTTP(objPortalSettings.PortalAlias.HTTPAlias) & _
                                ApplicationURL(Tabid).Replace("~", ""))


            ' Object tokens are replaced after the literal ones, so tokens inside the comment text
            ' are replaced too; Content tokens are registered only when a content item was passed.
            Dim tr As New Pelviza.DNN.Services.AdvancedTokenReplace(LocalResourceFile)
            tr.SetObjectReplace(author, "UserSender")
            tr.SetObjectReplace(objPortalSettings, "Portal")
            tr.SetObjectReplace(objTab, "Tab")

            If Not contentInfo Is Nothing Then
                tr.SetObjectReplace(contentInfo, "Content")
            End If

            body = tr.ReplaceAllTokens(body)
            subject = tr.ReplaceAllTokens(subject)


            ' Or evaluates both settings; if either is blank, nothing is sent and only this error
            ' comes back, in fixed English when the resource is missing.
            If Convert.ToString(HostSettings("SMTPServer")) = "" Or Convert.ToString(HostSettings("SMTPAuthentication")) = "" Then
                Dim emailNotConfiguredMessage As String = Localization.GetString("EmailNotConfigured.Message", LocalResourceFile)
                If emailNotConfiguredMessage = "" Then
                    emailNotConfiguredMessage = "Email Not Configured"
                End If
                retMessages(emailNotConfiguredMessage) = ModuleMessageType.RedError
                Return retMessages
            Else
                Dim SMTPAuthentication As String = Convert.ToString(HostSettings("SMTPAuthentication"))
                Dim adminusr As String = Convert.ToString(HostSettings("SMTPUsername"))
                Dim adminPW As String = Convert.ToString(HostSettings("SMTPPassword"))
                Dim SMTPServer As String = Convert.ToString(HostSettings("SMTPServer"))

                Dim localeEmailAddress As String = ""

                Dim usersToNotify As Hashtable = GetUsersToNotify(notifTargets, author)
                If usersToNotify.Count > 0 Then
                    For Each dicUsr As DictionaryEntry In usersToNotify
                        ' Each recipient gets a separate message from the portal's address. A
                        ' non-empty result is failure text, and identical texts from several
                        ' recipients collapse to one entry.
                        Dim sendResult As String = Mail.SendMail(GetPortalSettings().Email, dicUsr.Key.ToString, "", "", _
                                    MailPriority.Low, subject, _
                                    MailFormat.Html, New System.Text.UTF8Encoding, _
                         body, _
                         "", SMTPServer, SMTPAuthentication, adminusr, adminPW)
                        If Not String.IsNullOrEmpty(sendResult) Then
                            retMessages(sendResult) = ModuleMessageType.RedError
                        End If
                    Next
                Else
                    ' An empty table, such as from an unmatched target or approver roles without
                    ' users, gives a warning instead of an error.
                    Dim tNoRecipient As String = Localization.GetString("NoRecipient.Message", LocalResourceFile)
                    retMessages(tNoRecipient) = ModuleMessageType.YellowWarning
                End If
                Return retMessages
            End If


        End Function

        ''' <summary>
        ''' Matches one exact target value; any other value leaves the table empty. author must not
        ''' be Nothing for AuthorOnly or SiteAdminOnly.
        ''' </summary>
        Public Function GetUsersToNotify(ByVal notifTargets As Integer, Optional ByVal author As UserInfo = Nothing) As Hashtable
            Dim retMessages As New Hashtable

            Dim userCtrl As New UserController
            Dim objUserInfo As UserInfo

            Select Case notifTargets
                Case CType(NotificationTarget.AuthorOnly, Integer)
                    retMessages.Add(author.Membership.Email, author.DisplayName)

                Case CType(NotificationTarget.SiteAdminOnly, Integer)
                    If Not String.IsNullOrEmpty(PortalSettings.Email) Then
                        ' The portal address is stored under the author's display name and is
                        ' skipped when the portal has no e-mail.
                        retMessages.Add(PortalSettings.Email, author.DisplayName)
                    End If

                Case CType(NotificationTarget.ApproversOnly, Integer)

                    'get permission for Approver groups
                    Dim objPermCtrl As New ModulePermissionController
                    Dim strPermission As String = _
                        objPermCtrl.GetModulePermissions( _
                        objPermCtrl.GetModulePermissionsCollectionByModuleID(ModuleID, Tabid), _
                        WorkFlowPermissions.PermissionKey(WorkFlowPermission.Aprove))

                    ' The permission is parsed as semicolon-separated role names:
                    ' ';Editors;Approvers;' trims to 'Editors;Approvers' and splits into two;
                    ' empty pieces are skipped below.
                    Dim roles As String() = strPermission.Trim(";"c).Split(";"c)


                    For Each tRole As String In roles
                        If Not String.IsNullOrEmpty(tRole) Then
                            For Each objUserRoleInfo As UserRoleInfo In _
                                    DotNetNuke.Security.Roles.RoleProvider.Instance.GetUserRolesByRoleName(PortalSettings.PortalId, tRole)


                                objUserInfo = UserController.GetUser(GetPortalSettings().PortalId, objUserRoleInfo.UserID, True)

                                ' A user in several approver roles is mailed once, under the
                                ' display name from the first role reached.
                                If Not retMessages.ContainsKey(objUserInfo.Membership.Email) Then
                                    retMessages.Add(objUserInfo.Membership.Email, objUserInfo.DisplayName)
                                End If
                            Next
                        End If
                    Next
            End Select
            Return retMessages
        End Function
    End Class
End Namespace
