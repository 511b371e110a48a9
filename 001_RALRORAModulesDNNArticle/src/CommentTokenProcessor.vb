' Turns a stored article comment into HTML. CommentTokenProcess.GetCommentContent fills a template
' in a fixed order: view URL, author name, dates, photo, encoded comment body, shortened text, top
' category, one token per public property, then portal and tab names and the profile image. It
' then hands the text to the CommentTokenProcessor singleton. That singleton reads the enabled
' provider type names once from an XML manifest and runs each provider over the text in turn. The
' five-argument overload adds platform environment tokens for the author and the viewing user
' afterwards.
#Region " Namespaces "
Imports System.IO
Imports System.IO.StringWriter
Imports System.IO.Path
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI

Imports System.Xml

Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Common.Utilities.XmlUtils
Imports DotNetNuke.Common.Utilities.Null
Imports DotNetNuke.Entities.Users
Imports DotNetNuke.Framework
Imports DotNetNuke.Framework.Providers
Imports DotNetNuke.Services.Search
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Services.Tokens
#End Region

Public Class CommentTokenProcess

    Public Sub New()

    End Sub


    Public Function GetCommentContent(ByVal DNNArticleCommentInfo As DNNArticleCommentInfo, ByVal CommentTemplate As String, ByVal portalSettings As DotNetNuke.Entities.Portals.PortalSettings, ByVal tabid As Integer) As String
        Dim temp As String
        Dim i As Integer
        Dim obj As DNNArticleCommentInfo
        temp = CommentTemplate
        obj = DNNArticleCommentInfo
        Dim objController As New DNNArticleController
        ' The parent article is loaded only to build [VIEWURL], with -1 and an empty parameter
        ' list passed to TokenProcessor.GetViewURL.
        Dim objDNNArticle As DNNArticleInfo = objController.GetDNNArticleByItemID(obj.DNNArticleID)
        Dim strViewURL As String = TokenProcessor.GetViewURL(objDNNArticle, -1, New String() {})
        temp = temp.Replace("[VIEWURL]", strViewURL)
        ' A negative user id means the comment has no account, and CreatedByUser then decides the
        ' name. A negative number there gives the localized default name. A non-negative number is
        ' looked up as a user id, and the tokens stay in place if no user is found. Any other text
        ' is shown HTML-encoded.
        If obj.CreatedByUserID < 0 Then
            If IsNumeric(obj.CreatedByUser) Then
                If Integer.Parse(obj.CreatedByUser) < 0 Then
                    temp = temp.Replace("[CREATEDBYUSER]", Localization.GetString("DefaultUserName.Text", pubModule.GetSharedResourceFile))
                    temp = temp.Replace("[USERENTERNAME]", Localization.GetString("DefaultUserName.Text", pubModule.GetSharedResourceFile))
                Else
                    Dim objUserController As New DotNetNuke.Entities.Users.UserController
                    Dim objUserInfo As DotNetNuke.Entities.Users.UserInfo
                    objUserInfo = objUserController.GetUser(portalSettings.PortalId, Integer.Parse(obj.CreatedByUser))
                    If Not objUserInfo Is Nothing Then
                        temp = temp.Replace("[CREATEDBYUSER]", objUserInfo.DisplayName)
                        temp = temp.Replace("[USERENTERNAME]", objUserInfo.DisplayName)
                    End If
                End If
            Else
                temp = temp.Replace("[CREATEDBYUSER]", HttpUtility.HtmlEncode(obj.CreatedByUser))
                temp = temp.Replace("[USERENTERNAME]", HttpUtility.HtmlEncode(obj.CreatedByUser))
            End If
        Else
            ' For comments from an account, only [CREATEDBYUSER] is filled in this branch.
            Dim objUserController As New DotNetNuke.Entities.Users.UserController
            Dim objUserInfo As DotNetNuke.Entities.Users.UserInfo
            objUserInfo = objUserController.GetUser(portalSettings.PortalId, obj.CreatedByUserID)
            If Not objUserInfo Is Nothing Then
                temp = temp.Replace("[CREATEDBYUSER]", objUserInfo.DisplayName)
            End If
        End If

        temp = ProcessDate(temp, obj)
        temp = pubModule.ProcessUserPhoto(obj.CreatedByUserID, portalSettings.PortalId, temp)
        ' Encoding first makes markup typed into a comment show as text. The Nothing check covers
        ' a comment with no text.
        Dim strComment As String = HttpUtility.HtmlEncode(obj.Comment)
        If strComment Is Nothing Then
            strComment = ""
        End If
        ' Square brackets in the comment are written as character references so later token
        ' steps do not read the comment text as tokens.
        strComment = strComment.Replace("[", "&#91;").Replace("]", "&#93;")
        ' CRLF is replaced first, so a Windows line break becomes one <br/> instead of two.
        temp = temp.Replace("[COMMENT]", strComment.Replace(vbCrLf, "<br/>").Replace(Chr(13), "<br/>").Replace(Chr(10), "<br/>"))
        ' The shortened form gets the encoded, bracket-escaped text without the <br/> conversion.
        temp = pubModule.ProcessShortenByKey("SHORTENCOMMENT", temp, strComment)
        temp = pubModule.ProcessTopCategory(obj.DNNArticleID, temp)

        temp = pubModule.ProcessExist(obj, obj.GetType(), temp)
        ' Each property name, upper-cased with the en-us culture, becomes a token, and a property
        ' that evaluates to Nothing clears its token. Comment maps to [COMMENT], which was already
        ' filled above, so the raw comment text never enters this pass.
        Dim props As System.Collections.ArrayList = CBO.GetPropertyInfo(GetType(DNNArticleCommentInfo))
        For i = 0 To props.Count - 1
            Dim propinfo As System.Reflection.PropertyInfo = CType(props.Item(i), System.Reflection.PropertyInfo)
            If (DataBinder.Eval(obj, propinfo.Name) Is Nothing) Then
                temp = temp.Replace("[" & propinfo.Name.ToUpper(System.Globalization.CultureInfo.GetCultureInfo("en-us")) & "]", "")
            Else
                temp = temp.Replace("[" & propinfo.Name.ToUpper(System.Globalization.CultureInfo.GetCultureInfo("en-us")) & "]", DataBinder.Eval(obj, propinfo.Name).ToString)
            End If

        Next

        temp = temp.Replace("[PORTALNAME]", portalSettings.PortalName)
        temp = temp.Replace("[TABNAME]", portalSettings.ActiveTab.TabName)
        temp = pubModule.ProcessProfileImage(obj.CreatedByUserID, portalSettings.PortalId, temp)


        ' Plug-in providers run last and see the text after all built-in tokens are replaced.
        temp = CommentTokenProcessor.Instance().Process(DNNArticleCommentInfo, temp, portalSettings, tabid)

        Return temp
    End Function
    ''' <summary>
    ''' Runs the full template first, then replaces environment tokens in the SystemMessages scope.
    ''' The author and the accessing user are attached only when the author's account is found.
    ''' </summary>
    Public Function GetCommentContent(ByVal obj As DNNArticleCommentInfo, ByVal CommentTemplate As String, ByVal portalSettings As DotNetNuke.Entities.Portals.PortalSettings, ByVal tabid As Integer, ByVal currentuser As UserInfo) As String
        Dim temp As String
        temp = Me.GetCommentContent(obj, CommentTemplate, portalSettings, tabid)
        Dim objUserController As New UserController()

        Dim objUser As UserInfo = objUserController.GetUser(portalSettings.PortalId, obj.CreatedByUserID)
        Dim objAT As New DotNetNuke.Services.Tokens.TokenReplace(Scope.SystemMessages)
        If Not objUser Is Nothing Then
            objAT.AccessingUser = currentuser
            objAT.User = objUser
        End If
        temp = objAT.ReplaceEnvironmentTokens(temp)
        Return temp
    End Function

    ''' <summary>
    ''' [DATE] and [CREATEDDATE] both format the comment's creation date.
    ''' </summary>
    Private Function ProcessDate(ByVal strContent As String, ByVal obj As DNNArticleCommentInfo) As String

        Dim strValue As String

        strValue = pubModule.ProcessDateByKey("DATE", strContent, obj.CreatedDate)
        strValue = pubModule.ProcessDateByKey("CREATEDDATE", strValue, obj.CreatedDate)

        Return strValue
    End Function

End Class

Public Class CommentTokenProcessor
    ''' <summary>
    ''' A missing manifest gives an empty list, and Process then returns the template unchanged.
    ''' Each provider node needs Enable and Name children, and Enable must parse as a Boolean. Only
    ''' enabled names are kept, in manifest order.
    ''' </summary>
    Private Function GetProviders() As List(Of String)
        Dim lst As New List(Of String)
        Dim strFile As String
        strFile = HttpContext.Current.Server.MapPath("~/desktopmodules/DnnArticle/Components/TokenProcessor/manifests/CommentTokenProviders.xml")
        If System.IO.File.Exists(strFile) Then
            Dim sr As StreamReader = System.IO.File.OpenText(strFile)
            Dim contents As String = sr.ReadToEnd()
            sr.Close()

            Dim objDoc As New XmlDocument
            ' With no resolver, external DTDs or entities referenced by the manifest are not
            ' fetched.
            objDoc.XmlResolver = Nothing
            objDoc.LoadXml(contents)
            Dim providersNode As XmlNode = DotNetNuke.Common.Globals.GetContent(objDoc.InnerXml, "providers")
            For Each nd As XmlNode In providersNode.SelectNodes("provider")
                Dim brtemp As Boolean = Boolean.Parse(nd.SelectSingleNode("Enable").InnerText)
                Dim strName As String = nd.SelectSingleNode("Name").InnerText
                If brtemp = True Then
                    lst.Add(strName)
                End If
            Next
        End If

        Return lst
    End Function
    Private providers As List(Of String)

