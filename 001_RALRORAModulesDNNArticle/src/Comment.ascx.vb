Imports System.Web
Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Framework
Imports DotNetNuke.Security
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Services.Mail

Partial Class ctlComment
    Inherits UserControlBase

#Region "Variables"
    ''' <summary>
    ''' Resource file name passed to Localization.GetResourceFile for every localized string in the
    ''' control, so all keys below resolve against this control's own resource file.
    ''' </summary>
    Dim Myfilename As String = "ctlComment.ascx"
    ''' <summary>
    ''' Backing store for Settings. The host must assign it before any settings-driven property is
    ''' read, because those getters index the table directly.
    ''' </summary>
    Private _Settings As Hashtable
    ''' <summary>
    ''' Created anew in every Page_Load and used by GetCommentContent, so comment rendering and
    ''' e-mail bodies depend on Load having run first.
    ''' </summary>
    Dim commenttoken As CommentTokenProcess
#End Region

#Region "Properties"
    Public Property Settings() As Hashtable
        Get
            Return _Settings
        End Get
        Set(ByVal Value As Hashtable)
            _Settings = Value
        End Set
    End Property

    ''' <summary>
    ''' Alerts default to on. A missing EnableCommentEmailAlert key yields True, and only a stored
    ''' False turns them off.
    ''' </summary>
    Public ReadOnly Property IsEmail() As Boolean
        Get
            Dim _IsEmail As Boolean = True
            If Not (Settings("EnableCommentEmailAlert") Is Nothing) Then
                _IsEmail = CType(Settings("EnableCommentEmailAlert"), Boolean)
            End If
            Return _IsEmail
        End Get
    End Property
    ''' <summary>
    ''' Uses the same default-on rule as IsEmail. SendEmail reads it to decide whether the article's
    ''' creator also receives the alert.
    ''' </summary>
    Public ReadOnly Property IsEmailToAuthor() As Boolean
        Get
            Dim _IsEmail As Boolean = True
            If Not (Settings("EnableCommentEmailAlertToAuthor") Is Nothing) Then
                _IsEmail = CType(Settings("EnableCommentEmailAlertToAuthor"), Boolean)
            End If
            Return _IsEmail
        End Get
    End Property


    ''' <summary>
    ''' Sets whether the comment section starts expanded on first render. It defaults to True when
    ''' the key is absent.
    ''' </summary>
    Public ReadOnly Property ExpandComment() As Boolean
        Get
            Dim _ExpandComment As Boolean = True
            If Not (Settings("ExpandComment") Is Nothing) Then
                _ExpandComment = CType(Settings("ExpandComment"), Boolean)
            End If
            Return _ExpandComment
        End Get
    End Property
    ''' <summary>
    ''' Recipient of the alert. An absent or empty CommentEmailAddress falls back to the portal
    ''' e-mail, and SendEmail also compares the author's address against this value.
    ''' </summary>
    Public ReadOnly Property EmailAddress() As String
        Get
            Dim _EmailAddress As String
            If Not (Settings("CommentEmailAddress") Is Nothing) AndAlso CType(Settings("CommentEmailAddress"), String) <> "" Then
                _EmailAddress = CType(Settings("CommentEmailAddress"), String)
            Else
                _EmailAddress = PortalSettings.Email
            End If
            Return _EmailAddress
        End Get
    End Property
    ''' <summary>
    ''' Sender for both alert messages. An absent or empty setting falls back to the portal e-mail,
    ''' just as EmailAddress does.
    ''' </summary>
    Public ReadOnly Property FromEmailAddress() As String
        Get
            Dim _FromEmailAddress As String
            If Not (Settings("CommentFromEmailAddress") Is Nothing) AndAlso CType(Settings("CommentFromEmailAddress"), String) <> "" Then
                _FromEmailAddress = CType(Settings("CommentFromEmailAddress"), String)
            Else
                _FromEmailAddress = PortalSettings.Email
            End If
            Return _FromEmailAddress
        End Get
    End Property

    ''' <summary>
    ''' Body template for the alert, falling back to the localized EmailTemplate.Text. If that also
    ''' comes back empty, GetCommentContent substitutes CommentTemplate.
    ''' </summary>
    Public ReadOnly Property EmailTemplate() As String
        Get
            Dim _EmailTemplate As String
            If Not (Settings("CommentEmailTemplate") Is Nothing) AndAlso CType(Settings("CommentEmailTemplate"), String) <> "" Then
                _EmailTemplate = CType(Settings("CommentEmailTemplate"), String)
            Else
                _EmailTemplate = Localization.GetString("EmailTemplate.Text", Localization.GetResourceFile(Me, Myfilename))
            End If
            Return _EmailTemplate
        End Get
    End Property

    ''' <summary>
    ''' The subject is treated as a template too. SendEmail runs it through GetCommentContent, so
    ''' tokens in the subject are filled the same way as in the body.
    ''' </summary>
    Public ReadOnly Property EmailSubject() As String
        Get
            Dim _EmailSubject As String
            If Not (Settings("CommentEmailSubject") Is Nothing) AndAlso CType(Settings("CommentEmailSubject"), String) <> "" Then
                _EmailSubject = CType(Settings("CommentEmailSubject"), String)
            Else
                _EmailSubject = Localization.GetString("CommentEmailSubject.Text", Localization.GetResourceFile(Me, Myfilename))
            End If
            Return _EmailSubject
        End Get
    End Property

    ''' <summary>
    ''' Display template for each comment, resolved by GetTemplate from the template type and file
    ''' settings. The localized text is the default and Templates/CommentTemplate is the folder for
    ''' template files. GetCommentContent uses it when no template is passed in.
    ''' </summary>
    Public ReadOnly Property CommentTemplate() As String
        Get
            Dim _CommentTemplate As String = GetTemplate(Settings, "CommentTemplateTemplateTypeSetting", "CommentTemplateTemplateFileSetting", "CommentTemplate", Localization.GetString("CommentTemplate.Text", Localization.GetResourceFile(Me, Myfilename)), TemplateSourceDirectory & "/Templates/CommentTemplate/", Server)
            Return _CommentTemplate
        End Get
    End Property

    ''' <summary>
    ''' Kept in ViewState so it survives postbacks. It returns Null.NullInteger when never set,
    ''' which makes InitComment hide the whole control.
    ''' </summary>
    Public Property ItemID() As Integer
        Get
            If Not (ViewState("ItemID") Is Nothing) Then
                Return Integer.Parse(ViewState("ItemID").ToString)
            Else
                Return Null.NullInteger
            End If
        End Get
        Set(ByVal Value As Integer)
            ViewState("ItemID") = Value
        End Set
    End Property

    ''' <summary>
    ''' An empty string means no role restriction, because CanMakeComment only checks roles when
    ''' this value is non-empty.
    ''' </summary>
    Public ReadOnly Property CommentRoles() As String
        Get
            Dim _CommentRoles As String
            If Not (Settings("CommentRoles") Is Nothing) AndAlso CType(Settings("CommentRoles"), String) <> "" Then
                _CommentRoles = CType(Settings("CommentRoles"), String)
            Else
                _CommentRoles = ""
            End If
            Return _CommentRoles
        End Get
    End Property

    ''' <summary>
    ''' Roles that grant CanEdit in addition to IsEditable.
    ''' </summary>
    Public ReadOnly Property ApproveCommentRoles() As String
        Get
            Dim _ApproveCommentRoles As String
            If Not (Settings("ApproveCommentRoles") Is Nothing) AndAlso CType(Settings("ApproveCommentRoles"), String) <> "" Then
                _ApproveCommentRoles = CType(Settings("ApproveCommentRoles"), String)
            Else
                _ApproveCommentRoles = ""
            End If
            Return _ApproveCommentRoles
        End Get
    End Property

    ''' <summary>
    ''' Backed by the visibility of the trComment row instead of ViewState, so reading it reports
    ''' the row's current state.
    ''' </summary>
    Public Property EnableComment() As Boolean
        Get
            Return trComment.Visible
        End Get
        Set(ByVal Value As Boolean)
            trComment.Visible = Value
        End Set
    End Property

    ''' <summary>
    ''' When True, the cookie left after posting no longer blocks further comments. It defaults to
    ''' False.
    ''' </summary>
    Public Property AllowMultiComment() As Boolean
        Get
            If Not (ViewState("AllowMultiComment") Is Nothing) Then
                Return Boolean.Parse(ViewState("AllowMultiComment").ToString)
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            ViewState("AllowMultiComment") = Value
        End Set
    End Property

    ''' <summary>
    ''' When True, the list includes hidden comments and a new comment from this user is stored
    ''' visible.
    ''' </summary>
    Public Property IsEditable() As Boolean
        Get
            If Not (ViewState("IsEditable") Is Nothing) Then
                Return CType(ViewState("IsEditable"), Boolean)
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            ViewState("IsEditable") = Value
        End Set
    End Property

    Public ReadOnly Property CanEdit() As Boolean
        Get
            Return IsEditable Or PortalSecurity.IsInRoles(ApproveCommentRoles)
        End Get
    End Property

    ''' <summary>
    ''' When True, a new comment is stored visible and counted. Otherwise only editors or the
    ''' article's creator bypass moderation.
    ''' </summary>
    Public Property IsAutoApprove() As Boolean
        Get
            If Not (ViewState("IsAutoApprove") Is Nothing) Then
                Return CType(ViewState("IsAutoApprove"), Boolean)
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            ViewState("IsAutoApprove") = Value
        End Set
    End Property

    Public Property ModuleID() As Integer
        Get
            If Not (ViewState("ModuleID") Is Nothing) Then
                Return CType(ViewState("ModuleID"), Integer)
            Else
                Return Null.NullInteger
            End If
        End Get
        Set(ByVal Value As Integer)
            ViewState("ModuleID") = Value
        End Set
    End Property

    Public Property TabID() As Integer
        Get
            If Not (ViewState("TabID") Is Nothing) Then
                Return CType(ViewState("TabID"), Integer)
            Else
                Return Null.NullInteger
            End If
        End Get
        Set(ByVal Value As Integer)
            ViewState("TabID") = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns Null.NullInteger when unset. InitComment treats negative values as anonymous, while
    ''' EnableCaptcha treats any non-null value as logged in.
    ''' </summary>
    Public Property UserID() As Integer
        Get
            If Not (ViewState("UserID") Is Nothing) Then
                Return CType(ViewState("UserID"), Integer)
            Else
                Return Null.NullInteger
            End If
        End Get
        Set(ByVal Value As Integer)
            ViewState("UserID") = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored in ViewState, so the assigned object has to survive ViewState serialization. It is
    ''' passed through to the token processor when comments are rendered.
    ''' </summary>
    Public Property User() As DotNetNuke.Entities.Users.UserInfo
        Get
            If Not (ViewState("Userinfo") Is Nothing) Then
                Return CType(ViewState("Userinfo"), DotNetNuke.Entities.Users.UserInfo)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal Value As DotNetNuke.Entities.Users.UserInfo)
            ViewState("Userinfo") = Value
        End Set
    End Property
    ''' <summary>
    ''' Net rule is role check And (no cookie Or AllowMultiComment). Example with no CommentRoles
    ''' and AllowMultiComment False: on a first visit there is no cookie, so CanMakeComment_Cookie
    ''' is True, _Cookie is False, Not _Cookie is True, and posting is allowed. After posting, the
    ''' cookie exists, so the helper returns False, both flags become True, both Nots are False, and
    ''' posting is blocked.
    ''' </summary>
    Public ReadOnly Property CanMakeComment() As Boolean
        Get
            Dim _CanMakeComment As Boolean = True

            Dim _CanMakeComment_Cookie As Boolean = False
            Dim _CanMakeComment_MultiComment As Boolean = True
            _CanMakeComment_Cookie = Not CanMakeComment_Cookie("_Comment")
            _CanMakeComment_MultiComment = Not AllowMultiComment
            If CommentRoles <> "" Then
                _CanMakeComment = _CanMakeComment And PortalSecurity.IsInRoles(CommentRoles)
            End If

            Return _CanMakeComment And (Not _CanMakeComment_Cookie Or Not _CanMakeComment_MultiComment)
        End Get
    End Property
    Public Property PortalID As Integer
        Get
            If Not (ViewState("PortalID") Is Nothing) Then
                Return CType(ViewState("PortalID"), Integer)
            Else
                Return Null.NullInteger
            End If
        End Get
        Set(ByVal value As Integer)
            ViewState("PortalID") = value
        End Set
    End Property


#End Region

#Region "Base Method"
    ''' <summary>
    ''' Labels are re-localized on every request, but InitComment runs only on the first load.
    ''' Postbacks rely on ViewState for the list and on the handlers below to rebind it.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        commenttoken = New CommentTokenProcess
        dshComment.Text = Localization.GetString("dshComment.Text", Localization.GetResourceFile(Me, Myfilename))
        plComment.Text = Localization.GetString("plComment.Text", Localization.GetResourceFile(Me, Myfilename))
        plCommentTitle.Text = Localization.GetString("plCommentTitle.Text", Localization.GetResourceFile(Me, Myfilename))
        plYourName.Text = Localization.GetString("plYourName.Text", Localization.GetResourceFile(Me, Myfilename))
        btnComment.Text = Localization.GetString("btnComment.Text", Localization.GetResourceFile(Me, Myfilename))
        CaptchaControl1.Text = Localization.GetString("CpatchaCode.Text", Localization.GetResourceFile(Me, Myfilename))
        lbEmail.Text = Localization.GetString("lbEmail.Text", Localization.GetResourceFile(Me, Myfilename))
        lbWebSite.Text = Localization.GetString("lbWebsite.Text", Localization.GetResourceFile(Me, Myfilename))
        If Not Page.IsPostBack Then
            InitComment()
        End If
    End Sub
