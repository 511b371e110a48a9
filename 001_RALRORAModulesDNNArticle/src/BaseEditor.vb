' Supplies article editor controls with typed access to module settings and with the steps that
' run after an article is saved. Every setting property reads through ArticleSettings, which uses
' the current module's Settings when MyModuleID equals ModuleId and otherwise loads the settings
' of module MyModuleID, then falls back to a fixed or localized default when the key is missing.
' The edited article's id lives in view state through ItemID, and UpdateCategories, UpdateTags,
' UpdateRelatedArticles, SendEmail and the AddAction overloads all work on that id or on the
' passed article. The page to return to is kept in session state through ReturnURL and is filled
' from query string parameters by SetReturnURL.
Imports System
Imports System.Data
Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports DotNetNuke
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Framework
Imports DotNetNuke.Services.Mail
Imports DotNetNuke.Security
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Globals

Imports RALRORA.Modules.DNNArticle.STUPAction


''' <summary>
''' MustInherit, so it only runs as the base of a derived editor control, which supplies the portal
''' module members used below: Settings, ModuleId, TabId, UserId, PortalId and IsEditable.
''' </summary>
Public MustInherit Class BaseEditor
    Inherits Entities.Modules.PortalModuleBase

    ''' <summary>
    ''' Id of the module whose settings, tags and articles the editor works on. While it differs
    ''' from ModuleId, every read of ArticleSettings loads that module's settings again.
    ''' </summary>
    Public MyModuleID As Integer = Null.NullInteger
    ''' <summary>
    ''' Never assigned in this class, so CanApprove, CanAddContent and CanEditContent all return
    ''' False until a derived class sets it.
    ''' </summary>
    Protected Permission As DNNArticlePermission

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
    End Sub

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

#Region "Membership Properties"
#End Region

