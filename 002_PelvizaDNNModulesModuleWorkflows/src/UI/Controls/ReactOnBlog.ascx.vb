' Lets a signed-in user answer an article from a blog: it creates a short blog entry that echoes
' the article, then leaves a comment on the article linking to that entry. Page_Load shows the
' answer link only when the wrapper settings name a blog module, both contents resolve, and the
' article is not already a child of the user's blog content. The click handler builds the comment
' text and calls GoToBlogArticle. That method calls AddReactEntryOnBlog to create the entry,
' copies the article's categories and related contents onto it, adds the comment, and returns the
' entry's edit URL.
Imports System
Imports System.Data
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Security
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.UI
Imports Pelviza.DNN.Modules.ModuleWorkflows.Business
Imports Pelviza.DNN.Modules.ModuleWorkflows.UI.Utilities
Imports Pelviza.DNN.Modules.ModuleWorkflows.Settings
Imports Pelviza.DNN.Settings
Imports Pelviza.DNN.Modules.ModuleWorkflows.Providers

Namespace UI.Controls
    Public Class ReactOnBlog
        Inherits WorkflowUserControlBase


#Region " Private Members "

#End Region

#Region " Public Methods "
        ''' <summary>
        ''' Resolves the content id from the current request through ContentController.GetContentId
        ''' on first read and caches it in ViewState, so later reads and postbacks reuse that value
        ''' instead of parsing the request again; a value set through the setter overrides the
        ''' request.
        ''' </summary>
        Property ContentId() As Integer
            Get
                If ViewState("ContentId") Is Nothing Then
                    Dim ctrlcontent As New Business.ContentController
                    ViewState("ContentId") = ctrlcontent.GetContentId(Me.ModuleID, Me.Request)
                End If
                Return CType(ViewState("ContentId"), Integer)
            End Get
            Set(ByVal Value As Integer)
                ViewState("ContentId") = Value
            End Set
        End Property
#End Region

#Region " Event Handlers "

        Protected WithEvents lnkReactOnBlog As System.Web.UI.WebControls.LinkButton
        ''' <summary>
        ''' Visibility is set only when the control is visible and a module flow exists for this
        ''' module; otherwise the link keeps the visibility declared in the markup.
        ''' </summary>
        Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

            If Me.Visible Then
                Dim ModuleFlow As IModuleFlow = ModuleFlowFactory.GetModuleFlowByModuleId(Me.ModuleID)

                If ModuleFlow IsNot Nothing Then
                    'Next we check if this module is enriched by another Wrapper which is listing our Articles
                    Dim controller As IModuleController = ModuleFlow.GetModuleController(ModuleFlow.GetMainItemType())
                    Dim mainSetting As WrapperSettings = SettingsController.GetModuleSettings(Of WrapperSettings)(SettingsScope.ModuleSettings, Me.ModuleID)

                    ' Zero or a negative BlogModId means no blog module is configured in the
                    ' wrapper settings.
                    If mainSetting.BlogModId > 0 Then
                        Dim ctrlContent As New Business.ContentController
                        ' Content id 0 together with the user id asks the blog module for the
                        ' content tied to the current user; it serves as the parent of the answer
                        ' entries.
                        Dim contentPar As ContentInfo = ctrlContent.GetContent(mainSetting.BlogModId, 0, Me.UserId)
                        Dim contentChild As ContentInfo = ctrlContent.GetContent(Me.ModuleID, Me.ContentId)

                        ' If the article's ParentID already equals the user's blog content id, the
                        ' article belongs to that blog, so the link stays hidden.
                        If UserId <> -1 AndAlso Not contentPar Is Nothing AndAlso Not contentChild Is Nothing AndAlso contentChild.ParentID <> contentPar.ContentID Then
                            'the user is connected and author is not the same to articles displayed in Blog Module
                            lnkReactOnBlog.Visible = True
                        Else
                            'the user is not connected display link as blank 
                            lnkReactOnBlog.Visible = False
                        End If
                    Else
                        'mId Blog not found, no active answer
                        lnkReactOnBlog.Visible = False
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Repeats the lookups of Page_Load because a postback click does not keep the objects
        ''' found during load.
        ''' </summary>
        Private Sub lnkReactOnBlog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkReactOnBlog.Click
            Dim mainSetting As WrapperSettings = SettingsController.GetModuleSettings(Of WrapperSettings)(SettingsScope.ModuleSettings, Me.ModuleID)
            Dim ctrlContent As New Business.ContentController
            Dim objUserController As New DotNetNuke.Entities.Users.UserController()
            Dim CommentMsg As String
            Dim contentPar As ContentInfo = ctrlContent.GetContent(mainSetting.BlogModId, 0, Me.UserId) 'Get the Content that connect the user to blog to answer
            Dim CurrentUser As DotNetNuke.Entities.Users.UserInfo = objUserController.GetUser(PortalSettings.PortalId, UserId)
            Dim contentChild As ContentInfo = ctrlContent.GetContent(Me.ModuleID, Me.ContentId) 'Get current Article that user want to answer on it
            CommentMsg = DotNetNuke.Services.Localization.Localization.GetString("CommentMsg.message", LocalResourceFile)
            ' The username is HTML-encoded because the message is later embedded in an anchor's
            ' markup.
            CommentMsg = Replace(CommentMsg, "[UserName]", HttpUtility.HtmlEncode(CurrentUser.Username)) 'Create the message that will displayed as a link on CurrentArticle, on the blog article
            Dim urlRedir As String = GoToBlogArticle(Me.ModuleID, contentPar.ContentID, CommentMsg, contentChild, CurrentUser) 'Get the result on GoToBlogArticle
            Me.Response.Redirect(urlRedir) 'Redirect the user on the new article (the answer article )
        End Sub
