Imports RenteRen.UltraPhotoGallery.Components

Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization

Imports System.Collections
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports System.Globalization
Imports System.Web.HttpServerUtility
Imports DotNetNuke.UI.Utilities
Imports DotNetNuke.Entities.Modules.Actions

''' <summary>
''' User control for photo comments. Page_Load only sets up panels and client scripts. Posting,
''' listing and deleting comments all arrive as client callbacks in RaiseClientAPICallbackEvent,
''' which hands the listing work to ToFriendlyVersion to build the HTML.
''' </summary>
MustInherit Public Class Response

    Inherits GlbControlBase
    Implements DotNetNuke.Entities.Modules.IActionable
    Implements IClientAPICallbackEventHandler

    ''' <summary>
    ''' Page_Load sets these on the first request only. Signed-in users never see the name/e-mail
    ''' inputs. Guests see lblLoginToComment in place of the post panel when the AllowComments
    ''' setting is "Registered".
    ''' </summary>
    Protected pnlNameEmail As System.Web.UI.WebControls.Panel
    Protected pnlPostComment As System.Web.UI.WebControls.Panel
    Protected lblLoginToComment As System.Web.UI.WebControls.Label

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

#Region " Properties "

#End Region

#Region " Event "

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            If Not Page.IsPostBack Then
                ' Only a positive UserId counts as signed in here. Any other value takes the guest
                ' branch, where AllowComments decides whether posting is offered at all.
                If UserId > 0 Then
                    pnlNameEmail.Visible = False
                Else
                    Select Case Me("AllowComments")
                        Case "Registered"
                            If UserId <= 0 Then
                                pnlPostComment.Visible = False
                                lblLoginToComment.Visible = True
                            End If

                    End Select
                End If
            End If
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
        ' This runs on every request, postbacks included, and outside the Try. DHTML-capable
        ' browsers also get the dnn, dnn_xml and dnn_xmlhttp client namespaces, which carry the
        ' xmlhttp callbacks served by RaiseClientAPICallbackEvent. Event.js is registered for
        ' every browser.
        If ClientAPI.BrowserSupportsFunctionality(ClientAPI.ClientFunctionality.DHTML) Then
            RegisterScriptLibrary("onLoad.js")
            ClientAPI.RegisterClientReference(Page, ClientAPI.ClientNamespaceReferences.dnn)
            ClientAPI.RegisterClientReference(Page, ClientAPI.ClientNamespaceReferences.dnn_xml)
            ClientAPI.RegisterClientReference(Page, ClientAPI.ClientNamespaceReferences.dnn_xmlhttp)
        End If
        RegisterScriptLibrary("Event.js")
    End Sub

#End Region

#Region " Optional Interfaces "

    ''' <summary>
    ''' Adds a single menu action that opens the ModuleSettings edit control. It needs Edit access,
    ''' is visible and opens in the same window.
    ''' </summary>
    Public ReadOnly Property ModuleActions() As ModuleActionCollection Implements DotNetNuke.Entities.Modules.IActionable.ModuleActions
        Get
            Dim Actions As New ModuleActionCollection
            Actions.Add( _
                GetNextActionID, _
                Localize("ModuleSettings.Action"), _
                "ModuleSettings.Action", _
                "", "", _
                EditUrl("ModuleSettings"), _
                False, _
                DotNetNuke.Security.SecurityAccessLevel.Edit, _
                True, _
                False)

            Return Actions
        End Get
    End Property