#Region "Protected Properties"
    '0:Always use List ; 1: Always Use Texbox ; 2: Allow both checkbox and textbox
    Protected ReadOnly Property UseTagCheckList() As Boolean
        Get
            ' Only the stored value "0" selects the check list. "1", "2" or any other value
            ' selects the text box, and a missing key falls back to the list.
            If ArticleSettings("TagEnter") IsNot Nothing Then
                If CType(ArticleSettings("TagEnter"), String) = "0" Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return True
            End If
        End Get
    End Property

    Protected ReadOnly Property AutoApprove() As Boolean
        Get
            Dim mReturn As Boolean = False

            ' A missing key gives False. A stored value must convert to Boolean, such as "True" or
            ' "False", otherwise CType throws.
            If ArticleSettings("AutoApprove") IsNot Nothing Then      
                mReturn = CType(ArticleSettings("AutoApprove"), Boolean)
            End If

            Return mReturn
        End Get
    End Property

    Protected ReadOnly Property TagNumber() As Integer
        Get
            ' CType of a missing entry gives Nothing, and VB compares Nothing equal to "", so both
            ' a missing and an empty setting return 5. A non-numeric value makes CInt throw.
            If CType(ArticleSettings("TagNumber"), String) <> "" Then
                Return CInt(ArticleSettings("TagNumber"))
            Else                                ' default of 5 tags
                Return 5
            End If
        End Get
    End Property

    Protected ReadOnly Property Email() As String
        Get
            ' A value that DotNetNuke's Null.IsNull treats as null gives an empty address rather
            ' than Nothing, so callers can compare the result with "" directly.
            If Not Null.IsNull(ArticleSettings("Email")) Then
                Return ArticleSettings("Email").ToString
            Else
                Return ""
            End If
        End Get
    End Property

    Protected ReadOnly Property DefaultContentTemplate() As String
        Get
            If Not Null.IsNull(ArticleSettings("DefaultContentTemplate")) Then
                Return ArticleSettings("DefaultContentTemplate").ToString
            Else
                Return ""
            End If
        End Get
    End Property

    Protected ReadOnly Property TemplateArticleID() As Integer
        Get
            ' Same pattern as TagNumber. A missing or empty setting gives Null.NullInteger, which
            ' makes TemplateArticle return Nothing instead of loading an article.
            If CType(ArticleSettings("TemplateArticleID"), String) <> "" Then
                Return CInt(ArticleSettings("TemplateArticleID"))
            Else
                Return Null.NullInteger
            End If
        End Get
    End Property

    Protected ReadOnly Property EmailTemplate() As String
        Get
            ' The choice between a stored template, a template file under the module's Templates
            ' folder and the localized default is made inside pubModule.GetTemplate. This property
            ' only supplies the three setting keys and the fallback text.
            Return pubModule.GetTemplate(ArticleSettings, "EmailTemplateTypeSetting", "EmailTemplateFileSetting", "EmailTemplate", Localization.GetString("DefaultEmailTemplate", LocalResourceFile), ModulePath & "Templates/", Server)
        End Get
    End Property

    Protected ReadOnly Property EmailSubject() As String
        Get
            ' Falls back to a localized string from the control's resource file rather than to an
            ' empty subject. The other subject and template properties below follow the same rule.
            If Not Null.IsNull(ArticleSettings("EmailSubject")) Then
                Return ArticleSettings("EmailSubject").ToString
            Else
                Return Localization.GetString("DefaultEmailSubject", LocalResourceFile)
            End If
        End Get
    End Property

    Protected ReadOnly Property NewArticleEmailSubject() As String
        Get
            If Not Null.IsNull(ArticleSettings("NewArticleEmailSubjectToAuthor")) Then
                Return ArticleSettings("NewArticleEmailSubjectToAuthor").ToString
            Else
                Return Localization.GetString("DefaultNewArticleEmailSubjectToAuthor", LocalResourceFile)
            End If
        End Get
    End Property

    Protected ReadOnly Property ContentManagementRoles() As String
        Get
            ' Guards against Nothing before the string test. An empty result is what
            ' CanSetFeatured passes to PortalSecurity.IsInRoles when no roles are configured.
            If ArticleSettings("ContentManagementRoles") IsNot Nothing AndAlso CType(ArticleSettings("ContentManagementRoles"), String) <> "" Then
                Return CType(ArticleSettings("ContentManagementRoles"), String)
            Else
                Return ""
            End If
        End Get
    End Property


    Protected ReadOnly Property NewArticleEmailTemplate() As String
        Get
            If Not Null.IsNull(ArticleSettings("NewArticleEmailTemplateToAuthor")) Then
                Return ArticleSettings("NewArticleEmailTemplateToAuthor").ToString
            Else
                Return Localization.GetString("DefaultNewArticleEmailTemplateToAuthor", LocalResourceFile)
            End If
        End Get

    End Property

    Protected ReadOnly Property ApprovedArticleEmailSubject() As String
        Get
            If Not Null.IsNull(ArticleSettings("ApprovedArticleEmailSubjectToAuthor")) Then
                Return ArticleSettings("ApprovedArticleEmailSubjectToAuthor").ToString
            Else
                Return Localization.GetString("DefaultApprovedArticleEmailSubjectToAuthor", LocalResourceFile)
            End If
        End Get
    End Property


    Protected ReadOnly Property ApprovedArticleEmailTemplate() As String
        Get
            If Not Null.IsNull(ArticleSettings("ApprovedArticleEmailTemplateToAuthor")) Then
                Return ArticleSettings("ApprovedArticleEmailTemplateToAuthor").ToString
            Else
                Return Localization.GetString("DefaultApprovedArticleEmailTemplateToAuthor", LocalResourceFile)
            End If
        End Get

    End Property

    Protected ReadOnly Property SubscribeModule() As Integer
        Get
            ' A non-numeric stored value makes the Integer conversion throw. A missing key gives
            ' Null.NullInteger, which SubscribeEmailSubject and SubscribeEmailTemplate test before
            ' touching another module.
            If ArticleSettings("SubScribeModule") IsNot Nothing Then
                Return CType(ArticleSettings("SubScribeModule"), Integer)
            Else
                Return Null.NullInteger
            End If
        End Get
    End Property

    Protected ReadOnly Property SubscribeEmailSubject() As String
        Get
            If Not Null.IsNull(SubscribeModule) Then
                Dim ObjModuleController As New Entities.Modules.ModuleController
                ' Reads the subject from the settings of module SubscribeModule, not from this
                ' editor's settings. If that module has no EmailSubject key, the result is
                ' Nothing.
                Return CType(ObjModuleController.GetModuleSettings(SubscribeModule)("EmailSubject"), String)
            Else
                Return ""
            End If
        End Get
    End Property

    Protected ReadOnly Property SubscribeEmailTemplate() As String
        Get
            If Not Null.IsNull(SubscribeModule) Then
                Dim ObjModuleController As New Entities.Modules.ModuleController
                Return CType(ObjModuleController.GetModuleSettings(SubscribeModule)("EmailTemplate"), String)
            Else
                Return ""
            End If
        End Get
    End Property

    Protected ReadOnly Property SubScribeRole() As String
        Get
            ' No default is applied, so a missing key returns Nothing. SendEmail's comparison with
            ' "" treats Nothing as empty, so in that case no role mail is sent.
            Return CType(ArticleSettings("EmailSubscribeRole"), String)
        End Get
    End Property

    Protected ReadOnly Property RoleSubscribeEmailSubject() As String
        Get
            ' The [TITLE] default and the one in RoleSubscribeEmailTemplate are placeholders that
            ' TokenProcessor fills in SendEmail.
            If CType(ArticleSettings("EmailSubscribeSubjectTemplate"), String) <> "" Then
                Return CType(ArticleSettings("EmailSubscribeSubjectTemplate"), String)
            Else
                Return "[TITLE]"
            End If
        End Get
    End Property

    Protected ReadOnly Property RoleSubscribeEmailTemplate() As String
        Get
            If CType(ArticleSettings("EmailSubscribeBodyTemplate"), String) <> "" Then
                Return CType(ArticleSettings("EmailSubscribeBodyTemplate"), String)
            Else
                Return "[TITLE]<br/>[CONTENT]"
            End If
        End Get
    End Property
    Protected ReadOnly Property IsSendEmail() As Boolean
        Get
            ' Handed to PubEditor.SendEmail together with all the other mail settings. A missing
            ' key means no mail from that call.
            If Not Null.IsNull(ArticleSettings("IsSendEmail")) Then
                Return CType(ArticleSettings("IsSendEmail"), Boolean)
            Else
                Return False
            End If
        End Get
    End Property
   
    Protected ReadOnly Property FilterJavascript() As Boolean
        Get
            ' Unlike most flags here, a missing key defaults to True.
            If Not Null.IsNull(ArticleSettings("FilterJavascript")) Then
                Return CType(ArticleSettings("FilterJavascript"), Boolean)
            Else
                Return True
            End If
        End Get
    End Property

#End Region