#End Region

        ''' <summary>
        ''' The item and user arguments must be a ContentInfo and a DotNetNuke UserInfo, because
        ''' both are cast directly. blogId becomes the ParentID of the new entry.
        ''' </summary>
        Public Function GoToBlogArticle(ByVal moduleID As Integer, ByVal blogId As Integer, ByVal CommentMsg As String, ByVal item As Object, ByVal user As Object) As String
            Dim ctrlContent As New Business.ContentController
            Dim oContent As ContentInfo = CType(item, ContentInfo)
            Dim CurrentUser As DotNetNuke.Entities.Users.UserInfo = CType(user, DotNetNuke.Entities.Users.UserInfo)
            Dim mainSetting As WrapperSettings = SettingsController.GetModuleSettings(Of WrapperSettings)(SettingsScope.ModuleSettings, moduleID)
            Dim ContentToredirect As ContentInfo
            ' AddReactEntryOnBlog reads its settings from Me.ModuleID, not from the moduleID
            ' argument.
            Dim RetId As Integer = AddReactEntryOnBlog(blogId, oContent) 'Create an answer article on blog
            'RetId is now the ID of the article created on Blog
            ContentToredirect = ctrlContent.GetContent(mainSetting.BlogViewModId, RetId)
            'We need to report the catgories on the comparative article
            If ContentToredirect IsNot Nothing Then
                ' Categories and related contents are copied only after the entry exists, because
                ' the entry must first be reloaded from the blog view module.
                ContentToredirect.CategoryIds = oContent.CategoryIds
                ContentToredirect.RelatedContents = oContent.RelatedContents
                ' The entry is saved back with UpdateType.Settings so it keeps the copied
                ' categories and related contents.
                ctrlContent.UpdateContent(mainSetting.BlogViewModId, ContentToredirect, Business.ContentController.UpdateType.Settings)
                Dim ModuleFlow As IModuleFlow = ModuleFlowFactory.GetModuleFlowByModuleId(moduleID)
                If ModuleFlow IsNot Nothing Then
                    Dim controller As IModuleController = ModuleFlow.GetModuleController(ModuleFlow.GetMainItemType())
                    ' Wraps the message in an anchor pointing to the blog view tab with the new
                    ' EntryID. For example, RetId 42 gives a link carrying "&EntryID=42" around
                    ' the localized text.
                    CommentMsg = "<a href=" & """" & NavigateURL(mainSetting.BlogViewTabId, "", "&EntryID=" & RetId.ToString()) & """> " & CommentMsg & "</a>"
                    Dim comment As New Business.CommentInfo
                    comment.ContentId = oContent.ContentID
                    comment.UserID = CurrentUser.UserID
                    comment.Comment = CommentMsg
                    comment.AuthorEmail = CurrentUser.Email
                    comment.AuthorUserName = CurrentUser.Username
                    comment.AuthorFirstName = CurrentUser.FirstName
                    comment.AuthorLastName = CurrentUser.LastName
                    ' The comment is attached to the original article (oContent.ContentID), not to
                    ' the new blog entry, and carries the current user's identity and email.
                    controller.AddComment(comment)
                    ' Sends the user to the blog view module's Edit_Entry control for the new
                    ' entry so the answer can be written out.
                    Return NavigateURL(mainSetting.BlogViewTabId, "Edit_Entry", "&mid=" & mainSetting.BlogViewModId & "&EntryID=" & RetId)
                End If
            End If
            ' Reached when the new entry cannot be reloaded or no module flow exists; the caller
            ' then redirects with an empty URL.
            Return String.Empty
        End Function

        ''' <summary>
        ''' Creates an approved entry in the blog view module that has the article's title and a
        ''' shortened text. It returns the id from AddContent, which GoToBlogArticle uses to reload
        ''' the entry.
        ''' </summary>
        Public Function AddReactEntryOnBlog(ByVal blogId As Integer, ByVal m_oContent As ContentInfo) As Integer

            Dim mainSetting As WrapperSettings = SettingsController.GetModuleSettings(Of WrapperSettings)(SettingsScope.ModuleSettings, Me.ModuleID)
            Dim ctrlContent As New Business.ContentController
            Dim ContentReact As New Business.ContentInfo

            ContentReact.ParentID = blogId
            ContentReact.Title = m_oContent.Title
            ' 255 is the total length of the summary, including the ellipsis GetResumeMessage may
            ' add.
            ContentReact.ContentText = GetResumeMessage(m_oContent.ContentText, 255)
            ContentReact.CreatedDate = DateTime.Now
            ContentReact.IsApproved = True

            Return ctrlContent.AddContent(mainSetting.BlogViewModId, ContentReact)

        End Function

        ''' <summary>
        ''' Used to make shorter the content
        ''' </summary>
        ''' <returns>Message</returns>
        Private Function GetResumeMessage(ByVal Message As String, ByVal TailleResume As Integer)

            Dim RetMessage As String

            ' Reserves three characters for the "..." suffix, so 255 becomes 252.
            TailleResume = TailleResume - 3

            ' A message shorter than the reserved length is kept whole. For example, 100
            ' characters with a limit of 252 returns all 100 characters unchanged, with no
            ' ellipsis.
            If TailleResume > Message.Length() Then
                TailleResume = Message.Length()
            End If

            ' When the message is longer, this cut takes the first 252 characters.
            RetMessage = Message.Substring(0, TailleResume)

            If Message.Length() > TailleResume Then
                ' If the cut falls inside a word, the text drops back to the last space. For
                ' example, "hello world" cut after "hello wo" becomes "hello".
                If Message(TailleResume) <> " " AndAlso RetMessage.LastIndexOf(" ") >= 0 Then
                    RetMessage = Microsoft.VisualBasic.Left(RetMessage, RetMessage.LastIndexOf(" "))
                Else
                    ' The next character is a space, or the kept part has no space to drop back
                    ' to, so the kept part stays as is.
                    RetMessage = Microsoft.VisualBasic.Left(RetMessage, TailleResume)
                End If
                ' The ellipsis is added only when the original text was longer than the kept
                ' length.
                RetMessage = RetMessage & "..."
            End If

            Return RetMessage

        End Function
      
    End Class

End Namespace