#End Region

    ''' <summary>
    ''' The callback argument is a "|"-separated list whose first field names the event. "post"
    ''' takes photo id|comment|name|email, and the name and email fields are read only for guests.
    ''' "load" takes photo id|page. "delete" takes comment id. Unknown events, and "post" once its
    ''' mail is sent, return an empty string.
    ''' </summary>
    Public Function RaiseClientAPICallbackEvent(ByVal eventArgument As String) As String Implements DotNetNuke.UI.Utilities.IClientAPICallbackEventHandler.RaiseClientAPICallbackEvent
        Dim args = eventArgument
        Dim a As String() = args.Split("|"c)
        Dim eventName As String = a(0)

        Select Case eventName
            Case "post"
                Dim AllowComments = Me("AllowComments")
                ' SafeParse turns the photo id field into an integer before it is stored as the
                ' comment's PhotoId and used to look up the photo for the notification.
                Dim IID As Integer = Utility.SafeParse(a(1))
                Dim strComment As String = a(2)

                ' replace simplified quotes here
                If strComment.IndexOf("[QUOTE]") >= 0 Then
                    strComment = strComment.Replace("[QUOTE]", "<div class='UVGQuote'>")
                    strComment = strComment.Replace("[/QUOTE]", "</div>")
                End If

                Dim objComment As New CommentInfo
                ' Guests are refused here too, not just hidden by Page_Load, when only registered
                ' users may comment. For signed-in users, the name and e-mail come from their
                ' account rather than from the callback fields.
                If UserId < 0 Then
                    If AllowComments = "Registered" Then
                        Return ""
                    End If
                    objComment.UserFullName = a(3)
                    objComment.Email = a(4)
                    'We need to pass the user info to client for next time to remember input.
                    Session("UserBasicInfo") = a(3) & "%" & a(4) & "%"
                Else
                    objComment.UserFullName = UserInfo.DisplayName
                    objComment.Email = UserInfo.Email
                End If

                objComment.Comment = strComment
                objComment.UserId = UserId
                objComment.UserIP = Request.ServerVariables("REMOTE_ADDR")
                objComment.PhotoId = IID
                CommentController.Add(objComment)

                ' The notification goes to the e-mail of the user who created the photo. If that
                ' user is not found, emailTo stays Nothing and only the Notification setting's
                ' addresses, if any, are appended.
                Dim objPhoto = PhotoController.Get(objComment.PhotoId)
                Dim emailTo As String
                Dim u = DotNetNuke.Entities.Users.UserController.GetUser(PortalSettings.PortalId, objPhoto.CreatedByUser, False)
                If u IsNot Nothing Then emailTo = u.Email

                Dim settings As Hashtable = PortalSettings.HostSettings
                Dim SMTPServer = Convert.ToString(settings("SMTPServer"))
                Dim SMTPAuthentication = Convert.ToString(settings("SMTPAuthentication"))
                Dim SMTPUsername = Convert.ToString(settings("SMTPUsername"))
                Dim SMTPPassword = Convert.ToString(settings("SMTPPassword"))
                Dim unsubscribers As String = Convert.ToString(settings("UMGUnsubscribedUsers"))

                unsubscribers = "," & unsubscribers & ","
                ' By this point the comment is already saved. An empty or missing
                ' CommentNotification.txt only skips the e-mail.
                Dim body = Utility.ReadText(Server.MapPath(ModulePath & "/Texts/CommentNotification.txt"))
                If body = "" Then
                    Return ""
                End If
                body = body.Replace("[PORTALNAME]", PortalSettings.PortalName)
                body = body.Replace("[COMMENT]", FilterCommentMarkup(objComment.Comment))
                body = body.Replace("[VIDEOTITLE]", objPhoto.Title)
                body = body.Replace("[TIME]", System.DateTime.Now.ToString)
                ' Guests who gave no name are identified in the mail by their full REMOTE_ADDR.
                ' The comment list instead masks the last octet.
                If objComment.UserFullName <> "" Then
                    body = body.Replace("[USER]", Server.HtmlEncode(objComment.UserFullName))
                Else
                    body = body.Replace("[USER]", objComment.UserIP)
                End If
                If body.IndexOf("[EMAIL]") > 0 Then
                    body = body.Replace("[EMAIL]", Server.HtmlEncode(objComment.Email))
                End If

                ' The template's first line, up to the first CRLF, becomes the subject. Everything
                ' after it, starting with that CRLF, becomes the HTML body.
                Dim subject = body.Substring(0, body.IndexOf(vbCrLf))
                Dim content = body.Substring(subject.Length)
                Dim extraNotice = Me("Notification")
                If extraNotice <> "" Then
                    ' The Notification setting is appended after a comma, so it can hold one or
                    ' more comma-separated addresses.
                    emailTo = emailTo & "," & extraNotice
                End If

                DotNetNuke.Services.Mail.Mail.SendMail(PortalSettings.Email, emailTo, "", _
                                subject, content, "", _
                                "Html", "", "", "", "")
            Case "load"
                Dim IID As Integer = Utility.SafeParse(a(1))
                ' The second field is passed to ToFriendlyVersion as the zero-based page index.
                Dim isAdmin As Integer = Utility.SafeParse(a(2))
                Dim comments As ArrayList = CommentController.List(IID)
                Dim str As String = ToFriendlyVersion(comments, isAdmin)

                If UserId < 0 Then
                    Dim userBasicInfo As String = Session("UserBasicInfo")
                    If userBasicInfo <> "" Then
                        str = userBasicInfo & "|" & str
                    End If
                End If

                Return str
            Case "delete"
                ' Deletion is allowed only for users who can edit the module. The id is the
                ' comment ItemId, which the admin template's deleteComment link supplies.
                If Not Me.IsEditable Then Return ""
                Dim IID As Integer = Utility.SafeParse(a(1))
                CommentController.Delete(IID)
                Return ""
        End Select

        Return ""
    End Function

    ''' <summary>
    ''' Renders one page of comments as an HTML table, using Comment.Admin.txt or Comment.Normal.txt
    ''' as the row template. It then adds a pager when there is more than one page. For example,
    ''' with a page size of 10, 25 comments and page 2: Start is 20, uplimit is 30, Length stays 25,
    ''' rows 20 to 24 are shown, pages is 3, and the footer reads 21 to 25 of 25.
    ''' </summary>
    Public Function ToFriendlyVersion(ByVal objComments As ArrayList, ByVal page As Integer) As String
        Dim pageSize = Utility.SafeToInt(Me("CommentPageSize"))
        ' A negative CommentPageSize falls back to 10. A page size of 0 turns paging off, so every
        ' comment is listed on one page.
        If pageSize < 0 Then
            pageSize = 10
        End If

        Dim bPaging As Boolean = False
        Dim Start As Integer = 0
        Dim Length As Integer = objComments.Count
        If pageSize > 0 Then
            bPaging = True
            Start = pageSize * page
            Dim uplimit As Integer = Start + pageSize
            If uplimit < Length Then
                Length = uplimit
            End If
        End If

        Dim pages As Integer = 1
        If pageSize > 0 Then
            pages = CInt(Math.Ceiling(objComments.Count / pageSize))
        End If

        Dim isAdmin As Boolean = Me.IsEditable

        Dim GUEST As String = Me.Localize("Guest")
        Dim template As String
        If isAdmin Then
            template = Utility.ReadText(Server.MapPath(ModulePath & "/Texts/Comment.Admin.txt"))
        Else
            template = Utility.ReadText(Server.MapPath(ModulePath & "/Texts/Comment.Normal.txt"))
        End If

        Dim deleteImage As String = "<img src='" & Me.ResolveUrl("~/images/delete.gif") & "' border='0'>"

        Dim result As String = "<table width=100%>"
        Dim pageString As String = pages.ToString
        For c As Integer = Start To Length - 1
            result &= "<tr><td>"
            Dim objComment As CommentInfo = CType(objComments(c), CommentInfo)
            Dim str As String = template
            str = str.Replace("[ITEMID]", objComment.ItemId.ToString)
            str = str.Replace("[COMMENT]", FilterCommentMarkup(objComment.Comment.ToString))
            ' Only the admin template gets its [DELETE] token replaced. It becomes a link that
            ' calls deleteComment with the comment's ItemId.
            If isAdmin Then
                str = str.Replace("[DELETE]", "<a href='javascript:void(0)' onclick='deleteComment(" & objComment.ItemId.ToString & ")'>" & deleteImage & "</a>")
            End If
            If str.IndexOf("[AUTHORID]") >= 0 Then
                str = str.Replace("[AUTHORID]", objComment.UserId.ToString)
            End If
            If str.IndexOf("[EMAIL]") >= 0 Then
                str = str.Replace("[EMAIL]", Server.HtmlEncode(objComment.Email))
            End If
            If str.IndexOf("[AUTHOR]") >= 0 Then
                If objComment.UserFullName <> "" Then
                    str = str.Replace("[AUTHOR]", Server.HtmlEncode(objComment.UserFullName))
                Else
                    ' Guests without a name show as the localized Guest text followed by the
                    ' masked address, for example Guest(10.0.0.*).
                    str = str.Replace("[AUTHOR]", GUEST & "(" & ToProtectedIP(objComment.UserIP) & ")")
                End If
            End If
            If str.IndexOf("[AUTHOR_USERNAME]") >= 0 Then
                ' The username is looked up only for positive user ids. A lookup that finds no
                ' user also falls back to the Guest text.
                If (objComment.UserId > 0) Then
                    Dim objUser As Users.UserInfo = (New Users.UserController).GetUser(PortalId, objComment.UserId)
                    str = str.Replace("[AUTHOR_USERNAME]", If(objUser Is Nothing, GUEST, Server.HtmlEncode(objUser.Username)))
                Else
                    str = str.Replace("[AUTHOR_USERNAME]", GUEST)
                End If
            End If

            If str.IndexOf("[AVATAR") >= 0 Then
                ReplaceAvatar(str, PortalId, objComment.UserId)
            End If
            str = str.Replace("[CREATEDDATE]", Me.GetCreatedDate(objComment.CreatedDate))
            result &= str

            result &= "</td></tr>"
        Next

        If objComments.Count = 0 Then
            result &= "<tr><td class='Normal'>" & Me.Localize("NoComments")
            result &= "</td></tr>"
        End If

        If pages > 1 Then

            result &= "<tr><td align=right class=UVGCommentFooter><table width=100%><tr><td class=Normal>"
            Dim textInfo As String = Localize("XToYOfZ_Full")
            textInfo = textInfo.Replace("[X]", (Start + 1).ToString)
            textInfo = textInfo.Replace("[Y]", Length.ToString)
            textInfo = textInfo.Replace("[Z]", objComments.Count.ToString)
            result &= textInfo & "</td><td align=right class=Normal>"
            ' Page links pass zero-based indexes to showComment, the same numbering
            ' ToFriendlyVersion takes as page. The current page is shown as plain text.
            For p As Integer = 0 To pages - 1
                If p = page Then
                    result &= " " & (p + 1).ToString & " "
                Else
                    result &= " <a href='javascript:void(0)' onclick='showComment(" & p.ToString & ")'> " & (p + 1).ToString & " </a> "
                End If

            Next
            result &= "</td></tr><table></td></tr>"
        End If
        result &= "</table>"
        Return result
    End Function

    ''' <summary>
    ''' Runs the text through the DotNetNuke PortalSecurity input filter with the NoScripting flag
    ''' before it goes into comment HTML or the notification body.
    ''' </summary>
    Private Function FilterCommentMarkup(ByVal html As String) As String
        Return (New DotNetNuke.Security.PortalSecurity).InputFilter(html, DotNetNuke.Security.PortalSecurity.FilterFlag.NoScripting)
    End Function

    Public Function ToProtectedIP(ByVal ip As String) As String
        Dim addr As String() = ip.Split("."c)
        If addr.Length = 4 Then
            addr(3) = "*"
            Return Join(addr, ".")
        Else
            Return ""
        End If
    End Function

    Public Shared Function SafeReplace(ByVal strSource As String, ByVal strFind As String, ByVal strTo As String) As String
        ' Both an empty and a Nothing source return "", because VB's = treats Nothing as an empty
        ' string. Missing localized text therefore yields "" instead of an error.
        If strSource = "" Then
            Return ""
        End If
        Return strSource.Replace(strFind, strTo)
    End Function

    Public Function GetCreatedDate(ByVal d As Date) As String
        Return GetCreatedDate(d, SharedResourceFile)
    End Function

    ''' <summary>
    ''' Picks the coarsest unit that fits. Seconds, minutes and hours come from the elapsed seconds.
    ''' Weeks and months come from DateDiff's count of day boundaries crossed, and years from its
    ''' count of year boundaries crossed. CInt rounds to the nearest even number on halves, so 5400
    ''' seconds is 1.5 hours, which shows as 2. 20 days gives 2.86, which shows as 3 weeks. 28 days
    ''' is past 4 weeks, so it becomes CInt(0.93), which is 1 month.
    ''' </summary>
    Public Shared Function GetCreatedDate(ByVal d As Date, ByVal resourceFile As String) As String
        Dim result As String = ""
        Dim seconds As Long = DateDiff(DateInterval.Second, d, Date.Now)
        If seconds < 60 Then
            result = Localization.GetString("JustNow", resourceFile)
        Else
            If (seconds / 60) < 60 Then
                result = SafeReplace(Localization.GetString("XMinutesAgo", resourceFile), "[X]", CInt(seconds / 60).ToString)
            Else
                If (seconds / 60 / 60) < 24 Then
                    result = SafeReplace(Localization.GetString("XHoursAgo", resourceFile), "[X]", CInt(seconds / 60 / 60).ToString)
                Else
                    Dim days As Long = DateDiff(DateInterval.Day, d, Date.Now)
                    If days < 7 Then
                        result = SafeReplace(Localization.GetString("XDaysAgo", resourceFile), "[X]", days.ToString)
                    Else
                        If (days / 7) < 4 Then
                            result = SafeReplace(Localization.GetString("XWeeksAgo", resourceFile), "[X]", CInt(days / 7).ToString)
                        Else
                            If (days / 30) < 12 Then
                                result = SafeReplace(Localization.GetString("XMonthsAgo", resourceFile), "[X]", CInt(days / 30).ToString)
                            Else
                                Dim years As Long = DateDiff(DateInterval.Year, d, Date.Now)
                                result = SafeReplace(Localization.GetString("XYearsAgo", resourceFile), "[X]", years.ToString)
                            End If
                        End If
                    End If
                End If
            End If
        End If
        Return result
    End Function

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

End Class
