Namespace SocialNetworking
Public Class Twitter

    ''' <summary>
    ''' GetPosting subtracts one from this limit, so a value of 140 gives postings of at most 139
    ''' characters. It is a shared field, so changing it affects every later posting.
    ''' </summary>
    Public Shared MaxNumberOfCharactersInPost As Integer = 140
    ''' <summary>
    ''' Get a url for the AuthorizeRedirect when initially setting up Twitter account
    ''' </summary>
    ''' <param name="PortalID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetTwitterPostbackURL(ByVal PortalID As Int32) As String

        ' returns https://servername/handlers/TwitterOAuth.ashx
        Dim SecureBaseUrl As String
        Dim UnmanagedResource As String = DotNetNuke.Common.ResolveUrl(Common.PathToResources & "handlers/TwitterOAuth.ashx")
        ' This needs a live request. Scheme, host and port come from the current request, so the
        ' handler address uses whatever scheme that request used.
        SecureBaseUrl = System.Web.HttpContext.Current.Request.Url.GetLeftPart(UriPartial.Authority)
        SecureBaseUrl = SecureBaseUrl & UnmanagedResource & "?PortalID=" & PortalID.ToString
        Return SecureBaseUrl

    End Function

    Public Shared Function GetTwitterPosting(ByVal article As DAL.InfoArticle, ByVal _userinfo As DotNetNuke.Entities.Users.UserInfo, ByVal _portalsettings As DotNetNuke.Entities.Portals.PortalSettings) As String

        Dim posting As String = ""

        posting = General.GetPosting(article, _userinfo, _portalsettings, MaxNumberOfCharactersInPost)

        Return posting

    End Function

    ''' <summary>
    ''' Check to see if we've done our setup via OAuth process to determine if we're 
    ''' authorized to post to Twitter
    ''' Note: that what really tells you you have a problem is if it tries to post, but it 
    ''' fails for authentication reasons
    ''' </summary>
    ''' <param name="PortalID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CanPostToTwitter(ByVal PortalID As Int32) As Boolean
        ' Returns True when both the stored access token and its secret are non-empty. Nothing is
        ' sent to the service to confirm they work.
        Dim result As Boolean = False
        Dim objGlobalSettings As New DAL.ControllerGlobalSettings
        Dim haveToken As Boolean = False
        Dim haveTokenSecret As Boolean = False
        Dim accesstoken As String
        Dim accesstokensecret As String
        accesstoken = objGlobalSettings.GetGlobalSettingByNameDB(PortalID, Common.GlobalSettingsKeys.TwitterAccessToken.ToString).SettingValue
        accesstokensecret = objGlobalSettings.GetGlobalSettingByNameDB(PortalID, Common.GlobalSettingsKeys.TwitterAccessTokenSecret.ToString).SettingValue
        haveToken = accesstoken.Length > 0
        haveTokenSecret = accesstokensecret.Length > 0
        result = haveToken And haveTokenSecret
        Return result

    End Function

    Public Shared Function PostToTwitter(ByVal message As String, ByVal PortalID As Int32) As Boolean
        Dim result As Boolean = False
        Dim objGlobalSettings As New DAL.ControllerGlobalSettings
        Dim haveToken As Boolean = False
        Dim haveTokenSecret As Boolean = False
        Dim accesstoken As String
        Dim accesstokensecret As String

        accesstoken = objGlobalSettings.GetGlobalSettingByNameDB(PortalID, Common.GlobalSettingsKeys.TwitterAccessToken.ToString).SettingValue
        accesstokensecret = objGlobalSettings.GetGlobalSettingByNameDB(PortalID, Common.GlobalSettingsKeys.TwitterAccessTokenSecret.ToString).SettingValue
        Dim consumerKey As String
        Dim consumerKeySecret As String
        consumerKey = objGlobalSettings.GetGlobalSettingByNameDB(PortalID, Common.GlobalSettingsKeys.TwitterApplicationID.ToString).SettingValue
        consumerKeySecret = objGlobalSettings.GetGlobalSettingByNameDB(PortalID, Common.GlobalSettingsKeys.TwitterApplicationSecret.ToString).SettingValue
        haveToken = accesstoken.Length > 0
        haveTokenSecret = accesstokensecret.Length > 0

        ' Only the access token pair gates the request. The application key, application secret
        ' and post URL are sent as stored.
        If haveToken And haveTokenSecret Then
            ' we have everything we need to post!
            Try
                ' This is read inside the Try, so a failure fetching the post URL is also recorded
                ' and returned as False.
                Dim twitterURL As String = objGlobalSettings.GetGlobalSettingByNameDB(PortalID, Common.GlobalSettingsKeys.TwitterPostURL.ToString).SettingValue
                Dim status As String
                status = oAuth.ExecuteRequest(message, twitterURL, "POST", consumerKey, consumerKeySecret, accesstoken, accesstokensecret)
                ' Only a non-empty status counts as success. Any exception is recorded and
                ' returned as False rather than thrown.
                If status.Length > 0 Then
                    ' it succeeded (otherwise status would be an exception error message)
                    result = True
                End If
            Catch ex As Exception
                Common.RecordException(ex)
                result = False
            End Try
        End If

        Return result

    End Function
   

End Class
End Namespace