#Region "Public Properties"
    Public ReadOnly Property ArticleSettings() As Hashtable
        Get
            ' Every typed property goes through here. When the ids differ, each read calls
            ' GetModuleSettings afresh; for example, UseTagCheckList reads its key twice and so
            ' makes two calls.
            If ModuleId = MyModuleID Then
                Return Settings
            Else
                Dim objModuleControler As New Entities.Modules.ModuleController
                Return objModuleControler.GetModuleSettings(MyModuleID)
            End If
        End Get
    End Property

    Protected ReadOnly Property AllowPage() As Boolean
        Get
            ' As with the other Allow flags below, a missing key means the feature is allowed. A
            ' key that holds an empty string reaches the Boolean conversion, which throws, unlike
            ' AllowExtraField, which also checks for "".
            If ArticleSettings("AllowPage") IsNot Nothing Then
                Return CType(ArticleSettings("AllowPage"), Boolean)
            Else
                Return True
            End If
        End Get
    End Property

    Protected ReadOnly Property AllowVersion() As Boolean
        Get
            If ArticleSettings("AllowVersion") IsNot Nothing Then
                Return CType(ArticleSettings("AllowVersion"), Boolean)
            Else
                Return True
            End If
        End Get
    End Property

    Protected ReadOnly Property AllowRelatedArticle() As Boolean
        Get
            If ArticleSettings("AllowRelatedArticle") IsNot Nothing Then
                Return CType(ArticleSettings("AllowRelatedArticle"), Boolean)
            Else
                Return True
            End If
        End Get
    End Property
    Protected ReadOnly Property AllowSetPermission() As Boolean
        Get
            If ArticleSettings("AllowSetPermission") IsNot Nothing Then
                Return CType(ArticleSettings("AllowSetPermission"), Boolean)
            Else
                Return True
            End If
        End Get
    End Property

    Protected ReadOnly Property AllowAttachment() As Boolean
        Get
            If ArticleSettings("AllowAttachment") IsNot Nothing Then
                Return CType(ArticleSettings("AllowAttachment"), Boolean)
            Else
                Return True
            End If
        End Get
    End Property
    Protected ReadOnly Property AllowSEO() As Boolean
        Get
            If ArticleSettings("AllowSEO") IsNot Nothing Then
                Return CType(ArticleSettings("AllowSEO"), Boolean)
            Else
                Return True
            End If
        End Get
    End Property
    Protected ReadOnly Property AllowImage() As Boolean
        Get
            If ArticleSettings("AllowImage") IsNot Nothing Then
                Return CType(ArticleSettings("AllowImage"), Boolean)
            Else
                Return True
            End If
        End Get
    End Property

    Protected ReadOnly Property AllowRelatedURL() As Boolean
        Get
            If ArticleSettings("AllowRelatedURL") IsNot Nothing Then
                Return CType(ArticleSettings("AllowRelatedURL"), Boolean)
            Else
                Return True
            End If
        End Get
    End Property

    Protected ReadOnly Property AllowExtraField() As Boolean
        Get
            ' Checks for an empty string before converting, so both a missing and an empty value
            ' give True.
            If ArticleSettings("AllowExtraField") IsNot Nothing AndAlso CType(ArticleSettings("AllowExtraField"), String) <> "" Then
                Return CType(ArticleSettings("AllowExtraField"), Boolean)
            Else
                Return True
            End If
        End Get
    End Property

    Protected ReadOnly Property EditorMultiLanguageTab() As Integer
        Get
            ' Null.NullInteger here makes EnableMultiLanguage False whatever its own flag says.
            If ArticleSettings("EditorOfMultiLanguage") IsNot Nothing AndAlso CType(ArticleSettings("EditorOfMultiLanguage"), String) <> "" Then
                Return CType(ArticleSettings("EditorOfMultiLanguage"), Integer)
            Else
                Return Null.NullInteger
            End If
        End Get
    End Property

    Protected ReadOnly Property EnableMultiLanguage() As Boolean
        Get
            If ArticleSettings("EnableMultiLanguage") IsNot Nothing AndAlso CType(ArticleSettings("EnableMultiLanguage"), String) <> "" Then
                ' Both parts are required. For example, EnableMultiLanguage "True" with no
                ' EditorOfMultiLanguage tab gives True And False, which is False.
                Return (CType(ArticleSettings("EnableMultiLanguage"), Boolean) And Not Null.IsNull(EditorMultiLanguageTab))
            Else
                Return False
            End If
        End Get
    End Property

    Protected ReadOnly Property AutoFillSEOFields() As Boolean
        Get
            ' Defaults to False, while AutoUpdateSEOFields below defaults to True when missing or
            ' empty.
            If ArticleSettings("AutoFillSEOFields") IsNot Nothing AndAlso CType(ArticleSettings("AutoFillSEOFields"), String) <> "" Then
                Return CType(ArticleSettings("AutoFillSEOFields"), Boolean)
            Else
                Return False
            End If
        End Get
    End Property

    Protected ReadOnly Property AutoUpdateSEOFields() As Boolean
        Get
            If ArticleSettings("AutoUpdateSEOFields") IsNot Nothing AndAlso CType(ArticleSettings("AutoUpdateSEOFields"), String) <> "" Then
                Return CType(ArticleSettings("AutoUpdateSEOFields"), Boolean)
            Else
                Return True
            End If
        End Get
    End Property

    Protected ReadOnly Property SEOTitleTemplate() As String
        Get
            ' The fallback is a TokenProcessor placeholder string, not literal title text.
            If ArticleSettings("SEOTitleTemplate") IsNot Nothing AndAlso CType(ArticleSettings("SEOTitleTemplate"), String) <> "" Then
                Return CType(ArticleSettings("SEOTitleTemplate"), String)
            Else
                Return "[TITLE]"
            End If
        End Get
    End Property

    Protected ReadOnly Property SEODescriptionTemplate() As String
        Get
            If ArticleSettings("SEODescriptionTemplate") IsNot Nothing AndAlso CType(ArticleSettings("SEODescriptionTemplate"), String) <> "" Then
                Return CType(ArticleSettings("SEODescriptionTemplate"), String)
            Else
                Return "[DESCRIPTION:1000]"
            End If
        End Get
    End Property

    Public ReadOnly Property MaxVersionNumber() As Integer
        Get
            ' A missing or empty setting gives 10. A non-numeric value makes the Integer
            ' conversion throw.
            If ArticleSettings("MaxVersionNumber") IsNot Nothing AndAlso CType(ArticleSettings("MaxVersionNumber"), String) <> "" Then
                Return CType(ArticleSettings("MaxVersionNumber"), Integer)
            Else
                Return 10
            End If
        End Get
    End Property

    Protected ReadOnly Property TagFilter() As String
        Get
            ' Each character is a separate separator, because UpdateTags splits with
            ' TagFilter.ToCharArray. For example, ",;" splits "a,b;c" into a, b and c. The default
            ' is a single comma.
            If CType(ArticleSettings("TagFilter"), String) <> "" Then
                Return CType(ArticleSettings("TagFilter"), String)
            Else
                Return ","
            End If
        End Get
    End Property

    Public Property ItemID() As Integer
        Get
            ' Stored in ViewState so the id survives postbacks. A missing or empty entry gives
            ' Null.NullInteger, which UpdateCategories and UpdateTags treat as "no article yet"
            ' and skip all work.
            If ViewState("MyItemID") IsNot Nothing AndAlso CType(ViewState("MyItemID"), String) <> "" Then
                Return CType(ViewState("MyItemID"), Integer)
            Else
                Return Null.NullInteger
            End If
        End Get
        Set(ByVal Value As Integer)
            ViewState("MyItemID") = Value
        End Set
    End Property

    Protected Property ReturnURL() As String
        Set(ByVal value As String)
            ' The session key joins portal, tab, current module and user, then adds EditURL. For
            ' example, portal 0, tab 53, module 412 and user 7 give "0_53_412_7EditURL". The key
            ' uses ModuleId, not MyModuleID, so each editor instance on each tab keeps its own
            ' value.
            Session.Item(PortalId.ToString & "_" & TabId.ToString & "_" & ModuleId & "_" & UserId.ToString & "EditURL") = value
        End Set
        Get
            If Session.Item(PortalId.ToString & "_" & TabId.ToString & "_" & ModuleId & "_" & UserId.ToString & "EditURL") IsNot Nothing AndAlso CType(Session.Item(PortalId.ToString & "_" & TabId.ToString & "_" & ModuleId & "_" & UserId.ToString & "EditURL"), String) <> "" Then
                Return CType(Session.Item(PortalId.ToString & "_" & TabId.ToString & "_" & ModuleId & "_" & UserId.ToString & "EditURL"), String)
            Else
                ' With no stored URL, it returns to the tab that pubModule.GetTabIDByModuleID
                ' gives for MyModuleID.
                Return NavigateURL(pubModule.GetTabIDByModuleID(MyModuleID))
            End If
        End Get
    End Property

    Protected ReadOnly Property TemplateArticle() As DNNArticleInfo
        Get
            ' Loads the article from the controller on every read. Callers that use it more than
            ' once may want to keep the result.
            If Not Null.IsNull(TemplateArticleID) Then
                Dim objArticleConroller As New DNNArticleController
                Return objArticleConroller.GetDNNArticleByItemID(TemplateArticleID)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Protected ReadOnly Property DefaultUploadPath() As String
        Get
            ' Missing and empty settings both give "", because CType of Nothing compares equal to
            ' "".
            If CType(ArticleSettings("UploadFileDefaultPath"), String) <> "" Then
                Return CType(ArticleSettings("UploadFileDefaultPath"), String)
            Else
                Return ""
            End If
        End Get
    End Property

    Public ReadOnly Property CanApprove() As Boolean
        Get
            ' Checks against the current ItemID, so the answer can change after ItemID is set.
            If Permission Is Nothing Then
                Return False
            Else
                Return Permission.CanApprove(ItemID)
            End If
        End Get
    End Property

    Protected ReadOnly Property CanAddContent() As Boolean
        Get
            If Permission Is Nothing Then
                Return False
            Else
                ' Either right is enough: general permission to add articles, or the author status
                ' that Permission.IsAutohrozedAuthor reports.
                Return (Permission.CanAddArticle Or Permission.IsAutohrozedAuthor)
            End If
        End Get
    End Property

    Protected ReadOnly Property CanEditContent() As Boolean
        Get
            If Permission Is Nothing Then
                Return False
            Else
                Return (Permission.CanEdit(ItemID))
            End If
        End Get
    End Property


    Protected ReadOnly Property CanSetFeatured() As Boolean
        Get
            ' Does not use Permission. Module edit rights or membership in ContentManagementRoles
            ' are enough.
            Return (IsEditable Or PortalSecurity.IsInRoles(ContentManagementRoles))
        End Get
    End Property