#Region "Constructors"
    ''' <summary>
    ''' The shared instance lives for the application domain, so the manifest is read once and later
    ''' edits are not seen until the application restarts.
    ''' </summary>
    Private Shared sharedins As CommentTokenProcessor = Nothing
    Private Sub New()

        providers = GetProviders()

    End Sub

    Public Shared Function Instance() As CommentTokenProcessor
        If sharedins Is Nothing Then
            sharedins = New CommentTokenProcessor
        End If
        Return sharedins
    End Function

#End Region
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Process the Template replacing out the tokens
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Function Process(ByVal obj As DNNArticleCommentInfo, ByVal Template As String, ByVal portalSettings As DotNetNuke.Entities.Portals.PortalSettings, ByVal tabid As Integer) As String
        Dim strProvider As String
        Dim objProcessor As ICommentToken
        Dim strOutput As String = Template

        For Each strProvider In providers
            Try
                objProcessor = CType(DotNetNuke.Framework.Reflection.CreateObject(strProvider, strProvider, True), ICommentToken)
                If Not strOutput Is Nothing Then
                    strOutput = objProcessor.ProcessToken(obj, strOutput, portalSettings, tabid)
                End If
            Catch e As Exception
                ' an error with one provider should not prevent the rendering of subsequent providers
            End Try
        Next

        Return strOutput
    End Function


End Class
