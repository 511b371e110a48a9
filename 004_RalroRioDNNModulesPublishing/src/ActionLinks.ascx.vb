Imports RalroRio.DNN.Modules.Publishing.BLL
Imports RalroRio.DNN.Modules.Publishing.DAL
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Entities.Modules.Actions
Imports System.Web.UI.WebControls
Imports System.Collections.Generic
Imports System.IO
Imports System.Web.UI

''' <summary>
''' User control that shows the article action links (email, print, share, recommend) and sends the
''' email form on the server. A containing page or control sets ArticleID and the Show* flags, and
''' Page_Load applies them to the panels.
''' </summary>
Public Class _ActionLinks
    Inherits DotNetNuke.Entities.Modules.PortalModuleBase
    Private Const control_name As String = "ActionLinks.ascx"

#Region " Web Form Designer Generated Code "

    Protected updateEmailWrapper As Panel
    Protected ltlShareThisScript As Literal
    Protected linkRecommend As System.Web.UI.HtmlControls.HtmlAnchor
    Protected phEmail As PlaceHolder
    Protected phPrint As PlaceHolder
    Protected pnlShareThis As Panel
    Protected pnlRecommend As Panel
    Protected tbFromAddress As TextBox
    Protected tbMessage As TextBox
    Protected tbToAddress As TextBox
    Protected pnlEmail As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected phErrorMessage As PlaceHolder
    Protected pnlMessageContainer As Panel

#End Region

#Region " Private Members "

    ''' <summary>
    ''' A value of -1 means not set. In that case the ArticleID getter reads the value that
    ''' Page_Load saved in ViewState.
    ''' </summary>
    Private _articleID As Integer = -1 ' article to show associated links for
    Private _printTemplate As String

    Private _showEmail As Boolean
    Private _showPrint As Boolean
    Private _showShareThis As Boolean
    Private _showRecommendArticle As Boolean

#End Region

#Region " Public Properties "

    Public Property ArticleID() As Integer
        Get
            ' A field value of 0 or more is returned as is. Otherwise the ViewState copy is used,
            ' and CType of a missing entry gives 0. Example: a first request with ArticleID=42
            ' saves 42. A later postback whose parameters lack ArticleID leaves the field at -1,
            ' so the getter returns 42 from ViewState.
            If _articleID >= 0 Then
                Return _articleID
            End If
            Return CType(ViewState("ArticleID"), Integer)
        End Get
        Set(ByVal Value As Integer)
            _articleID = Value
        End Set
    End Property

    Public Property PrintTemplate() As String
        Get
            Return _printTemplate
        End Get
        Set(ByVal Value As String)
            _printTemplate = Value
        End Set
    End Property

    Public Property ShowEmail() As Boolean
        Get
            Return _showEmail
        End Get
        Set(ByVal Value As Boolean)
            _showEmail = Value
        End Set
    End Property
    Public Property ShowPrint() As Boolean
        Get
            Return _showPrint
        End Get
        Set(ByVal Value As Boolean)
            _showPrint = Value
        End Set
    End Property
    Public Property ShowShareThis() As Boolean
        Get
            Return _showShareThis
        End Get
        Set(ByVal Value As Boolean)
            _showShareThis = Value
        End Set
    End Property
    Public Property ShowRecommendArticle() As Boolean
        Get
            Return _showRecommendArticle
        End Get
        Set(ByVal Value As Boolean)
            _showRecommendArticle = Value
        End Set
    End Property


#End Region

#Region " Event Handlers "

    ''' <summary>
    ''' This runs in Init so the ScriptManager exists before updateEmailWrapper is wrapped. The
    ''' wrapping lets the email form's postback refresh only that area.
    ''' </summary>
    Protected Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'Create the Ajax Script Manager (if not already created in the base page)
        If DotNetNuke.Framework.AJAX.IsInstalled Then
            DotNetNuke.Framework.AJAX.RegisterScriptManager()
            'Update the Ajax Panels Rendering Element
            DotNetNuke.Framework.AJAX.WrapUpdatePanelControl(updateEmailWrapper, True)
        End If
    End Sub

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)

        'Put user code to initialize the page here
        Dim intArticleID As Integer

        ' A numeric ArticleID in the request parameters overrides any value set from outside. A
        ' missing or non-numeric one leaves the current value alone.
        If Integer.TryParse(Request.Params("ArticleID"), intArticleID) Then
            ArticleID = intArticleID
        End If
        ' The resolved ID is saved on every load, so later postbacks can recover it through the
        ' getter when the field is still -1.
        ViewState("ArticleID") = ArticleID
        ' In this module, language resources
        ' will shared across the other controls
        LocalResourceFile = ResolveUrl(Common.PathToArticleDetail & "Controls/App_LocalResources/ActionLinks")


        ' Two portal-level settings make up the share widget: ShareThisButton holds the script and
        ' ShareThisLink holds the HTML.
        Dim settingShareThisScript As InfoGlobalSettings = New ControllerGlobalSettings().GetGlobalSettingByNameDB(PortalId, Common.GlobalSettingsKeys.ShareThisButton.ToString)
        Dim strhareThisScript As String = ""
        Dim settingShareThisHTML As InfoGlobalSettings = New ControllerGlobalSettings().GetGlobalSettingByNameDB(PortalId, Common.GlobalSettingsKeys.ShareThisLink.ToString)
        Dim strhareThisHTML As String = ""

        ' A setting that is missing or holds only whitespace counts as empty. A non-empty value is
        ' kept untrimmed.
        If Not settingShareThisScript Is Nothing AndAlso Not String.IsNullOrEmpty(settingShareThisScript.SettingValue.Trim) Then
            strhareThisScript = settingShareThisScript.SettingValue
        End If
        If Not settingShareThisHTML Is Nothing AndAlso Not String.IsNullOrEmpty(settingShareThisHTML.SettingValue.Trim) Then
            strhareThisHTML = settingShareThisHTML.SettingValue
        End If

        ' The script comes first and the HTML second, inside one div. If both are empty, the
        ' literal keeps whatever its markup gave it.
        If ((strhareThisScript.Length > 0) Or (strhareThisHTML.Length > 0)) Then
            ltlShareThisScript.Text = "<div class='linkShareThis'>" & strhareThisScript & strhareThisHTML & "</div>"
        End If

        ' Any href from the markup is replaced with a call to the client function
        ' recommendArticle, for example javascript:recommendArticle('42'). ActionLinksRecommend
        ' registers that function.
        linkRecommend.Attributes.Remove("href")
        linkRecommend.Attributes.Add("href", "javascript:recommendArticle('" & ArticleID.ToString & "')")

        ' The Show* flags are applied only on the first request. Postbacks, such as the send-email
        ' click, do not read them again.
        If Not Page.IsPostBack Then
            phEmail.Visible = ShowEmail
            phPrint.Visible = ShowPrint
            pnlShareThis.Visible = ShowShareThis
            pnlRecommend.Visible = ShowRecommendArticle
        End If

    End Sub

    ''' <summary>
    ''' Sends the email form on the server. It fills two text templates, mails them through DNN's
    ''' mail service, then shows either the error message or the confirmation.
    ''' </summary>
    Protected Sub btnSendEmail_Click(ByVal sender As Object, ByVal e As EventArgs)
        'check again for good luck
        If Page.IsValid Then
            'things needed to send email. Get them from host settings
            Dim _mailServer As String
            Dim _mailUsername As String
            Dim _mailPassword As String
            Dim _mailSSL As String
            Dim _mailAuthentication As String

            ' The SMTP details come from the DNN host settings, not from this module.
            _mailServer = CStr(HostSettings.Item("SMTPServer"))
            _mailAuthentication = CStr(HostSettings.Item("SMTPAuthentication"))
            _mailPassword = CStr(HostSettings.Item("SMTPPassword"))
            _mailUsername = CStr(HostSettings.Item("SMTPUsername"))
            _mailSSL = CStr(HostSettings.Item("SMTPEnableSSL"))

            Dim strError As String = "error"

            ' This holds the portal name, not an address. It fills the (portal) placeholder in the
            ' body.
            Dim strHostEmail As String = Me.PortalSettings.PortalName
            Dim strFromEmail As String = Server.HtmlEncode(tbFromAddress.Text.Trim)

            ' The current request URL is used as the article link inserted into the body.
            Dim strTitle As String = Request.Url.ToString
            ' Both templates are read from files resolved against this control's folder on every
            ' send. A missing file throws here, before any mail goes out.
            Dim strSubject As String = File.ReadAllText(Server.MapPath(ResolveUrl("email_subject.txt")))
            strSubject = strSubject.Replace("(fromEmail)", strFromEmail)

            Dim strBody As String = File.ReadAllText(Server.MapPath(ResolveUrl("email_body.txt")))
            strBody = strBody.Replace("(fromEmail)", strFromEmail).Replace("(articleLink)", strTitle).Replace("(portal)", strHostEmail).Replace("(userMessage)", Server.HtmlEncode(tbMessage.Text.Trim))

            ' The from and to fields are HTML-encoded before use, and the body goes out as plain
            ' text. A non-empty return value is treated as an error text.
            strError = DotNetNuke.Services.Mail.Mail.SendMail(Server.HtmlEncode(tbFromAddress.Text.Trim), Server.HtmlEncode(tbToAddress.Text.Trim), "", strSubject, strBody, "", DotNetNuke.Services.Mail.MailFormat.Text.ToString, _mailServer, _mailAuthentication, _mailUsername, _mailPassword)

            ' The class email_form without hidden is the class showEmailPanel uses to show the
            ' form. Setting it keeps the form open with the error message beside it.
            If Not String.IsNullOrEmpty(strError) Then
                pnlEmail.Attributes("class") = "email_form"
                phErrorMessage.Visible = True

            Else
                Dim intArticleID As Integer
                ' The email counter goes up only when the request parameters hold a numeric
                ' ArticleID. The value passed is the resolved ArticleID property.
                If Integer.TryParse(Request.Params("ArticleID"), intArticleID) Then
                    Dim _controllerArticle As ControllerArticle = New ControllerArticle
                    _controllerArticle.IncrementNumberOfEmails(ArticleID, PortalId)
                End If
                ' After a successful send, the inputs are cleared and the confirmation panel is
                ' shown.
                tbFromAddress.Text = ""
                tbToAddress.Text = ""
                tbMessage.Text = ""
                pnlMessageContainer.Visible = True
            End If
        End If
    End Sub
#End Region

#Region " Private Methods "

#End Region

End Class