#End Region


#Region "Protected Methods"
    ''' <summary>
    ''' Works in two stages. First it hands the article and every mail setting to
    ''' PubEditor.SendEmail, passing the current module's Settings. Then it mails each user of the
    ''' subscription role.
    ''' </summary>
    Protected Sub SendEmail(ByVal objDNNArticle As DNNArticleInfo, ByVal NewArticle As Boolean, ByVal JustApproved As Boolean)
        PubEditor.SendEmail(objDNNArticle, NewArticle, JustApproved, PortalSettings, Settings, IsSendEmail, Email, EmailSubject, EmailTemplate, NewArticleEmailSubject, NewArticleEmailTemplate, ApprovedArticleEmailSubject, ApprovedArticleEmailTemplate, SubscribeModule, SubscribeEmailSubject, SubscribeEmailTemplate)

        Dim FromAddress As String
        ' A missing setting becomes Nothing, which VB compares equal to "", so both a missing and
        ' an empty address fall back to the portal's email address.
        FromAddress = ArticleSettings("CommentFromEmailAddress")
        If FromAddress = "" Then
            FromAddress = PortalSettings.Email
        End If

        Dim Token As New TokenProcessor
        ' Role mail goes out only for a new article that is already approved, or for one approved
        ' in this save. For example, a new article awaiting approval sends nothing here; approving
        ' it later with JustApproved True sends it.
        If SubScribeRole <> "" And ((NewArticle And objDNNArticle.IsApproved) Or JustApproved) Then         'Send Email to Role
            Dim list As List(Of DotNetNuke.Entities.Users.UserInfo)
            list = pubModule.Recipients(PortalId, SubScribeRole)

            Dim msgSubject As String
            Dim msgBody As String
            Dim msgSendBody As String
            ' Tokens are filled once for all recipients. The body is HTML-decoded after token
            ' processing, while the subject is used as TokenProcessor returns it.
            msgBody = System.Web.HttpUtility.HtmlDecode( _
                      Token.ProcessTokens(objDNNArticle, RoleSubscribeEmailTemplate, _
                                        Null.NullInteger, Settings, PortalSettings.HomeDirectory, _
                                        -1, True, _
                                        "dd/MM/yyyy"))
            msgSubject = Token.ProcessTokens(objDNNArticle, RoleSubscribeEmailSubject, _
                                        Null.NullInteger, Settings, PortalSettings.HomeDirectory, _
                                        -1, True, _
                                        "dd/MM/yyyy")
        
            For Each ObjuserInfo As DotNetNuke.Entities.Users.UserInfo In list
                ' Starts from the shared body for every user, so the per-user placeholders of one
                ' recipient do not carry over to the next.
                msgSendBody = msgBody
                msgSendBody = msgSendBody.Replace("[DISPLAYNAME]", ObjuserInfo.DisplayName).Replace("[USERNAME]", ObjuserInfo.Username).Replace("[USERID]", ObjuserInfo.UserId.ToString)
                ' Sent as UTF-8 HTML with priority Normal and no cc or bcc. The remaining string
                ' arguments are passed empty.
                Mail.SendMail(FromAddress, ObjuserInfo.Email, "", "", MailPriority.Normal, msgSubject, MailFormat.Html, System.Text.Encoding.UTF8, msgSendBody, "", "", "", "", "")
            Next
        End If
    End Sub

    ''' <summary>
    ''' Lists approved, non-expired articles of module MyModuleID from GetTopArticlesBySQL, then
    ''' ticks those already related to ItemID. Call it after ItemID is set, or no boxes are ticked
    ''' for an existing article.
    ''' </summary>
    Protected Sub BindReleatedArticles(ByVal chkArticles As CheckBoxList)
        Dim objArticleController As New DNNArticleController

        chkArticles.DataTextField = "Title"
        chkArticles.DataValueField = "ItemID"
        chkArticles.DataSource = objArticleController.GetTopArticlesBySQL(-1, MyModuleID.ToString, "", "", 5000, DisplayType.NoExpired, ApprovedDisplayType.ApprovedOnly, -1, FeaturedDisplayType.All, -1, False, -1, Null.NullDate, Null.NullDate)
        chkArticles.DataBind()

        Dim objRelatedArticleController As New RelatedArticleController
        Dim lstRelatedArticles As List(Of DNNArticleInfo) = objRelatedArticleController.GetRelatedDNNArticles(ItemID)
        For Each obj As DNNArticleInfo In lstRelatedArticles
            ' A related article may not be in the list, for example when it has expired or is not
            ' approved, so FindByValue can return Nothing and is checked first.
            If chkArticles.Items.FindByValue(obj.ItemId.ToString) IsNot Nothing Then
                chkArticles.Items.FindByValue(obj.ItemId.ToString).Selected = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' Replaces the article's category assignments as a whole: it deletes every existing link, then
    ''' adds one link for each checked node. If nothing is checked, the first root node is used, so
    ''' an article always keeps a category when the tree has nodes. Node values must parse as
    ''' integers, or Integer.Parse throws after the old links are already deleted.
    ''' </summary>
    Protected Sub UpdateCategories(ByVal obj As DNNArticleInfo, ByVal tvCategory As TreeView)

        ' A new article without an id is left alone. Callers must save it and set ItemID first.
        If Not Null.IsNull(ItemID) Then
            Dim objACC As New ArticleAssignedCategoriesController
            Dim blnCheck As Boolean = False

            For Each aCategory As CategoryInfo In objACC.GetArticleCategoriesByArticleID(ItemID)
                objACC.Delete(aCategory.ItemID, ItemID)
            Next

            If tvCategory.CheckedNodes.Count > 0 Then

                ' CheckedNodes includes checked nodes at any depth of the tree, not just root
                ' nodes.
                For Each Node As TreeNode In tvCategory.CheckedNodes
                    Dim oAAC As New ArticleAssignedCategoriesInfo

                    oAAC.CategoryID = Integer.Parse(Node.Value)
                    oAAC.ArticleID = ItemID

                    objACC.AddDNNArticleCategories(oAAC)
                Next
            Else
                If tvCategory.Nodes.Count > 0 Then
                    ' Also ticks the node in the tree itself, so the page shows the category that
                    ' was assigned by default.
                    tvCategory.Nodes(0).Checked = True

                    Dim oAAC As New ArticleAssignedCategoriesInfo

                    oAAC.CategoryID = Integer.Parse(tvCategory.Nodes(0).Value)
                    oAAC.ArticleID = ItemID

                    objACC.AddDNNArticleCategories(oAAC)
                End If
            End If
        End If
    End Sub

    Protected Sub UpdateRelatedArticles(ByVal chkArticles As CheckBoxList)
        Try
            Dim objRelatedArticleController As New RelatedArticleController
            For Each obj As ListItem In chkArticles.Items
                ' Deletes the link for every listed article before re-adding the selected ones.
                ' Links to articles missing from the list, such as expired ones, are kept.
                objRelatedArticleController.DeleteRelatedArticle(Integer.Parse(obj.Value), ItemID)

                If obj.Selected Then
                    ' Skips the article itself, so an article never becomes related to itself even
                    ' when its own box is ticked.
                    If Integer.Parse(obj.Value) <> ItemID Then
                        objRelatedArticleController.AddRelatedArticle(Integer.Parse(obj.Value), ItemID)
                    End If
                End If
            Next
        Catch exc As Exception
            'Module failed to load
            Exceptions.ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    ''' <summary>
    ''' Has two modes. Check-list mode removes links for unticked tags and adds links for ticked
    ''' ones. Text mode makes the article's links match the parsed text exactly, creating tags that
    ''' do not exist yet. If UseTagCheckList is True but chkTagsList is Nothing, text mode runs and
    ''' reads ats.
    ''' </summary>
    Protected Sub UpdateTags(ByVal chkTagsList As CheckBoxList, ByVal ats As AutoCompleteBySeparator)
        If UseTagCheckList AndAlso chkTagsList IsNot Nothing Then
            If Not Null.IsNull(ItemID) Then
                Dim objTagController As New TagController
                Dim objTagList As List(Of TagInfo)
                objTagList = objTagController.GetArticleTags(ItemID)
                For Each obj As TagInfo In objTagList
                    ' Tags linked to the article but absent from the list are left alone. Only
                    ' tags shown and unticked lose their link.
                    If chkTagsList.Items.FindByValue(obj.Itemid.ToString) IsNot Nothing Then
                        If Not chkTagsList.Items.FindByValue(obj.Itemid.ToString).Selected Then
                            objTagController.DeleteArticleTag(obj.Itemid, ItemID)
                        End If
                    End If
                Next

                ' Reloads after the deletions, so the ticked tags are compared with the links that
                ' remain.
                objTagList = objTagController.GetArticleTags(ItemID)
                For Each obj As ListItem In chkTagsList.Items
                    If obj.Selected Then
                        Dim isMatched As Boolean = False
                        For Each objTagOld As TagInfo In objTagList
                            If obj.Value = objTagOld.Itemid.ToString Then
                                isMatched = True
                                Exit For
                            End If
                        Next
                        If Not isMatched Then
                            objTagController.AddArticleTag(Integer.Parse(obj.Value), ItemID)
                        End If
                    End If
                Next
            End If
        Else
            ' An empty text box skips the whole block, so clearing the box keeps every existing
            ' tag link.
            If Not Null.IsNull(ItemID) AndAlso ats.Text <> "" Then
                Dim newTagList As String() = ats.Text.Split(TagFilter.ToCharArray)
                Dim objTagController As New TagController

                Dim objNewTagList As New List(Of TagInfo)
                For Each item As String In newTagList
                    ' Blank pieces from consecutive separators or spaces are dropped. For example,
                    ' "a,, b" gives "a" and "b".
                    If item <> "" AndAlso item.Trim <> "" Then
                        Dim newTag As TagInfo
                        newTag = objTagController.GetTag(MyModuleID, item.Trim)
                        If newTag Is Nothing Then
                            Dim oldTag As TagInfo
                            ' If no tag matches the trimmed text, it retries with the raw text and
                            ' trims the stored tag when found. For example, a stored " news"
                            ' matches the piece " news" and is renamed "news", so later trimmed
                            ' lookups find it.
                            oldTag = objTagController.GetTag(MyModuleID, item)
                            If oldTag IsNot Nothing Then
                                oldTag.Tag = oldTag.Tag.Trim
                                objTagController.Update(oldTag)
                                newTag = oldTag
                            Else
                                newTag = New TagInfo
                                newTag.ModuleID = MyModuleID
                                newTag.Tag = item.Trim
                                ' Add returns the new tag's id, which is needed for the link and
                                ' duplicate checks below.
                                newTag.Itemid = objTagController.Add(newTag)
                            End If
                        End If

                        ' Removes duplicates by tag id. For example, "a, a" gives a single entry,
                        ' so the same link is not added twice.
                        Dim IsMatch As Boolean = False
                        For Each oldtag As TagInfo In objNewTagList
                            If oldtag.Itemid = newTag.Itemid Then
                                IsMatch = True
                            End If
                        Next
                        If Not IsMatch Then
                            objNewTagList.Add(newTag)
                        End If

                    End If
                Next

                'Add New Tag or will not delete
                Dim objTagList As List(Of TagInfo)
                ' Adds links only for tags not already linked. Existing links are kept rather than
                ' deleted and re-added.
                objTagList = objTagController.GetArticleTags(ItemID)
                For Each newTag As TagInfo In objNewTagList
                    Dim isMatch As Boolean = False
                    For Each oldTag As TagInfo In objTagList
                        If newTag.Itemid = oldTag.Itemid Then
                            isMatch = True
                            Exit For
                        End If
                    Next
                    If Not isMatch Then
                        objTagController.AddArticleTag(newTag.Itemid, ItemID)
                    End If
                Next

                ' Reloads after the additions, then removes every link whose tag is not in the
                ' parsed text, so the final links equal the set in objNewTagList.
                objTagList = objTagController.GetArticleTags(ItemID)
                For Each oldTag As TagInfo In objTagList
                    Dim isMatch As Boolean = False
                    For Each newTag As TagInfo In objNewTagList
                        If newTag.Itemid = oldTag.Itemid Then
                            isMatch = True
                            Exit For
                        End If
                    Next
                    If Not isMatch Then
                        objTagController.DeleteArticleTag(oldTag.Itemid, ItemID)
                    End If
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Does work only when the article is approved and either new or just approved. It builds a
    ''' link to the article, formats the localized AddArticle.Text with the author's display name as
    ''' {0} and the link as {1}, and passes data to pubModule.AddtoASJ and to the STUP action list
    ''' when each is enabled.
    ''' </summary>
    Protected Sub AddAction(ByVal objDNNArticle As DNNArticleInfo, ByVal JustApproved As Boolean, ByVal NewArticle As Boolean)

        Dim objArticleController As New DNNArticleController

        If (JustApproved Or NewArticle) And objDNNArticle.IsApproved Then
            Dim token As New TokenProcessor
            Dim defaultURL As String
            ' Reloads the article from the store, so the tokens and text below use its saved
            ' values rather than the passed object.
            objDNNArticle = objArticleController.GetDNNArticleByItemID(objDNNArticle.ItemId)
            Dim PageTabID As Integer = pubModule.GetViewTabByModuleID(objDNNArticle.ModuleId)
            ' Uses the view tab of the article's own module, and falls back to the current tab
            ' when none is found.
            If Null.IsNull(PageTabID) Then
                PageTabID = TabId
            End If
            defaultURL = token.ProcessTokens(objDNNArticle, "<a href=[VIEWURL]>[TITLE:50]</a>", PageTabID, Settings, PortalSettings.HomeDirectory, _
                                       -1, True, _
                                        "dd/MM/yyyy")

            Dim Body As String
            Body = String.Format(Localization.GetString("AddArticle.Text", pubModule.GetSharedResourceFile), objDNNArticle.UserDisplayName, defaultURL)

            Dim HisModuleSettings As Hashtable
            ' Reads the settings of the article's module, which can differ from both ModuleId and
            ' MyModuleID.
            HisModuleSettings = (New DotNetNuke.Entities.Modules.ModuleController).GetModuleSettings(objDNNArticle.ModuleId)
            Dim hasIntegrateToOtherModule As Boolean = False
            Dim GUIDCreateGroup, ASJouralSecurity As String
            Dim SecurityID As Integer

            GUIDCreateGroup = CType(HisModuleSettings("GUIDCreateGroup"), String)
            ASJouralSecurity = CType(HisModuleSettings("ASJouralSecurity"), String)
            ' Tests for an empty string before the Boolean conversion, because converting "" would
            ' throw.
            If CType(HisModuleSettings("IntegrateWithActiveSocial"), String) <> "" AndAlso CType(HisModuleSettings("IntegrateWithActiveSocial"), Boolean) Then
                SecurityID = 0
                If ASJouralSecurity <> "" Then
                    ' SecurityID stays 0 when the setting is empty. A non-numeric value makes
                    ' Integer.Parse throw before anything is sent.
                    SecurityID = Integer.Parse(ASJouralSecurity)
                End If
                pubModule.AddtoASJ(objDNNArticle.PortalID, objDNNArticle.CreatedByUser, token.ProcessTokens(objDNNArticle, "[VIEWURL]", PageTabID, Settings, PortalSettings.HomeDirectory, _
                                        -1, True, _
                                        "dd/MM/yyyy"), objDNNArticle.Title, objDNNArticle.Description, objDNNArticle.Content, SecurityID, "", GUIDCreateGroup)
            End If

            If pubModule.STUPInstalled Then
                ' The id returned by the STUP AddAction call is discarded here. The Function
                ' overloads below return it.
                STUPAction.modSTUPActions.AddAction(STUPAction.modSTUPActions.STUP_Actions.ZLDNNDNNArticleAdd, MyModuleID, Body, UserId)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the Sub, with two overrides: a ViewTAB that is not null replaces the tab
    ''' lookup, and a non-empty actionText replaces the localized AddArticle.Text. The AddtoASJ step
    ''' runs whether or not STUP is installed. The result is the id from the STUP AddAction call, or
    ''' Null.NullInteger when that call is not made.
    ''' </summary>
    Protected Function AddAction(ByVal objDNNArticle As DNNArticleInfo, ByVal JustApproved As Boolean, ByVal NewArticle As Boolean, ByVal ViewTAB As Integer, ByVal actionText As String) As Integer

        Dim objArticleController As New DNNArticleController

        If (JustApproved Or NewArticle) And objDNNArticle.IsApproved Then
            Dim token As New TokenProcessor
            Dim defaultURL As String
            objDNNArticle = objArticleController.GetDNNArticleByItemID(objDNNArticle.ItemId)

            Dim PageTabID As Integer
            If Not Null.IsNull(ViewTAB) Then
                PageTabID = ViewTAB
            Else

                PageTabID = pubModule.GetViewTabByModuleID(objDNNArticle.ModuleId)
                If Null.IsNull(PageTabID) Then
                    PageTabID = TabId
                End If
            End If


            defaultURL = token.ProcessTokens(objDNNArticle, "<a href=[VIEWURL]>[TITLE:50]</a>", PageTabID, Settings, PortalSettings.HomeDirectory, _
                                       -1, True, _
                                        "dd/MM/yyyy")
            Dim actionTextTEMP As String
            ' actionText is a format string. It receives the display name as {0} and the link as
            ' {1}, and stray braces in it make String.Format throw.
            If actionText <> "" Then
                actionTextTEMP = actionText
            Else
                actionTextTEMP = Localization.GetString("AddArticle.Text", pubModule.GetSharedResourceFile)
            End If

            Dim Body As String = String.Format(actionTextTEMP, objDNNArticle.UserDisplayName, defaultURL)

            Dim HisModuleSettings As Hashtable
            HisModuleSettings = (New DotNetNuke.Entities.Modules.ModuleController).GetModuleSettings(objDNNArticle.ModuleId)
            Dim hasIntegrateToOtherModule As Boolean = False
            Dim GUIDCreateGroup, ASJouralSecurity As String
            Dim SecurityID As Integer

            GUIDCreateGroup = CType(HisModuleSettings("GUIDCreateGroup"), String)
            ASJouralSecurity = CType(HisModuleSettings("ASJouralSecurity"), String)
            If CType(HisModuleSettings("IntegrateWithActiveSocial"), String) <> "" AndAlso CType(HisModuleSettings("IntegrateWithActiveSocial"), Boolean) Then
                SecurityID = 0
                If ASJouralSecurity <> "" Then
                    SecurityID = Integer.Parse(ASJouralSecurity)
                End If
                pubModule.AddtoASJ(objDNNArticle.PortalID, objDNNArticle.CreatedByUser, token.ProcessTokens(objDNNArticle, "[VIEWURL]", PageTabID, Settings, PortalSettings.HomeDirectory,  _
                                        -1, True, _
                                        "dd/MM/yyyy"), objDNNArticle.Title, objDNNArticle.Description, objDNNArticle.Content, SecurityID, "", GUIDCreateGroup)
            End If

            If pubModule.STUPInstalled Then
                Return STUPAction.modSTUPActions.AddAction(STUPAction.modSTUPActions.STUP_Actions.ZLDNNDNNArticleAdd, MyModuleID, Body, UserId)
            Else
                Return Null.NullInteger
            End If
        Else
            Return Null.NullInteger
        End If

    End Function

    ''' <summary>
    ''' Uses a view URL from the caller instead of building one from tokens, and skips the AddtoASJ
    ''' step. Nothing runs unless STUP is installed, and then it returns the action id; otherwise it
    ''' returns Null.NullInteger.
    ''' </summary>
    Protected Function AddAction(ByVal objDNNArticle As DNNArticleInfo, ByVal ViewURL As String, ByVal JustApproved As Boolean, ByVal NewArticle As Boolean, ByVal ViewTAB As Integer, ByVal actionText As String) As Integer

        Dim objArticleController As New DNNArticleController

        If pubModule.STUPInstalled And (JustApproved Or NewArticle) And objDNNArticle.IsApproved Then
            Dim token As New TokenProcessor
            Dim defaultURL As String
            objDNNArticle = objArticleController.GetDNNArticleByItemID(objDNNArticle.ItemId)
            ' Places ViewURL inside single quotes before token processing, so only the title token
            ' is filled. ViewTAB is passed as given, with no fallback.
            Dim linkTemplate As String = "<a href='" & ViewURL & "'>[TITLE:50]</a>"
            defaultURL = token.ProcessTokens(objDNNArticle, linkTemplate, ViewTAB, Settings, PortalSettings.HomeDirectory, _
                                             -1, True, _
                                             "dd/MM/yyyy")
            Dim actionTextTEMP As String
            If actionText <> "" Then
                actionTextTEMP = actionText
            Else
                actionTextTEMP = Localization.GetString("AddArticle.Text", pubModule.GetSharedResourceFile)
            End If
            Dim Body As String = String.Format(actionTextTEMP, objDNNArticle.UserDisplayName, defaultURL)
            Return STUPAction.modSTUPActions.AddAction(STUPAction.modSTUPActions.STUP_Actions.ZLDNNDNNArticleAdd, MyModuleID, Body, UserId)
        Else
            Return Null.NullInteger
        End If

    End Function
#End Region

#Region "Query String Parameters"
    Protected ReadOnly Property RelatedEntryID() As Integer
        Get
            ' Request's indexer searches the query string, form, cookies and server variables. A
            ' missing value is Nothing, which equals "" and gives Null.NullInteger, while a
            ' non-numeric value makes Integer.Parse throw.
            If Request("relatedentryid") <> "" Then
                Return Integer.Parse(Request("relatedentryid"))
            Else
                Return Null.NullInteger
            End If
        End Get
    End Property

    ''' <summary>
    ''' rtab takes precedence over rurl. For example, rtab=53&amp;rarticleid=12 stores
    ''' NavigateURL(53, "", "ArticleID=12"). A non-numeric rtab or rarticleid makes Int32.Parse
    ''' throw.
    ''' </summary>
    Protected Sub SetReturnURL()
        If Not Request.QueryString("rtab") Is Nothing Then                            ' got a tab parameter
            Dim rtab As Integer = Int32.Parse(Request.QueryString("rtab"))
            If Not Request.QueryString("rarticleid") Is Nothing Then
                Dim rarticleid As Integer = Int32.Parse(Request.QueryString("rarticleid"))
                ReturnURL = NavigateURL(rtab, "", "ArticleID=" & rarticleid.ToString)
            Else
                ReturnURL = NavigateURL(rtab)                                ' get redirected tab's URL
            End If
        Else
            If Not Request.QueryString("rurl") Is Nothing Then                        ' got an URL parameter (raw URL)
                ' An rurl that fails the check is ignored, so ReturnURL keeps whatever the session
                ' already holds, or its fallback tab.
                If IsLocalReturnUrl(Request.QueryString("rurl")) Then
                    ReturnURL = Request.QueryString("rurl")                          ' no access to URL parameter encoding yet
                End If
            End If
        End If
    End Sub

    Private Function IsLocalReturnUrl(ByVal url As String) As Boolean
        If String.IsNullOrEmpty(url) Then Return False
        Dim trimmed As String = url.Trim()
        Dim target As Uri = Nothing
        ' Text that Uri cannot parse at all is rejected rather than stored.
        If Not Uri.TryCreate(trimmed, UriKind.RelativeOrAbsolute, target) Then Return False
        If target.IsAbsoluteUri Then
            Return (target.Scheme = Uri.UriSchemeHttp OrElse target.Scheme = Uri.UriSchemeHttps) _
                AndAlso String.Equals(target.Host, Request.Url.Host, StringComparison.OrdinalIgnoreCase)
        End If
        ' A relative string is accepted unless it starts with "//", "/\" or "\", forms that
        ' browsers can resolve against another host.
        Return Not (trimmed.StartsWith("//") OrElse trimmed.StartsWith("/\") OrElse trimmed.StartsWith("\"))
    End Function

#End Region

End Class
