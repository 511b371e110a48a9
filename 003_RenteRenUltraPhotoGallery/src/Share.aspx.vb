Imports DotNetNuke.Services.Mail
Imports DotNetNuke.Entities.Users
Imports DotNetNuke.Services.Localization
Imports System.Web.UI.WebControls

''' <summary>
''' Page that emails a link to one photo or album. It fills the sender's mail template from resource
''' strings and sends it with the host's SMTP settings.
''' </summary>
Public Class Share
	Inherits AspxPageBase

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	Protected WithEvents lnkLogo As HyperLink
	Protected WithEvents lblEmailToText As System.Web.UI.WebControls.Label
	Protected WithEvents lblEmailToHelp As System.Web.UI.WebControls.Label
	Protected WithEvents txtEmailTo As System.Web.UI.WebControls.TextBox
	Protected WithEvents lblYourNameText As System.Web.UI.WebControls.Label
	Protected WithEvents lblYourNameHelp As System.Web.UI.WebControls.Label
	Protected WithEvents txtYourName As System.Web.UI.WebControls.TextBox
	Protected WithEvents lblMessageText As System.Web.UI.WebControls.Label
	Protected WithEvents lblMessageHelp As System.Web.UI.WebControls.Label
	Protected WithEvents txtPersonalMessage As System.Web.UI.WebControls.TextBox
	Protected WithEvents cmdSend As System.Web.UI.WebControls.Button
	Protected WithEvents imgThumbnail As System.Web.UI.WebControls.Image
	Protected WithEvents lblSendResult As System.Web.UI.WebControls.Label

	'NOTE: The following placeholder declaration is required by the Web Form Designer.
	'Do not delete or move it.
	Private designerPlaceholderDeclaration As System.Object

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	Protected WithEvents tblForm As System.Web.UI.HtmlControls.HtmlTable
	Protected WithEvents tblResult As System.Web.UI.HtmlControls.HtmlTable
	Public PortalName As String
	Protected WithEvents RequiredFieldValidator1 As System.Web.UI.WebControls.RequiredFieldValidator
	''' <summary>
	''' Close is set on every request, while PortalName is set only on a first load with an album id
	''' that is not negative.
	''' </summary>
	Public Close As String

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Close = Localization.GetString("Close", LocalResourceFile)
		If Page.IsPostBack = False Then
			Dim lbl As Label
			' Each label gets its text from the resource key stored in its own "resourcekey"
			' attribute.
			lbl = lblEmailToHelp : lbl.Text = Localization.GetString(lbl.Attributes("resourcekey"), LocalResourceFile)
			lbl = lblEmailToText : lbl.Text = Localization.GetString(lbl.Attributes("resourcekey"), LocalResourceFile)
			lbl = lblMessageHelp : lbl.Text = Localization.GetString(lbl.Attributes("resourcekey"), LocalResourceFile)
			lbl = lblMessageText : lbl.Text = Localization.GetString(lbl.Attributes("resourcekey"), LocalResourceFile)
			lbl = lblYourNameHelp : lbl.Text = Localization.GetString(lbl.Attributes("resourcekey"), LocalResourceFile)
			lbl = lblYourNameText : lbl.Text = Localization.GetString(lbl.Attributes("resourcekey"), LocalResourceFile)
			cmdSend.Text = Localization.GetString(cmdSend.Attributes("resourcekey"), LocalResourceFile)
			' Prefilled only on first load, so text the user edits survives the postback from
			' cmdSend.
			txtPersonalMessage.Text = Localization.GetString("PersonalMessage", LocalResourceFile)

			Dim intAlbumId As Integer
			intAlbumId = Utility.SafeToInt(Request.QueryString.Item("AlbumId"))
			' A negative album id disables sending. An id of zero still enables the button, but
			' cmdSend_Click then exits without mailing because it needs an album id above zero.
			If intAlbumId < 0 Then
				cmdSend.Enabled = False
			Else
				lnkLogo.ImageUrl = Me.ResolveUrl(PortalSettings.HomeDirectory & PortalSettings.LogoFile)
				' Any non-empty "nologo" value hides the logo.
				If Request.QueryString.Item("nologo") <> "" Then lnkLogo.Visible = False
				PortalName = PortalSettings.PortalName
			End If
			Dim objUser As UserInfo
			objUser = UserController.GetCurrentUserInfo
			If Not (objUser Is Nothing) Then
				txtYourName.Text = objUser.DisplayName
			End If
		End If
	End Sub

	Private Sub cmdSend_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSend.Click
		Dim strThumbImgSrc As String
		' The view switches to the result table first, so every path below, the early exit
		' included, leaves the result table showing.
		tblForm.Visible = False
		tblResult.Visible = True
		Dim intPhoto As Integer
		Dim intAlbum As Integer
		intAlbum = Utility.SafeToInt(Request.QueryString.Item("AlbumId"))
		intPhoto = Utility.SafeToInt(Request.QueryString.Item("PhotoId"))
		Dim strSourceSubject As String = Localization.GetString("MailSubject", LocalResourceFile)
		Dim strSourceBody As String = Localization.GetString("MailBody", LocalResourceFile)
		Dim objPhotoInfo As PhotoInfo
		Dim objAlbumInfo As AlbumInfo
		' Both ids above zero take the photo branch. Only an album id above zero takes the album
		' branch. Anything else ends with no mail sent.
		If intPhoto > 0 And intAlbum > 0 Then
			objAlbumInfo = AlbumController.Get(intAlbum)
			objPhotoInfo = PhotoController.Get(intPhoto)
			' A photo whose Src is a URL uses its stored TnSrc. Otherwise the path is built as
			' home directory, album ServerPath_Left, "/thumbs/" and Src; for example "/Portals/0/"
			' & "Trip" & "/thumbs/" & "a.jpg" gives "/Portals/0/Trip/thumbs/a.jpg" before
			' EnsureUrlPrefix.
			If Utility.IsURL(objPhotoInfo.Src) Then
				strThumbImgSrc = objPhotoInfo.TnSrc
			Else
				strThumbImgSrc = EnsureUrlPrefix(PortalSettings.HomeDirectory & AlbumController.Get(objAlbumInfo.ItemId).ServerPath_Left & "/thumbs/" & objPhotoInfo.Src)
			End If
			' The ImageUrl must be set before ProcessToken, because the [THUMBNAIL] token reads
			' imgThumbnail.ImageUrl.
			imgThumbnail.ImageUrl = strThumbImgSrc
			ProcessToken(strSourceSubject, objPhotoInfo)
			ProcessToken(strSourceBody, objPhotoInfo, True)

		ElseIf intAlbum > 0 Then
			objAlbumInfo = AlbumController.Get(intAlbum)
			' An album with no logo hides the image. The album overload of ProcessToken checks
			' that visibility to blank out the thumbnail tokens.
			If objAlbumInfo.Logo <> "" Then
				strThumbImgSrc = PortalSettings.HomeDirectory & AlbumController.Get(objAlbumInfo.ItemId).ServerPath_Left & "/tn/" & objAlbumInfo.Logo
				imgThumbnail.ImageUrl = strThumbImgSrc
			Else
				imgThumbnail.Visible = False
			End If
			ProcessToken(strSourceSubject, objAlbumInfo)
			ProcessToken(strSourceBody, objAlbumInfo, True)
		Else
			Exit Sub
		End If

		Dim strResult As String = ""

		' The SMTP values come from the host settings table. Convert.ToString turns a missing
		' entry into an empty string.
		Dim objSettings As System.Collections.Hashtable = CurrentPortalSettings.HostSettings
		Dim strServer As String = Convert.ToString(objSettings("SMTPServer"))
		Dim strAuthentication As String = Convert.ToString(objSettings("SMTPAuthentication"))
		Dim strUsername As String = Convert.ToString(objSettings("SMTPUsername"))
		Dim strPassword As String = Convert.ToString(objSettings("SMTPPassword"))
		Try
			strResult = Mail.SendMail(CurrentPortalSettings.Email, _
			txtEmailTo.Text.Replace(vbCrLf, ";"), "", _
			strSourceSubject, strSourceBody, "", "Html", _
			strServer, strAuthentication, strUsername, strPassword)
			' An empty return from SendMail counts as success; any other text is shown after the
			' failure message.
			If strResult = "" Then
				lblSendResult.Text = Localization.GetString("Success", LocalResourceFile)
			Else
				lblSendResult.Text = Localization.GetString("Failure", LocalResourceFile) & "<p class=NormalRed>" & strResult
			End If
		Catch ex As Exception
			DotNetNuke.Services.Exceptions.Exceptions.LogException(ex)
			lblSendResult.Text = Localization.GetString("Failure", LocalResourceFile)
		End Try

	End Sub

	''' <summary>
	''' HTML-encodes text and also turns apostrophes into "&amp;#39;". Because the body builds
	''' single-quoted attributes such as the img src, "O'Neil" becomes "O&amp;#39;Neil". Nothing
	''' becomes an empty string.
	''' </summary>
	Private Function EncodeForMail(ByVal strValue As String) As String
		If strValue Is Nothing Then Return ""
		Return Server.HtmlEncode(strValue).Replace("'", "&#39;")
	End Function

	''' <summary>
	''' Fills tokens in place through ByRef. The subject gets only [TITLE] and [SENDER], with the
	''' sender name left unencoded. The body also gets encoded sender and message text, the
	''' description as stored, the thumbnail, the logo and a photo link.
	''' </summary>
	Private Sub ProcessToken(ByRef strString As String, ByVal objPhotoInfo As PhotoInfo, Optional ByVal IsBody As Boolean = False)
		If strString.IndexOf("[TITLE]") >= 0 Then
			strString = strString.Replace("[TITLE]", objPhotoInfo.SafeTitle)
		End If
		If strString.IndexOf("[SENDER]") >= 0 Then
			Dim strSender As String = txtYourName.Text
			If IsBody Then strSender = EncodeForMail(strSender)
			strString = strString.Replace("[SENDER]", strSender)
		End If
		If IsBody Then
			If strString.IndexOf("[DESCRIPTION]") >= 0 Then
				strString = strString.Replace("[DESCRIPTION]", objPhotoInfo.Description)
			End If
			If strString.IndexOf("[PERSONALMESSAGE]") >= 0 Then
				strString = strString.Replace("[PERSONALMESSAGE]", EncodeForMail(txtPersonalMessage.Text))
			End If
			If strString.IndexOf("[THUMBNAIL]") >= 0 Then
				strString = strString.Replace("[THUMBNAIL]", "<img border='0' src='" & imgThumbnail.ImageUrl & "'>")
			End If
			If strString.IndexOf("[PORTALLOGOURL]") >= 0 Then
				strString = strString.Replace("[PORTALLOGOURL]", EnsureUrlPrefix(CurrentPortalSettings.HomeDirectory & CurrentPortalSettings.LogoFile))
			End If
			' The link is built from the GalleryUrl query value and then encoded; for example,
			' "/Gallery.aspx" with album 3 and photo 7 gives
			' "/Gallery.aspx?AlbumId=3&amp;PhotoId=7".
			Dim strPhotoLinkUrl As String = EncodeForMail(Request.QueryString.Item("GalleryUrl") & "?AlbumId=" & objPhotoInfo.AlbumId.ToString & "&PhotoId=" & objPhotoInfo.ItemId.ToString)
			If strString.IndexOf("[PHOTOLINK]") >= 0 Then
				strString = strString.Replace("[PHOTOLINK]", strPhotoLinkUrl)
			Else
				' Without a [PHOTOLINK] token, the link is appended as a new paragraph, so every
				' body carries it.
				strString &= "<p>" & strPhotoLinkUrl
			End If
		End If
	End Sub

	''' <summary>
	''' Album version of the photo overload. It uses Title instead of SafeTitle, also accepts
	''' [THUMBNAILURL], and links by AlbumId alone.
	''' </summary>
	Private Sub ProcessToken(ByRef strString As String, ByVal objAlbumInfo As AlbumInfo, Optional ByVal IsBody As Boolean = False)
		If strString.IndexOf("[TITLE]") >= 0 Then
			strString = strString.Replace("[TITLE]", objAlbumInfo.Title)
		End If
		If strString.IndexOf("[SENDER]") >= 0 Then
			Dim strSender As String = txtYourName.Text
			If IsBody Then strSender = EncodeForMail(strSender)
			strString = strString.Replace("[SENDER]", strSender)
		End If
		If IsBody Then
			If strString.IndexOf("[DESCRIPTION]") >= 0 Then
				strString = strString.Replace("[DESCRIPTION]", objAlbumInfo.Description)
			End If
			If strString.IndexOf("[PERSONALMESSAGE]") >= 0 Then
				strString = strString.Replace("[PERSONALMESSAGE]", EncodeForMail(txtPersonalMessage.Text))
			End If
			' Both thumbnail tokens become the same img tag. When cmdSend_Click has hidden the
			' image because the album has no logo, both are removed.
			If strString.IndexOf("[THUMBNAIL]") >= 0 Or strString.IndexOf("[THUMBNAILURL]") >= 0 Then
				If imgThumbnail.Visible Then
					strString = strString.Replace("[THUMBNAILURL]", "<img border='0' src='" & imgThumbnail.ImageUrl & "'>").Replace("[THUMBNAIL]", "<img border='0' src='" & imgThumbnail.ImageUrl & "'>")
				Else
					strString = strString.Replace("[THUMBNAILURL]", "").Replace("[THUMBNAIL]", "")
				End If
			End If
			If strString.IndexOf("[PORTALLOGOURL]") >= 0 Then
				strString = strString.Replace("[PORTALLOGOURL]", EnsureUrlPrefix(CurrentPortalSettings.HomeDirectory & CurrentPortalSettings.LogoFile))
			End If
			' For example, "/Gallery.aspx" with album 3 gives "/Gallery.aspx?AlbumId=3". This link
			' fills [PHOTOLINK] or is appended when that token is absent.
			Dim strAlbumLinkUrl As String = EncodeForMail(Request.QueryString.Item("GalleryUrl") & "?AlbumId=" & objAlbumInfo.ItemId.ToString)
			If strString.IndexOf("[PHOTOLINK]") >= 0 Then
				strString = strString.Replace("[PHOTOLINK]", strAlbumLinkUrl)
			Else
				strString &= "<p>" & strAlbumLinkUrl
			End If
		End If
	End Sub

End Class