#End Region

#Region "Method"
    ''' <summary>
    ''' Public so the host can call it after setting ItemID, ModuleID, PortalID, UserID and
    ''' Settings. lstComments_ItemCommand also calls it on postback, where the inner IsPostBack
    ''' check keeps what the visitor typed.
    ''' </summary>
    Public Sub InitComment()

        If Not Null.IsNull(ItemID) Then
            tbComment.Visible = CanMakeComment
            btnComment.Visible = CanMakeComment
            lbMessage.Visible = False
            ' Default texts and prefilled identity are written only on the first render, so
            ' rebinding after a list command does not overwrite user input.
            If Not Page.IsPostBack Then
                dshComment.IsExpanded = ExpandComment
                txtComment.Text = Localization.GetString("NewComment.Text", Localization.GetResourceFile(Me, Myfilename))
                txtTitle.Text = Localization.GetString("CommentTitle.Text", Localization.GetResourceFile(Me, Myfilename))
                ' Anonymous visitors (negative UserID) see the name, e-mail and website rows.
                ' Logged-in users have those fields filled from their account and hidden.
                If UserID < 0 Then
                    txtYourName.Text = Localization.GetString("DefaultUserName.Text", Localization.GetResourceFile(Me, Myfilename))
                    trName.Visible = True
                    trEmail.Visible = True
                    trWebsite.Visible = True
                Else
                    Dim userobj As New DotNetNuke.Entities.Users.UserController()
                    ' If the lookup returns Nothing, the text boxes keep their current text, but
                    ' the rows are still hidden.
                    Dim Userinfo As DotNetNuke.Entities.Users.UserInfo = userobj.GetUser(PortalID, UserID)
                    If Not (Userinfo Is Nothing) Then
                        txtYourName.Text = Userinfo.DisplayName
                        txtEmail.Text = Userinfo.Email
                        txtWebSite.Text = Userinfo.Profile.Website
                    End If
                    trName.Visible = False
                    trEmail.Visible = False
                    trWebsite.Visible = False
                End If
            End If
            'Process Comment List
            dshComment.Text = Localization.GetString("dshComment.Text", Localization.GetResourceFile(Me, Myfilename))
            Dim CommentController As New DNNArticleCommentController
            Dim CommentList As ArrayList
            ' Editors see hidden comments so they can approve them. Everyone else sees only
            ' visible ones.
            If IsEditable Then
                CommentList = CommentController.GetByDNNArticle(ItemID)
            Else
                CommentList = CommentController.GetNotHiddenByDNNArticle(ItemID)
            End If
            If CommentList.Count = 0 Then
                lbNoComment.Text = Localization.GetString("NoComments.Text", Localization.GetResourceFile(Me, Myfilename))
                lbNoComment.Visible = True
            Else
                lbNoComment.Visible = False
            End If


            lstComments.DataSource = CommentList
            lstComments.DataBind()

            ' When off, the captcha is both disabled and hidden, and CaptchValid then skips its
            ' check.
            CaptchaControl1.Enabled = EnableCaptcha
            CaptchaControl1.Visible = EnableCaptcha
        Else
            ' Without an article id, the control hides itself entirely.
            Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Starts from EnableCaptcha, which defaults to True. Logged-in users bypass it unless
    ''' DisableCapchaForLoginUser is stored as False. Example: UserID 7 with no disable key gives
    ''' True, so the property returns False. The same user with the key set to False gives True And
    ''' False = False, so it returns _EnableCaptcha. An anonymous user (Null.NullInteger) starts at
    ''' False and never bypasses.
    ''' </summary>
    Private ReadOnly Property EnableCaptcha() As Boolean
        Get
            Dim _EnableCaptcha As Boolean = True
            If Not (Settings("EnableCaptcha") Is Nothing) AndAlso CType(Settings("EnableCaptcha"), String) <> "" Then
                _EnableCaptcha = CType(Settings("EnableCaptcha"), Boolean)
            End If
            Dim DisableCapchaForLoginUser As Boolean
            DisableCapchaForLoginUser = Not Null.IsNull(UserID)
            If Not (Settings("DisableCapchaForLoginUser") Is Nothing) AndAlso CType(Settings("DisableCapchaForLoginUser"), String) <> "" Then
                DisableCapchaForLoginUser = DisableCapchaForLoginUser And CType(Settings("DisableCapchaForLoginUser"), Boolean)
            End If
            If DisableCapchaForLoginUser Then
                Return False
            Else
                Return _EnableCaptcha
            End If
        End Get
    End Property
    ''' <summary>
    ''' With the captcha off, this check always passes.
    ''' </summary>
    Private ReadOnly Property CaptchValid() As Boolean
        Get
            If EnableCaptcha Then
                Return CaptchaControl1.IsValid
            Else
                Return True
            End If
        End Get
    End Property
    Private Sub btnComment_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnComment.Click
        ' The captcha must pass and title, comment and name must all be non-empty. The default
        ' texts put in by InitComment count as non-empty. When the check fails, nothing is stored
        ' and no message is set.
        If CaptchValid And txtTitle.Text <> "" And txtComment.Text <> "" And txtYourName.Text <> "" Then
            Dim CommentController As New DNNArticleCommentController
            Dim NewComment As New DNNArticleCommentInfo
            ' Only the comment body goes through pubModule.Fliter. Title, name, e-mail and website
            ' are stored as entered.
            NewComment.Comment = pubModule.Fliter(txtComment.Text)
            NewComment.CreatedDate = Now
            NewComment.CreatedUserIP = Request.UserHostAddress
            NewComment.CreatedByUser = txtYourName.Text
            NewComment.Title = txtTitle.Text
            NewComment.DNNArticleID = ItemID
            ' Holds Null.NullInteger for anonymous posters.
            NewComment.CreatedByUserID = UserID
            NewComment.Email = txtEmail.Text
            NewComment.Website = txtWebSite.Text
            Dim _DNNArticleController As New DNNArticleController
            Dim _Processor As New TokenProcessor
            ' The article is loaded here so its creator and comment count can be checked and
            ' changed below.
            Dim ModuleInfo As DNNArticleInfo = _DNNArticleController.GetDNNArticle(ModuleID, ItemID)

            'Ensure the user have the admin role to auto approve from current moudule
            If IsAutoApprove Or IsEditable Or ModuleInfo.CreatedByUser = UserID Then
                ' A comment is visible at once when auto-approve is on, when the poster can edit,
                ' or when the poster created the article. Only these comments raise the stored
                ' count.
                NewComment.Hidden = False
                'Auto Change for Count
                If ModuleInfo.CommentNumber < 0 Then
                    ' A negative stored count is replaced by 1 instead of being incremented.
                    ModuleInfo.CommentNumber = 1
                Else
                    ModuleInfo.CommentNumber = ModuleInfo.CommentNumber + 1
                End If
            Else
                ' Hidden comments wait for the approve toggle in lstComments_ItemCommand, which
                ' recounts the visible comments.
                NewComment.Hidden = True
            End If
            ' The new ID is kept so the stored record can be reloaded for the activity message
            ' further down.
            Dim NewCommentID As Integer = CommentController.Add(NewComment)
            ' Set after Add, so the title only travels with the in-memory object into SendEmail's
            ' token processing.
            NewComment.ArticleTitle = ModuleInfo.Title
            ' The article is saved whether or not its count changed.
            _DNNArticleController.UpdateDNNArticle(ModuleInfo)
            txtComment.Text = ""

            If IsEditable Then
                lstComments.DataSource = CommentController.GetByDNNArticle(Me.ItemID)
            Else
                lstComments.DataSource = CommentController.GetNotHiddenByDNNArticle(Me.ItemID)
            End If
            lstComments.DataBind()

            ' Recorded so that CanMakeComment blocks another post from this browser for this user,
            ' module and item, unless AllowMultiComment is set.
            AddCookie("_Comment")
            ' The entry form is hidden for the rest of this response. A later first load
            ' recomputes its visibility from CanMakeComment.
            tbComment.Visible = False
            btnComment.Visible = False

            If Not NewComment.Hidden Then
                lbMessage.Text = Localization.GetString("Thank.Text", Localization.GetResourceFile(Me, Myfilename))
            Else
                lbMessage.Text = Localization.GetString("ThankApprove.Text", Localization.GetResourceFile(Me, Myfilename))
            End If
            lbMessage.Visible = True
            lbNoComment.Visible = False

            ' Alerts go out for both visible and hidden comments.
            SendEmail(NewComment)
            If pubModule.STUPInstalled() Then
                ' The comment is reloaded by ID so the activity message uses the persisted values.
                ' The link is built by the token processor from the article's view URL and title.
                NewComment = CommentController.Get(NewCommentID)
                Dim strLinkUrl As String = _Processor.ProcessTokens(ModuleInfo, "<a href=[VIEWURL]>[TITLE:50]</a>", pubModule.GetViewTabByModuleID(ModuleInfo.ModuleId), Settings, PortalSettings.HomeDirectory, -1, True, "dd/MM/yyyy")
                Dim strMessage As String = String.Format(Localization.GetString("AddComment.Text", Localization.GetResourceFile(Me, Myfilename)), NewComment.CreatedByUser, strLinkUrl, NewComment.Title)
                STUPAction.modSTUPActions.AddAction(STUPAction.modSTUPActions.STUP_Actions.ZLDNNDNNArticleCommentAdd, ModuleID, strMessage, UserID)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Body and subject are built once and reused for both recipients.
    ''' </summary>
    Private Sub SendEmail(ByVal obj As DNNArticleCommentInfo)
        If IsEmail Then
            Dim _EmailBody As String = GetCommentContent(obj, EmailTemplate)
            Dim _EmailSubject As String = GetCommentContent(obj, EmailSubject)

            If EmailAddress <> "" Then

                DotNetNuke.Services.Mail.Mail.SendMail(FromEmailAddress, EmailAddress, "", "", MailPriority.Normal, _
                    _EmailSubject, MailFormat.Html, System.Text.Encoding.UTF8, _EmailBody, _
                    "", "", "", "", "")
            End If
            ' The article is reloaded by item id to find its creator, and CreatedByUser is used as
            ' the user ID for the lookup.
            Dim DNNArticleInfo As DNNArticleInfo = (New DNNArticleController).GetDNNArticleByItemID(ItemID)
            Dim User As DotNetNuke.Entities.Users.UserInfo = (New DotNetNuke.Entities.Users.UserController).GetUser(PortalID, DNNArticleInfo.CreatedByUser)
            ' The author copy is skipped when the author's address equals the main recipient, so
            ' one person is not mailed twice. It is also skipped when IsEmailToAuthor is False.
            ' Unlike the first send, it does not depend on EmailAddress being non-empty.
            If Not (User Is Nothing) AndAlso User.Email <> EmailAddress AndAlso IsEmailToAuthor Then
                DotNetNuke.Services.Mail.Mail.SendMail(FromEmailAddress, User.Email, "", "", MailPriority.Normal, _
                    _EmailSubject, MailFormat.Html, System.Text.Encoding.UTF8, _EmailBody, _
                    "", "", "", "", "")

            End If
        End If
    End Sub
    ''' <summary>
    ''' Without a template argument it renders with CommentTemplate, while SendEmail passes its
    ''' e-mail templates instead. DataItem must convert to DNNArticleCommentInfo, or the CType
    ''' fails.
    ''' </summary>
    Protected Function GetCommentContent(ByVal DataItem As Object, Optional ByVal Temp As String = "") As String
        If Temp = "" Then Temp = CommentTemplate
        GetCommentContent = commenttoken.GetCommentContent(CType(DataItem, DNNArticleCommentInfo), Temp, PortalSettings, TabID, User)
    End Function
    ''' <summary>
    ''' CommandArgument must convert to a comment ID. "Delete" removes the comment and any other
    ''' command toggles Hidden.
    ''' </summary>
    Private Sub lstComments_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataListCommandEventArgs) Handles lstComments.ItemCommand
        Dim CommentCommentID As Integer
        CommentCommentID = CType(e.CommandArgument, Integer)
        Dim CommentController As New DNNArticleCommentController
        If e.CommandName = "Delete" Then
            CommentController.Delete(CommentCommentID)
        Else 'if "UnHide" is not hidden, hided
            Dim NewItemComment As DNNArticleCommentInfo = CommentController.Get(CommentCommentID)
            NewItemComment.Hidden = Not NewItemComment.Hidden
            CommentController.Update(NewItemComment)
        End If
        Dim ModuleController As DNNArticleController = New DNNArticleController()
        Dim DNNArticleInfo As DNNArticleInfo = ModuleController.GetDNNArticle(ModuleID, ItemID)
        ' The stored count is recomputed from the visible comments, replacing whatever the
        ' incremental updates in btnComment_Click produced. InitComment then rebinds the list.
        Dim CommentList As ArrayList = CommentController.GetNotHiddenByDNNArticle(ItemID)

        'Auto Change for Count
        DNNArticleInfo.CommentNumber = CommentList.Count
        ModuleController.UpdateDNNArticle(DNNArticleInfo)

        InitComment()

    End Sub
    ''' <summary>
    ''' Returns True when no cookie exists. With the cookie present, it returns AllowMultiComment.
    ''' Example key for UserID 5, ModuleID 12, ItemID 40 and key "_Comment":
    ''' User_5ModuleID_12ItemID_40_Comment.
    ''' </summary>
    Private Function CanMakeComment_Cookie(ByVal strkey As String) As Boolean
        Dim strCookie As String = "User_" & UserID.ToString & "ModuleID_" & ModuleID.ToString & "ItemID_" & ItemID.ToString & strkey
        If Request.Cookies(strCookie) Is Nothing Then
            Return True
        Else
            Return AllowMultiComment
        End If
    End Function
    ''' <summary>
    ''' Builds the same key format that CanMakeComment_Cookie reads. Setting the expiry to
    ''' DateTime.MaxValue keeps the cookie in the browser indefinitely.
    ''' </summary>
    Private Sub AddCookie(ByVal strkey As String)
        Dim strCookie As String = "User_" & UserID.ToString & "ModuleID_" & ModuleID.ToString & "ItemID_" & ItemID.ToString & strkey
        Dim objCookie As New HttpCookie(strCookie)
        objCookie.Value = "True"
        objCookie.Expires = DateTime.MaxValue
        Response.AppendCookie(objCookie)

    End Sub

    ''' <summary>
    ''' A hidden comment gets the "Approve" label and a visible one gets "UnApprove", matching the
    ''' toggle in lstComments_ItemCommand.
    ''' </summary>
    Protected Function GetApproveText(ByVal hidden As Boolean) As String
        If hidden = True Then
            Return Localization.GetString("Approve", Localization.GetResourceFile(Me, Myfilename))
        Else
            Return Localization.GetString("UnApprove", Localization.GetResourceFile(Me, Myfilename))
        End If
    End Function
    ''' <summary>
    ''' Hidden comments are styled NormalRed so pending items stand out, and visible ones use the
    ''' normal command style.
    ''' </summary>
    Protected Function GetApproveCSS(ByVal hidden As Boolean) As String
        If hidden = True Then
            Return "NormalRed"
        Else
            Return "CommandButton"
        End If
    End Function
#End Region

End Class
