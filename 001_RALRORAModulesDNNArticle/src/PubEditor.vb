' Sends the notification emails for an article and builds the category checkbox tree for the
' article editor. SendEmail renders one body from EmailTemplate up front and reuses it for the
' custom address and for each notifying category. It renders the author, approval and subscriber
' messages separately through TokenProcessor. The sender comes from the module's
' CommentFromEmailAddress setting and falls back to the portal email. BindCategory fills a
' TreeView by letting AddSubNodes recurse down from the root categories; CheckSubNodes then walks
' the finished tree and ticks the article's categories, so the tree must be built before it is
' checked.
Imports System.Web
Imports System.Web.UI.WebControls
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Entities.Users
Imports DotNetNuke.Services.Mail
Imports DotNetNuke.Security

Public Module PubEditor
    ''' <summary>
    ''' Which mails go out depends on the flags. NewArticle triggers the custom address, author and
    ''' category mails, and JustApproved triggers the author approval mail. Either flag can trigger
    ''' subscriber mail, which also needs a non-null SubscribeModule. Author mails need IsSendEmail.
    ''' Empty address strings are skipped rather than sent.
    ''' </summary>
    Public Sub SendEmail(ByVal objDNNArticle As DNNArticleInfo, ByVal NewArticle As Boolean, ByVal JustApproved As Boolean, _
                         ByVal PortalSettings As DotNetNuke.Entities.Portals.PortalSettings, _
                         ByVal Settings As Hashtable, ByVal IsSendEmail As Boolean, _
                         ByVal Email As String, ByVal EmailSubject As String, ByVal EmailTemplate As String, _
                         ByVal NewArticleEmailSubject As String, _
                         ByVal NewArticleEmailTemplate As String, _
                         ByVal ApprovedArticleEmailSubject As String, ByVal ApprovedArticleEmailTemplate As String, _
                         ByVal SubscribeModule As Integer, ByVal SubscribeEmailSubject As String, ByVal SubscribeEmailTemplate As String)

        Dim Body As String
        Dim objTokenProcessor As New TokenProcessor

        ' Rendered once with no tab ID and reused for the Email address below and for every
        ' category notification, so those recipients all get identical text.
        Body = HttpUtility.HtmlDecode(objTokenProcessor.ProcessTokens(objDNNArticle, EmailTemplate, Null.NullInteger, _
                                Settings, PortalSettings.HomeDirectory & "\", -1, True, "dd/MM/yyyy"))

        Dim TabID As Integer = Null.NullInteger

        Dim objNC As New ModuleController
        Dim moduleSettings As Hashtable = objNC.GetModuleSettings(objDNNArticle.ModuleId)

        ' A missing setting yields Nothing, and VB's = treats Nothing as equal to an empty string,
        ' so that case also falls back to the portal address.
        Dim FromAddress As String = moduleSettings("CommentFromEmailAddress")

        If FromAddress = "" Then FromAddress = PortalSettings.Email

        If IsSendEmail Then    '模块中的发送电子邮件
            ' The author is looked up by CreatedByUser; if no user is found, ToAddress stays empty
            ' and both author mails are skipped.
            Dim objUser As UserInfo = UserController.GetUser(PortalSettings.PortalId, objDNNArticle.CreatedByUser, True)
            Dim ToAddress As String = ""
            If objUser IsNot Nothing Then ToAddress = objUser.Email

            If NewArticle Then
                ' The custom address gets the generic subject and the body rendered above, not the
                ' new-article template.
                If Email <> "" Then Mail.SendMail(FromAddress, Email, "", "", MailPriority.Normal, EmailSubject, _
                                                  MailFormat.Html, System.Text.Encoding.UTF8, _
                                                  Body, "", "", "", "", "")
                If ToAddress <> "" Then
                    ' The author's copy is rendered from its own template and subject, each
                    ' through the same token processor.
                    Dim NewArticleBody As String = HttpUtility.HtmlDecode(objTokenProcessor.ProcessTokens(objDNNArticle, _
                                                                                                          NewArticleEmailTemplate, _
                                    TabID, Settings, PortalSettings.HomeDirectory, -1, True, "dd/MM/yyyy"))
                    Dim NewArticleSubject As String = objTokenProcessor.ProcessTokens(objDNNArticle, _
                                                                                      NewArticleEmailSubject, _
                                    TabID, Settings, PortalSettings.HomeDirectory, -1, True, "dd/MM/yyyy")
                    Mail.SendMail(FromAddress, ToAddress, "", "", MailPriority.Normal, NewArticleSubject, MailFormat.Html, System.Text.Encoding.UTF8, NewArticleBody, "", "", "", "", "")
                End If
            End If

            ' This is independent of NewArticle, so a call with both flags set sends the author
            ' both the new-article and the approval mail.
            If JustApproved Then
                If ToAddress <> "" Then
                    Dim ApprovedArticleBody As String = HttpUtility.HtmlDecode(objTokenProcessor.ProcessTokens(objDNNArticle, ApprovedArticleEmailTemplate, _
                        TabID, Settings, PortalSettings.HomeDirectory & "\", -1, True, "dd/MM/yyyy"))
                    Dim ApprovedArticleSubject As String = objTokenProcessor.ProcessTokens(objDNNArticle, ApprovedArticleEmailSubject, TabID, Settings, PortalSettings.HomeDirectory & "\", -1, True, "dd/MM/yyyy")
                    Mail.SendMail(FromAddress, ToAddress, "", "", MailPriority.Normal, ApprovedArticleSubject, MailFormat.Html, System.Text.Encoding.UTF8, ApprovedArticleBody, "", "", "", "", "")

                End If
            End If

        End If

        ' Category notifications do not depend on IsSendEmail. Each assigned category with
        ' notification enabled and a non-empty address gets the generic subject and body. Two
        ' categories that share an address each send their own copy.
        If NewArticle Then
            Dim objArticleAssignedCategoriesCtl As New ArticleAssignedCategoriesController
            Dim lstCategories As List(Of CategoryInfo) = objArticleAssignedCategoriesCtl.GetArticleCategoriesByArticleID(objDNNArticle.ItemId)
            For Each objCategory As CategoryInfo In lstCategories
                If objCategory.IsEmailNotification AndAlso objCategory.EmailAddress <> "" Then
                    Mail.SendMail(FromAddress, objCategory.EmailAddress, "", "", MailPriority.Normal, EmailSubject, _
                                                  MailFormat.Html, System.Text.Encoding.UTF8, _
                                                  Body, "", "", "", "", "")
                End If
            Next
        End If

        If Not Null.IsNull(SubscribeModule) Then
            ' And binds tighter than Or, so this reads (NewArticle And IsApproved) Or
            ' JustApproved. A new unapproved article sends nothing here, while a just-approved one
            ' always does.
            If NewArticle And objDNNArticle.IsApproved Or JustApproved Then
                ' The tab ID is looked up from the article's module for token rendering, and
                ' SubscribeName becomes the mail subject.
                Dim SubscribeBody As String = HttpUtility.HtmlDecode(objTokenProcessor.ProcessTokens(objDNNArticle, SubscribeEmailTemplate, pubModule.GetTabIDByModuleId(objDNNArticle.ModuleId), Settings, PortalSettings.HomeDirectory, -1, True, "dd/MM/yyyy"))
                Dim SubscribeName As String = objTokenProcessor.ProcessTokens(objDNNArticle, SubscribeEmailSubject, pubModule.GetTabIDByModuleId(objDNNArticle.ModuleId), Settings, PortalSettings.HomeDirectory, -1, True, "dd/MM/yyyy")
                Dim objArticleAssignedCategoriesCtl As New ArticleAssignedCategoriesController
                Dim lstCategories As List(Of CategoryInfo) = objArticleAssignedCategoriesCtl.GetArticleCategoriesByArticleID(objDNNArticle.ItemId)

                ' With no assigned categories, no query is built and no subscriber is mailed.
                If lstCategories.Count > 0 Then
                    ' {objectQualifier} stays in the text for the data provider to resolve. The
                    ' rows are users subscribed through a module that is not deleted.
                    Dim sqlstr As String = "select u.* from {objectQualifier}RALRORA_DNNArticleSubscribe as z " & _
                                                    "inner join {objectQualifier}Users as u on z.Userid=u.UserID " & _
                                                    "inner join {objectQualifier}modules as m on z.moduleid=m.moduleid " & _
                                                    "where m.isdeleted=0 and ("
                    ' Builds an OR list of category IDs and closes the parenthesis after the last
                    ' one; for categories 3 and 7 the clause ends "( categoryid=3 or
                    ' categoryid=7) ".
                    For i As Integer = 0 To lstCategories.Count - 1
                        Dim objCategory As CategoryInfo = lstCategories(i)
                        sqlstr = sqlstr & " categoryid=" & objCategory.ItemID.ToString
                        If i < (lstCategories.Count - 1) Then
                            sqlstr = sqlstr & " or "
                        Else
                            sqlstr = sqlstr & ") "
                        End If
                    Next
                    Dim objArticleController As New DNNArticleController
                    ' Each returned row is mapped onto a UserInfo. A user subscribed to several
                    ' matching categories can appear more than once.
                    Dim lstUserInfo As List(Of UserInfo) = CBO.FillCollection(Of UserInfo)(DataProvider.Instance.GetDNNArticlesBySQL(sqlstr))
                    ' SendList holds the addresses already mailed, wrapped in commas so a lookup
                    ' matches whole addresses. After mailing a@x it is ",a@x,", and a later a@x is
                    ' skipped. The comparison is case-sensitive.
                    Dim SendList As String = ","

                    For Each objUserInfo As UserInfo In lstUserInfo
                        If SendList.IndexOf("," & objUserInfo.Email & ",") < 0 Then
                            Mail.SendMail(FromAddress, objUserInfo.Email, "", "", MailPriority.Normal, SubscribeName, _
                                                       MailFormat.Html, System.Text.Encoding.UTF8, _
                                                       SubscribeBody, "", "", "", "", "")
                            SendList = SendList & objUserInfo.Email & ","
                        End If
                    Next
                End If
            End If
        End If
    End Sub

#Region "分类"
    ''' <summary>
    ''' With o set to Nothing, it starts from the module's categories whose ParentID is negative;
    ''' otherwise it loads o's children. Each category becomes a node, and the call recurses into
    ''' that node's ChildNodes, so the subtree is built depth first.
    ''' </summary>
    Private Sub AddSubNodes(ByVal nodecol As TreeNodeCollection, ByVal o As CategoryInfo, ByVal MyModuleID As Integer)
        Dim objCategory As New CategoryController
        Dim lst As ArrayList

        If Not o Is Nothing Then
            lst = objCategory.GetByParent(o.ModuleID, o.ItemID, True)
        Else
            Dim lst1 As ArrayList = objCategory.GetByModules(MyModuleID, False, False, True)
            lst = New ArrayList
            For Each obj As CategoryInfo In lst1
                If obj.ParentID < 0 Then
                    lst.Add(obj)
                End If
            Next
        End If

        For Each obj As CategoryInfo In lst
            Dim node As New TreeNode

            ' A category with AddRoles hides its checkbox from users outside those roles; an empty
            ' AddRoles lets anyone tick it.
            If obj.AddRoles <> "" AndAlso Not PortalSecurity.IsInRoles(obj.AddRoles) Then
                node.ShowCheckBox = False
            Else
                node.ShowCheckBox = True
            End If

            node.Text = obj.Title
            ' CheckSubNodes matches against this ItemID string.
            node.Value = obj.ItemID.ToString

            node.Expanded = False
            node.ImageUrl = DotNetNuke.Common.Globals.ResolveUrl("~/images/icon_lists_16px.gif")

            nodecol.Add(node)
            AddSubNodes(node.ChildNodes, obj, MyModuleID)
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds tvCategory from scratch for the module and ticks the categories of article ItemID,
    ''' both its primary category and its assigned ones.
    ''' </summary>
    Public Sub BindCategory(ByVal tvCategory As TreeView, ByVal MyModuleID As Integer, ByVal ItemID As Integer)
        Dim articleAssignedCategories As New ArticleAssignedCategoriesController
        Dim lstCategories As List(Of CategoryInfo) = articleAssignedCategories.GetArticleCategoriesByArticleID(ItemID)

        Dim objArticleController As New DNNArticleController
        Dim objDNNArticle As DNNArticleInfo = objArticleController.GetDNNArticle(MyModuleID, ItemID)

        tvCategory.Nodes.Clear()
        tvCategory.CollapseImageUrl = DotNetNuke.Common.Globals.ResolveUrl("~/images/min.gif")
        tvCategory.ExpandImageUrl = DotNetNuke.Common.Globals.ResolveUrl("~/images/max.gif")
        tvCategory.NodeIndent = 15
        tvCategory.ShowLines = True
        tvCategory.ShowCheckBoxes = TreeNodeTypes.All
        tvCategory.SelectedNodeStyle.CssClass = "RALRORA_TreeNodeSelected"
        tvCategory.NodeStyle.CssClass = "RALRORA_TreeNode"

        AddSubNodes(tvCategory.Nodes, Nothing, MyModuleID)

        ' This must run after AddSubNodes, because it only checks nodes that already exist. The
        ' tree is collapsed afterwards regardless of what is checked.
        CheckSubNodes(tvCategory.Nodes, objDNNArticle, lstCategories)

        tvCategory.CollapseAll()
    End Sub

    ''' <summary>
    ''' A node is checked when its Value equals the article's CategoryID or any assigned category's
    ''' ItemID, compared as strings. A Nothing article skips only the first test. The method
    ''' recurses into every node's children.
    ''' </summary>
    Private Sub CheckSubNodes(ByVal nodes As TreeNodeCollection, ByVal o As DNNArticleInfo, ByVal lst As List(Of CategoryInfo))

        For Each Node As TreeNode In nodes
            If o IsNot Nothing Then
                If Node.Value = o.CategoryID.ToString Then
                    Node.Checked = True
                End If
            End If

            For Each ArticleCate As CategoryInfo In lst
                If Node.Value = ArticleCate.ItemID.ToString Then
                    Node.Checked = True
                    ' Exit For leaves only the inner category loop, so the recursion below still
                    ' runs for this node.
                    Exit For
                End If
            Next
            CheckSubNodes(Node.ChildNodes, o, lst)
        Next
    End Sub
#End Region

End Module
