#Region " Namespaces "

imports DotNetNuke
imports DotNetNuke.Common.Utilities
imports DotNetNuke.Services.Localization
imports System.IO
imports System.Data
imports System.Web
imports RALRORA.Modules.DNNArticle.Components
imports System.Web.HttpContext

imports System.Configuration
imports System.Text.RegularExpressions
#End Region

Namespace MetaWeblog
''' <summary>
''' This is the class that fufills the implementation of the MetaWeblog API.
''' It is fully documented at http://www.xmlrpc.com/metaWeblogApi.  
'''
''' The MetaWeblog API is an extension of the Blogger API.  This class also
''' sipmlements the IBlogger interface so that clients, such as Windows Live 
''' Writer, will show the categories for the blog.  The blogger api is fully
''' documnted at http://www.blogger.com
''' </summary>
''' <remarks>
''' </remarks>
''' -----------------------------------------------------------------------------
Public Class BlogPost
    Inherits CookComputing.XmlRpc.XmlRpcService
    Implements IMetaWeblog
    Implements IBlogger

#Region " Private Properties "

    Private _portalSettings As Entities.Portals.PortalSettings = Nothing
    Private _moduleName As String = String.Empty
    Private _expanderScript As String = String.Empty
    Private _userInfo As Entities.Users.UserInfo = Nothing
    Private _tabId As Integer = -1
    Private _moduleid As Integer = -1
    Private ArticleSettings As Hashtable
#End Region

