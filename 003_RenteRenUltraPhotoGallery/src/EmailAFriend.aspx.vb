Imports System
Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Security

Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Services.Mail
Imports DotNetNuke.Entities
Imports DotNetNuke.Entities.Portals
Imports DotNetNuke.Entities.Users
Imports DotNetNuke.Entities.Modules

''' <summary>
''' Handles a query-string request to email a friend a link to one photo, and writes only a
''' localized status string to the response. Page_Load checks the photo id and the recipient
''' address, then loads the photo and its album. It fills the localized subject and body templates
''' through ProcessToken and sends an HTML mail from the portal's address. ProcessToken rewrites its
''' string argument by reference and, for the body only, adds a link to the photo. Exceptions in the
''' send path are logged and reported as invalid input.
''' </summary>
Public Class EmailAFriend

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

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim PhotoId As Integer = Utility.SafeParse(Request.QueryString("PhotoId"))

        ' Any id of zero or below stops the request before any lookup is made.
        If PhotoId <= 0 Then
            Response.Write(Localization.GetString("InvalidInput", LocalResourceFile))

            Return
        End If

        Dim ToEmailAddress As String = Utility.SafeToString(Request.QueryString("ToEmailAddress"))
        Dim YourEmailAddress As String = Utility.SafeToString(Request.QueryString("YourEmailAddress"))
        Dim strSubject As String = Localization.GetString("MailSubject", LocalResourceFile)
        Dim YourPersonalNote As String = Utility.ProcessFlashText(Utility.SafeToString(Request.QueryString("YourPersonalNote")))

        ' IndexOf returns -1 when there is no "@" and 0 when it comes first, so both "friend.com"
        ' and "@friend.com" are rejected. This is the only address check, so "a@" still passes.
        If ToEmailAddress.IndexOf("@") <= 0 Then
            Response.Write(Localization.GetString("InvalidEmailAddress", LocalResourceFile))

            Return
        End If

        Try
            Dim strBody As String = Localization.GetString("MailBody", LocalResourceFile)
            Dim YourRealEmailAddress As String
            ' The email read has its own Try so that a failure here leaves an empty string rather
            ' than aborting the whole send.
            Try
                YourRealEmailAddress = GetCurrentUserInfo().Membership.Email
            Catch ex As Exception
                YourRealEmailAddress = ""
            End Try

            Dim objPhotoInfo As PhotoInfo = PhotoController.Get(PhotoId)

            ' A missing photo must return here, because the album lookup below needs the photo's
            ' AlbumId.
            If objPhotoInfo Is Nothing Then
                Response.Write(Localization.GetString("InvalidInput", LocalResourceFile))

                Return
            End If

            Dim objAlbumInfo As AlbumInfo = AlbumController.Get(objPhotoInfo.AlbumId)

            If YourEmailAddress = "" Then
                YourEmailAddress = YourRealEmailAddress
            End If

            'process token within both title and body
            ProcessToken(strSubject, objPhotoInfo, objAlbumInfo, False)
            ProcessToken(strBody, objPhotoInfo, objAlbumInfo, True)

            ' The note is substituted after the token pass, so tokens typed into the note are left
            ' unexpanded.
            strBody = strBody.Replace("[PERSONALNOTE]", YourPersonalNote)

            Dim dicHostConfig As Hashtable
            dicHostConfig = PortalController.GetCurrentPortalSettings().HostSettings
            Dim strSmtp As String = Convert.ToString(dicHostConfig("SMTPServer"))
            Dim strAuthentication As String = Convert.ToString(dicHostConfig("SMTPAuthentication"))
            Dim strUsername As String = Convert.ToString(dicHostConfig("SMTPUsername"))
            Dim strPassword As String = Convert.ToString(dicHostConfig("SMTPPassword"))

            ' The From address is the portal's configured email, and the body format is "Html".
            Mail.SendMail(PortalController.GetCurrentPortalSettings().Email, ToEmailAddress, "", strSubject, strBody, "", "Html", "", "", "", "")

            Response.Write(Localization.GetString("MessageSent", LocalResourceFile))
        Catch exc As Exception

            ' Any failure in the lookups, token processing or sending shows the user the same
            ' InvalidInput text as a bad photo id.
            DotNetNuke.Services.Exceptions.Exceptions.LogException(exc)
            Response.Write(Localization.GetString("InvalidInput", LocalResourceFile))

            Return
        End Try

    End Sub

    Protected Function GetCurrentUserInfo() As UserInfo
        Return DotNetNuke.Entities.Users.UserController.GetCurrentUserInfo
    End Function

    ''' <summary>
    ''' Each token is replaced only when it is present, which also skips the portal and module
    ''' lookups when their tokens are absent. String.Replace replaces every occurrence of a token.
    ''' </summary>
    Private Sub ProcessToken(ByRef strString As String, ByVal objPhotoInfo As PhotoInfo, ByVal objAlbumInfo As AlbumInfo, ByVal IsBody As Boolean)
        If strString.IndexOf("[PORTALTITLE]") >= 0 Then
            Dim objPortalInfo As New PortalController
            strString = strString.Replace("[PORTALTITLE]", objPortalInfo.GetPortal(objAlbumInfo.PortalId).PortalName)
        End If

        If strString.IndexOf("[PHOTOID]") >= 0 Then
            strString = strString.Replace("[PHOTOID]", objPhotoInfo.ItemId.ToString)
        End If

        If strString.IndexOf("[PHOTOTITLE]") >= 0 Then
            ' A blank or whitespace-only title falls back to the localized AlternativePhotoTitle.
            If objPhotoInfo.Title.Trim = "" Then
                strString = strString.Replace("[PHOTOTITLE]", Localization.GetString("AlternativePhotoTitle", LocalResourceFile))
            Else
                strString = strString.Replace("[PHOTOTITLE]", objPhotoInfo.Title)
            End If
        End If

        If strString.IndexOf("[PHOTODESCRIPTION]") >= 0 Then
            strString = strString.Replace("[PHOTODESCRIPTION]", objPhotoInfo.Description)
        End If

        If strString.IndexOf("[PHOTOAVERAGERATING]") >= 0 Then
            strString = strString.Replace("[PHOTOAVERAGERATING]", objPhotoInfo.AverageRating.ToString)
        End If

        If strString.IndexOf("[PHOTOCREATEDDATE]") >= 0 Then
            strString = strString.Replace("[PHOTOCREATEDDATE]", objPhotoInfo.CreatedDate.ToShortDateString)
        End If

        If strString.IndexOf("[ALBUMTITLE]") >= 0 Then
            strString = strString.Replace("[ALBUMTITLE]", objAlbumInfo.Title)
        End If

        If strString.IndexOf("[ALBUMDESCRIPTION]") >= 0 Then
            strString = strString.Replace("[ALBUMDESCRIPTION]", objAlbumInfo.Description)
        End If

        If strString.IndexOf("[SENDER]") >= 0 Then
            Dim strSender As String = ""
            Dim objUserInfo As UserInfo = GetCurrentUserInfo()
            ' A user with UserID above zero is shown as "DisplayName(email)". Otherwise the
            ' YourEmailAddress query value is read again here and used as the sender.
            If objUserInfo.UserID > 0 Then
                strSender = objUserInfo.DisplayName & "(" & objUserInfo.Membership.Email & ")"
            Else
                strSender = Utility.SafeToString(Request.QueryString("YourEmailAddress"))
            End If

            ' Only the body is HTML-encoded, because only the body is rendered as HTML.
            If IsBody Then
                strSender = HttpUtility.HtmlEncode(strSender)
            End If

            strString = strString.Replace("[SENDER]", strSender)
        End If

        If IsBody Then
            Dim intAlbumModuleId As Integer = objAlbumInfo.ModuleId
            Dim objModuleController As New ModuleController
            ' The module that owns the album supplies the tab that the link navigates to.
            Dim objAlbumModule As ModuleInfo = objModuleController.GetModule(intAlbumModuleId, -1)
            Dim AlbumTabID As Integer = objAlbumModule.TabID

            Dim strLinkURL As String = DotNetNuke.Common.Globals.NavigateURL(AlbumTabID, "", New String() {"AlbumId=" & objAlbumInfo.ItemId.ToString & "&PhotoId=" & objPhotoInfo.ItemId.ToString})

            ' A relative result such as "/Default.aspx?AlbumId=3&PhotoId=7" is made absolute with
            ' the request's host and port, so the link works from a mail client.
            If Not strLinkURL.StartsWith("http://") AndAlso Not strLinkURL.StartsWith("https://") Then
                strLinkURL = "http://" & Request.Url.Authority & strLinkURL
            End If

            ' Encoding turns the "&" between the query parameters into "&amp;" so the link is
            ' valid inside the HTML body.
            strLinkURL = HttpUtility.HtmlEncode(strLinkURL)

            ' If the template has no [PHOTOURL] token, the link is appended after a "<p>", so
            ' every body carries it.
            If strString.IndexOf("[PHOTOURL]") >= 0 Then
                strString = strString.Replace("[PHOTOURL]", strLinkURL)
            Else
                strString &= "<p>" & strLinkURL
            End If
        End If
    End Sub

End Class