#Region " Public Methods "
    ''' <summary>
    ''' Retrieves a list of the blogs that the user has access to.  DNN
    ''' is structured differently than most blogs as DNN supports mulitiple 
    ''' blogs per site.  In order to accomodate this, we return the module
    ''' given in the request if the user may add, approve or author articles in it.
    ''' </summary>
    ''' <param name="appKey">This is not used but is part of the API.
    ''' </param>
    ''' <param name="username">The user's username.</param>
    ''' <param name="password">The user's password.</param>
    ''' <returns>A list of BlogInfoStructures for which the user is assigned 
    ''' as Author.
    ''' </returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Function getUsersBlogs(ByVal appKey As String, ByVal username As String, ByVal password As String) As BlogInfoStruct() Implements IBlogger.getUsersBlogs
        InitializeMethodCall(username, password)
        Dim myArray As BlogInfoStruct() = New BlogInfoStruct() {}
        Try

            Dim objModuleController As New Entities.Modules.ModuleController()
            Dim objmodulesettings As Entities.Modules.ModuleInfo = objModuleController.GetModule(_moduleid, _tabId, True)
            If objmodulesettings IsNot Nothing Then


                Dim AddRoles As String
                Dim ApproveRole As String
                Dim AuthorizedAuthorRoles As String
                Dim objArticlePermission As DNNArticlePermission = DNNArticlePermissionController.CreateDNNArticlePermission(_moduleid)
                AddRoles = objArticlePermission.GetAddPermissions()
                ApproveRole = objArticlePermission.GetApprovePermissions()
                AuthorizedAuthorRoles = objArticlePermission.GetAuthorizedAuthorPermissions()

                If IsInRoles(AddRoles) Or IsInRoles(ApproveRole) Or IsInRoles(AuthorizedAuthorRoles) Then
                    ReDim myArray(0)
                    myArray(0).blogid = CStr(objmodulesettings.ModuleID)
                    myArray(0).blogName = objmodulesettings.ModuleTitle
                    myArray(0).url = MetaWeblogService.GetRedirectUrl(String.Empty, _tabId)
                End If
            End If


        Catch exc As CookComputing.XmlRpc.XmlRpcFaultException
            Throw
        Catch exc As System.Exception
            Throw New CookComputing.XmlRpc.XmlRpcFaultException(0, GetString("GetUsersModulesError", "There was an error retrieving the list of the user's items."))
        End Try

        Return myArray
    End Function

    ''' <summary>
    ''' Returns a post in DNN given the id.
    ''' </summary>
    ''' <param name="postid">This postid is the DNN Item_ID. </param>
    ''' <param name="username">The user's username.</param>
    ''' <param name="password">The user's password.</param>
    ''' <returns>The item in metaweblog structure.</returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Function getPost(ByVal postid As String, ByVal username As String, ByVal password As String) As Post Implements IMetaWeblog.getPost
        Dim myBlogger As Post = Nothing
        InitializeMethodCall(username, password)
        Try
            Dim article As DNNArticleInfo
            Dim objectcontroller As New DNNArticleController()
            article = objectcontroller.GetDNNArticleByItemID(Integer.Parse(postid))
            myBlogger.title = article.Title
            myBlogger.description = HttpContext.Current.Server.HtmlDecode((article.Description))
            myBlogger.dateCreated = article.CreatedDate
            myBlogger.pubDate = (article.PublishDate)
            myBlogger.postid = article.ItemId
            myBlogger.publish = article.IsApproved
            myBlogger.mt_text_more = HttpContext.Current.Server.HtmlDecode(article.Content)

            myBlogger.categories = getArticleCategories(Integer.Parse(postid))

            Dim options As RegexOptions
            Dim pattern As String = String.Empty
            options = RegexOptions.IgnoreCase Or RegexOptions.Singleline
            pattern = "(src="")/"
            If Not MetaWeblogService.IsNullOrEmpty(myBlogger.mt_excerpt) Then
                myBlogger.mt_excerpt = Regex.Replace(myBlogger.mt_excerpt, pattern, "$1http://" & Context.Request.Url.Host & "/", options)
            End If

            If Not MetaWeblogService.IsNullOrEmpty(myBlogger.description) Then
                myBlogger.description = Regex.Replace(myBlogger.description, pattern, "$1http://" & Context.Request.Url.Host & "/", options)
            End If
            If Not MetaWeblogService.IsNullOrEmpty(myBlogger.mt_text_more) Then
                myBlogger.mt_text_more = Regex.Replace(myBlogger.mt_text_more, pattern, "$1http://" & Context.Request.Url.Host & "/", options)
            End If

        Catch exc As CookComputing.XmlRpc.XmlRpcFaultException
            LogException(exc)
            Throw
        Catch exc As System.Exception
            LogException(exc)
            Throw New CookComputing.XmlRpc.XmlRpcFaultException(0, GetString("GetPostError", "There was an error retrieving this item."))
        End Try
        Return myBlogger
    End Function

    ''' <summary>
    ''' This method returns the most recently created posts.  It utilizies
    ''' the numberOfPosts parameter as specified by the api.
    ''' </summary>
    ''' <param name="blogid">The id of the blog.</param>
    ''' <param name="username">The user's username.</param>
    ''' <param name="password">The user's password.</param>
    ''' <param name="numberOfPosts">The number of posts that should be returned.</param>
    ''' <returns>An array of posts.
    ''' </returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Function getRecentPosts(ByVal blogid As String, ByVal username As String, ByVal password As String, ByVal numberOfPosts As Integer) As Post() Implements IMetaWeblog.getRecentPosts
        InitializeMethodCall(username, password)
        Dim objArticleController As New DNNArticleController
        Dim objSearchConditions As New SearchCondition
        objSearchConditions.CreatedByUserID = _userInfo.UserID

        objSearchConditions.ApprovedType = ApprovedDisplayType.All
        objSearchConditions.featuredType = FeaturedDisplayType.All
        objSearchConditions.activeType = DisplayType.All
        objSearchConditions.modules = blogid.ToString()

        Dim articles As List(Of DNNArticleInfo) = objArticleController.GetPageArticlesBySQL(objSearchConditions, "publishdate desc", numberOfPosts, -1, False, 1, numberOfPosts)
        Dim articleinfo As DNNArticleInfo
        Dim myPosts() As Post = New Post() {}
        If articles.Count > 0 Then
            ReDim myPosts(articles.Count - 1)

            Dim Index As Integer = 0
            For Each articleinfo In articles
                With myPosts(Index)
                    .title = articleinfo.Title
                    .description = HttpContext.Current.Server.HtmlDecode((articleinfo.Description))
                    .dateCreated = articleinfo.CreatedDate
                    .pubDate = articleinfo.PublishDate
                    .postid = articleinfo.ItemId
                    .publish = articleinfo.IsApproved
                    .mt_text_more = HttpContext.Current.Server.HtmlDecode(articleinfo.Content)
                    Index += 1
                End With
            Next articleinfo
        End If

        Return myPosts
    End Function

    ''' <summary>
    ''' This methhod add a new item.  It maps the HTML into
    ''' into the needed textboxes.
    ''' </summary>
    ''' <param name="blogId">The id of the blog.</param>
    ''' <param name="username">The user's username.</param>
    ''' <param name="password">The user's password.</param>
    ''' <param name="post">The content of the post in metaweblog structure.</param>
    ''' <param name="publish">True if this blog should be published and false if it
    ''' is in draft mode.</param>
    ''' <returns>The item_id of the newly created item in string.
    ''' </returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Function newPost(ByVal blogId As String, ByVal username As String, ByVal password As String, ByVal post As Post, ByVal publish As Boolean) As String Implements IMetaWeblog.newPost, IBlogger.newPost
        InitializeMethodCall(username, password)
        Dim itemId As Integer = Null.NullInteger
        Try


            MakeImagesRelative(post)

            Dim objectcontroller As New DNNArticleController()
            Dim article As New DNNArticleInfo()

            article.ModuleId = Integer.Parse(blogId)
            If Not CanAddToModule(article.ModuleId) Then
                Throw New CookComputing.XmlRpc.XmlRpcFaultException(0, GetString("EditError", "There was an error editing this item."))
            End If
            article.CreatedByUser = _userInfo.UserID
            article.CreatedDate = Now()
            article.Title = post.title
            article.Description = GetDescription(post)

            If Not Null.IsNull(post.pubDate) Then
                article.PublishDate = post.pubDate
            ElseIf Not Null.IsNull(post.dateCreated) Then
                article.PublishDate = post.dateCreated
            Else
                article.PublishDate = Now()
            End If

            article.IsApproved = publish AndAlso AutoApprove
            article.UpdateDate = Now()
            article.Content = GetContent(post)
            article.ItemId = objectcontroller.AddDNNArticle(article)

            'category
            UpdateCategories(post.categories, article.ItemId)
            itemId = article.ItemId
            pubEditor.SendEmail(article, True, article.IsApproved, _portalSettings, ArticleSettings, IsSendEmail, _
                 Email, EmailSubject, EmailTemplate, NewArticleEmailSubject, _
                 NewArticleEmailTemplate, ApprovedArticleEmailSubject, ApprovedArticleEmailTemplate, SubscribeModule, SubscribeEmailSubject, SubscribeEmailTemplate)
        Catch exc As CookComputing.XmlRpc.XmlRpcFaultException
            LogException(exc)
            Throw
        Catch exc As System.Exception
            LogException(exc)
            Throw New CookComputing.XmlRpc.XmlRpcFaultException(0, GetString("EditError", "There was an error editing this item."))
        End Try
        Return itemid.ToString()

    End Function

    ''' <summary>
    ''' This method edits the post given the id.
    ''' </summary>
    ''' <param name="postid">The Item_id of the item to be updated.</param>
    ''' <param name="username">The user's username.</param>
    ''' <param name="password">The user's password.</param>
    ''' <param name="post">The content of the post in metaweblog structure.</param>
    ''' <param name="publish">True if this blog should be published and false if it
    ''' is in draft mode.</param>
    ''' <returns>True or false indicating whether the edit has occurred without
    ''' error or not</returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Function editPost(ByVal postid As String, ByVal username As String, ByVal password As String, ByVal post As Post, ByVal publish As Boolean) As Boolean Implements IMetaWeblog.editPost
        InitializeMethodCall(username, password)
        Dim retValue As Boolean = False
        Try

            MakeImagesRelative(post)

            Dim objectcontroller As New DNNArticleController()

            Dim item As DNNArticleInfo = objectcontroller.GetDNNArticleByItemID(Integer.Parse(postid))
            If item IsNot Nothing Then
                If Not CanModifyArticle(item) Then
                    Throw New CookComputing.XmlRpc.XmlRpcFaultException(0, GetString("EditError", "There was an error editing this item."))
                End If
                item.Title = post.title
                item.Description = GetDescription(post)
                If Not Null.IsNull(post.pubDate) Then
                    item.PublishDate = post.pubDate
                ElseIf Not Null.IsNull(post.dateCreated) Then
                    item.PublishDate = post.dateCreated
                End If
                If Not item.IsApproved Then
                    item.IsApproved = publish AndAlso AutoApprove
                End If
                item.UpdateDate = Now()
                item.Content = GetContent(post)
                objectcontroller.UpdateDNNArticle(item)

                'category
                UpdateCategories(post.categories, item.ItemId)

                retValue = True
            End If

        Catch exc As CookComputing.XmlRpc.XmlRpcFaultException
            LogException(exc)
            Throw
        Catch exc As System.Exception
            LogException(exc)
            Throw New CookComputing.XmlRpc.XmlRpcFaultException(0, GetString("EditError", "There was an error editing this item."))
        End Try
        Return retValue

    End Function

    ''' <summary>
    ''' A stub for deleting a post.  
    ''' </summary>
    ''' <param name="appKey">This parameter comes in but we do nothing with it while other
    ''' stuibs use this for authenication perposes.
    ''' </param>
    ''' <param name="postid">The id of the post.</param>
    ''' <param name="username">The user's username.</param>
    ''' <param name="password">The user's password.</param>
    ''' <param name="publish">Not used in the body of the function, but supplied 
    ''' to satisfy the API</param>
    ''' <returns>True or false indicating the success or failure of the function</returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Function deletePost(ByVal appKey As String, ByVal postid As String, ByVal username As String, ByVal password As String, <CookComputing.XmlRpc.XmlRpcParameterAttribute(Description:="Where applicable, this specifies whether the blog should be republished after the post has been deleted.")> ByVal publish As Boolean) As Boolean Implements IMetaWeblog.deletePost, IBlogger.deletePost
        InitializeMethodCall(username, password)
        Dim retValue As Boolean = False
        Try

            Dim objectcontroller As New DNNArticleController()
            Dim item As DNNArticleInfo = objectcontroller.GetDNNArticleByItemID(Integer.Parse(postid))
            If item IsNot Nothing Then
                If Not CanModifyArticle(item) Then
                    Throw New CookComputing.XmlRpc.XmlRpcFaultException(0, GetString("DeletePostError", "There was an error deleting this item."))
                End If
                objectcontroller.DeleteDNNArticle(item.ModuleId, item.ItemId)
                retValue = True
            End If

        Catch exc As CookComputing.XmlRpc.XmlRpcFaultException
            LogException(exc)
            Throw
        Catch exc As System.Exception
            LogException(exc)
            Throw New CookComputing.XmlRpc.XmlRpcFaultException(0, GetString("DeletePostError", "There was an error deleting this item."))
        End Try

        Return retValue
    End Function


    ''' <summary>
    ''' The API will call ths method when it needs a list of categories for a 
    ''' specific blog.
    ''' </summary>
    ''' <param name="blogid">The dnn moduleid of the blog.</param>
    ''' <param name="username">The user's username.</param>
    ''' <param name="password">The user's password.</param>
    ''' <returns>An array of CategoryInfo structures.
    ''' </returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Function getCategories(ByVal blogid As String, ByVal username As String, ByVal password As String) As MetaWebLogCategoryInfo() Implements IBlogger.getCategories
        InitializeMethodCall(username, password)
        Dim myReturn() As MetaWebLogCategoryInfo
        Dim catlogctrl As New CategoryController
        Dim tmpList As ArrayList
        tmpList = catlogctrl.GetByModules(Integer.Parse(blogid), False, True)

        Dim displaycategories As New ArrayList
        For Each objCategory As CategoryInfo In tmpList
            If objCategory.AddRoles = "" Or IsInRoles(objCategory.AddRoles) Then
                displaycategories.Add(objCategory)
            End If
        Next

        ReDim myReturn(displaycategories.Count - 1)
        Dim index As Integer
        For index = 0 To displaycategories.Count - 1
            Dim obj As CategoryInfo
            obj = displaycategories(index)
            With myReturn(index)
                .description = obj.ItemID.ToString() + " " + obj.Title.Replace(".", " ")
                myReturn(index).htmlUrl = "http://google.com"
                myReturn(index).rssUrl = "http://google.com"
            End With
        Next
        Return myReturn
    End Function

    ''' <summary>
    ''' This function gets called when an image is copied to the clipboard
    ''' and pasted into the post
    ''' </summary>
    ''' <param name="blogid">The blog id.</param>
    ''' <param name="username">The user's username.</param>
    ''' <param name="password">The user's password.</param>
    ''' <param name="mediaobject">A media object.</param>
    ''' <returns>The url of where the file resides.</returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function newMediaObject(ByVal blogid As Object, ByVal username As String, ByVal password As String, ByVal mediaobject As mediaObject) As mediaObjectInfo Implements IMetaWeblog.newMediaObject
        InitializeMethodCall(username, password)
        Dim myreturn As mediaObjectInfo
        Try

            Dim htmlRoot As String
            Dim dnnFilepath As String

            Dim fileName As String = String.Empty
            Dim filePath As String = String.Empty
            myreturn.url = ""

            Dim allowFileExts As String = "," + Entities.Host.HostSettings.GetHostSetting("FileExtensions").ToLower + ","

            Dim dnnFolderpath As String

            'save the image

            Try
                fileName = mediaobject.name.Replace("WindowsLiveWriter", "WLW")
                fileName = fileName.Replace("/", "-").Replace(" ", "_")
                fileName = HttpContext.Current.Server.UrlEncode(fileName)

                Dim strExt As String = System.IO.Path.GetExtension(fileName).Replace(".", "")
                If String.IsNullOrEmpty(strExt) OrElse allowFileExts.IndexOf("," + strExt.ToLower + ",") = -1 Then
                    Throw New CookComputing.XmlRpc.XmlRpcFaultException(0, GetString("SaveError", String.Format("File {0} refused. Uploading this type of file is not allowed.", fileName)))
                End If

                dnnFolderpath = "DNNArticle/Files/" & Integer.Parse(blogid.ToString()).ToString() & "/WLWimages/"
                dnnFilepath = dnnFolderpath & fileName
                'Physical Mapping Path
                filePath = _portalSettings.HomeDirectoryMapPath + dnnFilepath.Replace("/", "\")
                Using fileStream As New System.IO.FileStream(CreateFoldersForFilePath(filePath), IO.FileMode.Create)
                    Dim writer As New System.IO.BinaryWriter(fileStream)
                    writer.Write(mediaobject.bits)
                    fileStream.Close()
                End Using
            Catch exc As System.IO.IOException
                Throw New CookComputing.XmlRpc.XmlRpcFaultException(0, GetString("ImageSaveError", "An error occurred while saving an image related to this post."))
            End Try

            'the replace is done in case the portal folder is on the server root
            htmlRoot = _portalSettings.HomeDirectory.Replace("\", "/")
            htmlRoot += dnnFilepath
            myreturn.url = htmlRoot


        Catch exc As CookComputing.XmlRpc.XmlRpcFaultException
            LogException(exc)
            Throw
        Catch exc As System.Exception
            LogException(exc)
            Throw New CookComputing.XmlRpc.XmlRpcFaultException(0, GetString("ImageSaveError", "An error occurred while saving an image related to this post."))
        End Try

        Return myreturn
    End Function
#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Validates a user given the credentials
    ''' </summary>
    ''' <param name="username"></param>
    ''' <param name="password"></param>
    ''' <returns>User info object of the user</returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Function ValidateUser(ByVal username As String, ByVal password As String, ByVal ipAddress As String) As Entities.Users.UserInfo
        Dim _user As Entities.Users.UserInfo = Nothing
        Try

            Dim loginStatus As DotNetNuke.Security.Membership.UserLoginStatus = DotNetNuke.Security.Membership.UserLoginStatus.LOGIN_FAILURE
            _user = Entities.Users.UserController.ValidateUser(_portalSettings.PortalId, username, password, "", _portalSettings.PortalName, ipAddress, loginStatus)
            If _user.Roles Is Nothing Then
                _user.Roles = GetRolesByUser(_user.UserID, _portalSettings.PortalId)
            End If
            If loginStatus = DotNetNuke.Security.Membership.UserLoginStatus.LOGIN_FAILURE Then
                Throw New CookComputing.XmlRpc.XmlRpcFaultException(0, GetString("UserInvalid", "Either the username or the password is invalid. "))
            End If

        Catch exc As CookComputing.XmlRpc.XmlRpcFaultException
            Throw
        Catch exc2 As System.Exception
            Throw New CookComputing.XmlRpc.XmlRpcFaultException(0, GetString("AuthenticationError", "An error occurred while trying to authenticate the user. "))
        End Try
        Return _user
    End Function

    Private Function GetRolesByUser(ByVal userId As Integer, ByVal portalId As Integer) As String()
        Dim dr As IDataReader
        Dim arr As New ArrayList

        Dim procName As String = "GetRolesByUser"
        Dim args() As Object = {userId, portalId}
        dr = DotNetNuke.Data.DataProvider.Instance().ExecuteReader(procName, args)
        Do While dr.Read()
            arr.Add(dr("RoleName").ToString())
        Loop
        dr.Close()

        Return DirectCast(arr.ToArray(GetType(String)), String())
    End Function

    ''' <summary>
    ''' Get the portal setting object given the tabId and the portal alias
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub GetPortalSettings()
        Dim mPortalId As Integer = -1

        Try
            Dim objRequest As HttpRequest = Context.Request
            If Not objRequest("portalid") Is Nothing Then
                mPortalId = Integer.Parse(objRequest("portalid"))
            End If

            If Not objRequest("moduleid") Is Nothing Then
                _moduleid = Integer.Parse(objRequest("moduleid"))
                _tabId = pubModule.GetTabIDByModuleId(_moduleid)
                mPortalId = pubModule.GetPortalIDByModuleID(CStr(_moduleid))
            End If

            Dim objPortalAliasController As New Entities.Portals.PortalAliasController
            Dim objPortalAliases As Entities.Portals.PortalAliasCollection = objPortalAliasController.GetPortalAliasByPortalID(mPortalId)
            Dim objPortalAlias As Entities.Portals.PortalAliasInfo = Nothing
            Dim strAlias As String

            For Each strAlias In objPortalAliases.Keys
                objPortalAlias = objPortalAliases(strAlias)
                Exit For
            Next strAlias

            Dim objPortalController As New Entities.Portals.PortalController()
            Dim objPortal As Entities.Portals.PortalInfo = objPortalController.GetPortal(mPortalId)

            _portalSettings = New Entities.Portals.PortalSettings(_tabId, objPortalAlias)
            ArticleSettings = (New Entities.Modules.ModuleController).GetModuleSettings(_moduleid)
        Catch exc As CookComputing.XmlRpc.XmlRpcFaultException
            Throw
        Catch ex As System.Exception
            Throw New CookComputing.XmlRpc.XmlRpcFaultException(0, _
                  GetString("PortalLoadError", "Please check your URL to make sure you entered the correct URL.  You can find the URL in module settings of main DNNArticle."))
        End Try
    End Sub

    ''' <summary>
    ''' This method gets retrieves the portalid equal to the portal alias.
    ''' </summary>
    ''' <param name="portalAlias"></param>
    ''' <returns>The site id.</returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Function GetPortalIDFromAlias(ByVal portalAlias As String) As Integer
        Dim PortalController As New Entities.Portals.PortalController
        Dim retVal As Integer = -1
        Try
            Dim dr As IDataReader = DotNetNuke.Data.DataProvider.Instance().GetPortalByAlias(portalAlias)
            If dr.Read Then
                retVal = dr.GetInt32(dr.GetOrdinal("PortalID"))
            End If
            dr.Close()
        Catch ex As Exception

        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' This method takes a file path and creates the folder that holds
    ''' the file if it does not exist yet.
    ''' </summary>
    ''' <param name="folderPath">The file path whose folder should be created.  </param>
    ''' <returns>The folder path on which to save the file to.</returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Function CreateFoldersForFilePath(ByVal folderPath As String) As String
        Dim tmp As String = folderPath.Substring(0, folderPath.LastIndexOf("\"))

        ' Check the Directory Exists
        If Not System.IO.Directory.Exists(tmp) Then
            ' Create the Folders 
            System.IO.Directory.CreateDirectory(tmp)
        End If

        Return folderPath
    End Function

    ''' <summary>
    ''' The DNN API has a special keep relative= true to keep links relative.
    ''' </summary>
    ''' <param name="post">The post whose links we wish to make relative.</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub MakeImagesRelative(ByRef post As Post)


        Dim pattern As String
        Dim options As RegexOptions
        Dim port As String = Context.Request.Url.Port.ToString()
        If port <> "80" Then
            port = ":" & port
        Else
            port = String.Empty
        End If

        Dim portafterrootHost As String = Context.Request.Url.Host + port

        options = RegexOptions.IgnoreCase Or RegexOptions.Singleline
        pattern = "((?:src|href)\s*?=\s*?"")http[s]*://" + (portafterrootHost)

        If Not MetaWeblogService.IsNullOrEmpty(post.mt_excerpt) Then
            post.mt_excerpt = Regex.Replace(post.mt_excerpt, pattern, "$1", options)
        End If
        If Not MetaWeblogService.IsNullOrEmpty(post.description) Then
            post.description = Regex.Replace(post.description, pattern, "$1", options)
        End If
        If Not MetaWeblogService.IsNullOrEmpty(post.mt_text_more) Then
            post.mt_text_more = Regex.Replace(post.mt_text_more, pattern, "$1", options)
        End If

    End Sub

    Private Function getMetaWebLogCategoryInfosFromItemCategoryInfo(ByVal ci As CategoryInfo) As MetaWebLogCategoryInfo
        Dim myreturn As New MetaWebLogCategoryInfo
        With myreturn
            .description = ci.description
            .htmlUrl = ci.htmlUrl
            .rssUrl = ci.rssUrl
        End With
        Return myreturn
    End Function

    Private Function getMetaWebLogCategoryInfosFromCateogryInfos(ByVal ci() As CategoryInfo) As MetaWebLogCategoryInfo()
        Dim myreturn(ci.Length - 1) As MetaWebLogCategoryInfo
        Dim index As Integer
        For index = 0 To ci.Length - 1
            myreturn(index) = getMetaWebLogCategoryInfosFromItemCategoryInfo(ci(index))
        Next
        Return myreturn
    End Function

    ''' <summary>
    ''' A common method to the initilization of any method call.  It validates
    ''' the user and sets the necessary properties.
    ''' </summary>
    ''' <param name="username">The user's username.</param>
    ''' <param name="password">The user's password.</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub InitializeMethodCall(ByVal username As String, ByVal password As String)
        Try
            ' load the portal settings object from alias
            GetPortalSettings()

            ' validate the user
            _userInfo = ValidateUser(username, password, Context().Request.UserHostAddress)

        Catch exc As System.Exception

            LogException(exc)
            Throw

        End Try
    End Sub

    ''' <summary>
    ''' This maps the string to the resx.  Most of the texts needed
    ''' can be found in the main dnn resource file.
    ''' </summary>
    ''' <param name="localizationKey">The key in the resource file.</param>
    ''' <param name="defaultValue">The default value if the localization fails.</param>
    ''' <returns>The translated string.</returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Function GetString(ByVal localizationKey As String, ByVal defaultValue As String) As String
        Dim retvalue As String
        retvalue = MetaWeblogService.GetString(localizationKey, defaultValue)
        Return retvalue
    End Function

    ''' <summary>
    ''' Simple wrapper for logging an error
    ''' </summary>
    ''' <param name="ex">The exception to be logged.</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub LogException(ByVal ex As Exception)
        Try

            Services.Exceptions.Exceptions.LogException(ex)

        Catch Exp As System.Exception

        End Try
    End Sub

    Private Function CanAddToModule(ByVal moduleId As Integer) As Boolean
        Dim objArticlePermission As DNNArticlePermission = DNNArticlePermissionController.CreateDNNArticlePermission(moduleId)
        Return IsInRoles(objArticlePermission.GetAddPermissions()) Or IsInRoles(objArticlePermission.GetApprovePermissions()) Or IsInRoles(objArticlePermission.GetAuthorizedAuthorPermissions())
    End Function

    Private Function CanModifyArticle(ByVal article As DNNArticleInfo) As Boolean
        If article.CreatedByUser = _userInfo.UserID AndAlso CanAddToModule(article.ModuleId) Then Return True
        Dim objArticlePermission As DNNArticlePermission = DNNArticlePermissionController.CreateDNNArticlePermission(article.ModuleId)
        Return IsInRoles(objArticlePermission.GetApprovePermissions())
    End Function

    Private Function IsInRoles(ByVal roles As String) As Boolean
        Dim isinrole As String = False.ToString()
        Dim arrRoles As String() = roles.Split(";".ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
        Dim InRole As String
        For Each InRole In arrRoles
            ' Super users are allowed to edit with Writer
            If _userInfo.IsSuperUser Or _userInfo.IsInRole(InRole) Then
                isinrole = True.ToString()
                Exit For
            End If
        Next
        Return CType(isinrole, Boolean)
    End Function

    Private Function GetDescription(ByRef content As Post) As String
        Dim retValue As String = String.Empty
        If Not MetaWeblogService.IsNullOrEmpty(content.mt_excerpt) Then
            retValue = content.mt_excerpt
        ElseIf Not MetaWeblogService.IsNullOrEmpty(content.mt_text_more) AndAlso Not MetaWeblogService.IsNullOrEmpty(content.description) Then
            retValue = content.description
        ElseIf content.description <> "" AndAlso content.description.IndexOf("<!--more-->") > 0 Then
            retValue = content.description.Substring(0, content.description.IndexOf("<!--more-->"))
        Else
            retValue = content.description
        End If
        Return retValue
    End Function

    Private Function GetContent(ByRef content As Post) As String
        Dim retValue As String = String.Empty
        If MetaWeblogService.IsNullOrEmpty(content.mt_excerpt) AndAlso Not MetaWeblogService.IsNullOrEmpty(content.mt_text_more) AndAlso Not MetaWeblogService.IsNullOrEmpty(content.description) Then
            retValue = content.mt_text_more
        ElseIf content.description <> "" AndAlso content.description.IndexOf("<!--more-->") > 0 Then
            retValue = content.description.Substring(content.description.IndexOf("<!--more-->")).Replace("<!--more-->", "")
        Else
            retValue = ""
        End If
        Return retValue
    End Function

    Private Function getArticleCategories(ByVal articleid As Integer) As String()
        Dim objArticleController As New DNNArticleController
        Dim objArticleInfo As DNNArticleInfo = objArticleController.GetDNNArticleByItemID(articleid)
        Dim newcategories As New CategoryController
        Dim categoryList As ArrayList = newcategories.GetByModules(objArticleInfo.ModuleId, False, True)
        Dim tmpCategories As New Hashtable
        For Each objcategory As CategoryInfo In categoryList
            tmpCategories.Add(objcategory.ItemID, objcategory.ItemID.ToString() + " " + objcategory.Title.Replace(".", " "))
        Next

        Dim articleCategories As New ArticleAssignedCategoriesController
        Dim catInArray As List(Of CategoryInfo) = articleCategories.GetArticleCategoriesByArticleID(articleid)
        Dim myReturn(catInArray.Count - 1) As String
        Dim index As Integer = 0
        For Each cat As CategoryInfo In catInArray
            myReturn(index) = CType(tmpCategories(cat.ItemID), String)
            index += 1
        Next
        Return myReturn
    End Function

    Private Sub UpdateCategories(ByVal categories As String(), ByVal articleid As Integer)
        Dim objArticleAssignedCategoriesController As New ArticleAssignedCategoriesController
        Dim curCategories As List(Of CategoryInfo) = objArticleAssignedCategoriesController.GetArticleCategoriesByArticleID(articleid)
        Dim newCategories As New List(Of Integer)

        Dim cat As String
        For Each cat In categories
            Dim itemid_name() As String = cat.Split(" ".ToCharArray())
            newCategories.Add(Integer.Parse(itemid_name(0)))
        Next

        Dim catInfo As CategoryInfo
        Dim oldcatId As Integer
        For Each catInfo In curCategories
            Dim find As Boolean = False
            For Each oldcatId In newCategories
                If catInfo.ItemID = oldcatId Then
                    find = True
                    Exit For
                End If
            Next
            If (Not find) Then
                objArticleAssignedCategoriesController.Delete(catInfo.ItemID, articleid)
            End If
        Next
        Dim newcatId As Integer
        For Each newcatId In newCategories
            Dim find As Boolean = False
            For Each catInfo In curCategories
                If catInfo.ItemID = newcatId Then
                    find = True
                    Exit For
                End If
            Next
            If Not find Then
                '' need to add
                Dim acainfo As New ArticleAssignedCategoriesInfo
                acainfo.ArticleID = articleid
                acainfo.CategoryID = newcatId
                objArticleAssignedCategoriesController.AddDNNArticleCategories(acainfo)
            End If
        Next

    End Sub

#Region "EmailandAutoApprove"
    ''' <summary>
    ''' If this is empty and if it returns true, then the article just created is autmatically
    ''' approved
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Protected ReadOnly Property AutoApprove() As Boolean
        Get
            Dim AddRoles As String
            Dim ApproveRole As String
            Dim AuthorizedAuthorRoles As String
            Dim objArticlePermission As DNNArticlePermission = DNNArticlePermissionController.CreateDNNArticlePermission(_moduleid)
            AddRoles = objArticlePermission.GetAddPermissions()
            ApproveRole = objArticlePermission.GetApprovePermissions()
            AuthorizedAuthorRoles = objArticlePermission.GetAuthorizedAuthorPermissions()

            Dim _AutoApprove As Boolean = False
            If ArticleSettings("AutoApprove") IsNot Nothing Then _AutoApprove = CBool(ArticleSettings("AutoApprove"))

            Return _AutoApprove Or objArticlePermission.CanApproveArticle _
                Or IsInRoles(AuthorizedAuthorRoles) _
                Or IsInRoles(ApproveRole)

        End Get
    End Property

    Protected ReadOnly Property EmailTemplate() As String
        Get
            Return pubModule.GetTemplate(ArticleSettings, "EmailTemplateTypeSetting", _
                                       "EmailTemplateFileSetting", "EmailTemplate", _
                                       Localization.GetString("DefaultEmailTemplate", LocalResourceFile), _
                                       Common.Globals.ResolveUrl("~/desktopmodules/dnnarticle/Templates/"), _
                                       HttpContext.Current.Server)
            End Get
    End Property

    Protected ReadOnly Property EmailSubject() As String
        Get
            If Not Null.IsNull(ArticleSettings("EmailSubject")) Then
                Return ArticleSettings("EmailSubject").ToString()
            Else
                Return Localization.GetString("DefaultEmailSubject", LocalResourceFile)
            End If
        End Get
    End Property

    Protected ReadOnly Property NewArticleEmailSubject() As String
        Get
            If Not Null.IsNull(ArticleSettings("NewArticleEmailSubjectToAuthor")) Then
                Return ArticleSettings("NewArticleEmailSubjectToAuthor").ToString()
            Else
                Return Localization.GetString("DefaultNewArticleEmailSubjectToAuthor", LocalResourceFile)
            End If
        End Get
    End Property

    Protected ReadOnly Property NewArticleEmailTemplate() As String
        Get
            If Not Null.IsNull(ArticleSettings("NewArticleEmailTemplateToAuthor")) Then
                Return ArticleSettings("NewArticleEmailTemplateToAuthor").ToString()
            Else
                Return Localization.GetString("DefaultNewArticleEmailTemplateToAuthor", LocalResourceFile)
            End If
        End Get
    End Property

    Protected ReadOnly Property ApprovedArticleEmailSubject() As String
        Get
            If Not Null.IsNull(ArticleSettings("ApprovedArticleEmailSubjectToAuthor")) Then
                Return ArticleSettings("ApprovedArticleEmailSubjectToAuthor").ToString()
            Else
                Return Localization.GetString("DefaultApprovedArticleEmailSubjectToAuthor", LocalResourceFile)
            End If
        End Get
    End Property

    Protected ReadOnly Property ApprovedArticleEmailTemplate() As String
        Get
            If Not Null.IsNull(ArticleSettings("ApprovedArticleEmailTemplateToAuthor")) Then
                Return ArticleSettings("ApprovedArticleEmailTemplateToAuthor").ToString()
            Else
                Return Localization.GetString("DefaultApprovedArticleEmailTemplateToAuthor", LocalResourceFile)
            End If
        End Get
    End Property

    Protected ReadOnly Property SubscribeModule() As Integer
        Get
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
                Dim myModulecontroller As New Entities.Modules.ModuleController()
                Dim mySettings As Hashtable = myModulecontroller.GetModuleSettings(SubscribeModule)

                Return CType(mySettings("EmailSubject"), String)
            Else
                Return ""


            End If
        End Get
    End Property

    Protected ReadOnly Property SubscribeEmailTemplate() As String
        Get
            If Not Null.IsNull(SubscribeModule) Then
                Dim myModulecontroller As New Entities.Modules.ModuleController()
                Dim mySettings As Hashtable = myModulecontroller.GetModuleSettings(SubscribeModule)

                Return CType(mySettings("EmailTemplate"), String)
            Else
                Return ""


            End If
        End Get
    End Property

    Protected ReadOnly Property SubScribeRole() As String
        Get
            Return CType(ArticleSettings("EmailSubscribeRole"), String)
        End Get
    End Property

    Protected ReadOnly Property Email() As String
        Get
            If (Not Null.IsNull(ArticleSettings("Email"))) Then
                Return CType(ArticleSettings("Email"), String)
            Else
                Return ""
            End If
        End Get
    End Property

    Protected ReadOnly Property IsSendEmail() As Boolean
        Get
            If (Not Null.IsNull(ArticleSettings("IsSendEmail"))) Then
                Return CType(ArticleSettings("IsSendEmail"), Boolean)
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property LocalResourceFile() As String
        Get
            Return Modules.DNNArticle.pubModule.GetSharedResourceFile()
        End Get
    End Property
#End Region
#End Region

End Class
End Namespace
