' Builds Facebook posting targets and text, and posts to the Graph endpoints whose URL templates
' come from portal settings. GetRequestTokenURL builds the authorization link, which returns to a
' handler with the portal ID. GetFacebookPostToItems returns the profile and its pages as
' "id|||token" keys with display labels. PostToFacebook then sends one form-encoded post to one
' such target. CanPostToFacebook checks that the site has both a stored token and a user ID, which
' the scheduler uses to decide whether a portal gets posted at all.
Imports System.IO
Imports System.Net
Imports System.Web
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Collections.Generic
Imports DotNetNuke

Namespace SocialNetworking

    Public Class Facebook

        ''' <summary>
        ''' A public, mutable Shared value that caps the posting text built by General.GetPosting.
        ''' </summary>
        Public Shared MaxNumberOfCharactersInPost As Integer = 420

        ''' <summary>
        ''' Fills the {client_id} and {redirect_url} placeholders of the stored template. This needs
        ''' HttpContext.Current, because the redirect is built from the current request's host.
        ''' </summary>
        Public Shared Function GetRequestTokenURL(PortalID As Integer, ApplicationID As String) As String

            Dim RequestTokenURL As String = ""

            Dim gs As New RalroRio.DNN.Modules.Publishing.DAL.ControllerGlobalSettings

            RequestTokenURL = gs.GetGlobalSettingLogical(PortalID, Common.GlobalSettingsKeys.FacebookRequestTokenURL)
            RequestTokenURL = RequestTokenURL.Replace("{client_id}", ApplicationID)

            Dim RedirectHander As String = Common.ResolveUrl(Common.PathToResources & "handlers/FacebookOAuth.ashx")
            Dim RedirectURL As String = HttpContext.Current.Request.Url.GetLeftPart(UriPartial.Authority)
            RedirectURL = RedirectURL.TrimEnd("/"c)
            ' The redirect is the request authority, then the FacebookOAuth.ashx handler path,
            ' then ?PortalID=n. The whole redirect is URL-encoded so that it fits inside the
            ' template as one query value.
            RedirectURL = RedirectURL & RedirectHander & "?PortalID=" & PortalID.ToString
            RedirectURL = HttpContext.Current.Server.UrlEncode(RedirectURL)

            RequestTokenURL = RequestTokenURL.Replace("{redirect_url}", RedirectURL)

            Return RequestTokenURL

        End Function

        Public Shared Function GetFacebookPosting(ByVal article As RalroRio.DNN.Modules.Publishing.DAL.InfoArticle,
        ByVal _userinfo As DotNetNuke.Entities.Users.UserInfo, ByVal _portalsettings As DotNetNuke.Entities.Portals.PortalSettings) As String
            Dim Posting As String = ""
            Posting = General.GetPosting(article, _userinfo, _portalsettings, MaxNumberOfCharactersInPost)
            ' The text is decoded after General.GetPosting, so entities such as &amp; come back as
            ' "&" in the result.
            Posting = System.Web.HttpUtility.HtmlDecode(Posting)
            Return Posting
        End Function


        ''' <summary>
        ''' Keys are "id|||token" and values are labels, with the profile first and then each page.
        ''' The scheduler later splits stored targets on the same "|||" separator.
        ''' </summary>
        Public Shared Function GetFacebookPostToItems(ByVal PortalID As Integer) As Dictionary(Of String, String)

            Dim FBPostToItems As New Dictionary(Of String, String)

            Dim gs As New RalroRio.DNN.Modules.Publishing.DAL.ControllerGlobalSettings()
            Dim HasAccessToken As Boolean = False
            Dim HasUserID As Boolean = False

            Dim FBAccessToken As String = gs.GetGlobalSettingLogical(PortalID, Common.GlobalSettingsKeys.FacebookAccessToken)
            Dim FBUserID As String = gs.GetGlobalSettingLogical(PortalID, Common.GlobalSettingsKeys.FacebookUserID)
            Dim FBProfileName As String = gs.GetGlobalSettingLogical(PortalID, Common.GlobalSettingsKeys.FacebookProfileName)

            ' Both settings are read with .Length, so the settings layer must return a string
            ' here, empty when a value is unset.
            HasAccessToken = (FBAccessToken.Length > 0)
            HasUserID = (FBUserID.Length > 0)

            If HasAccessToken = True AndAlso HasUserID = True Then
                FBPostToItems.Add(FBUserID & "|||" & FBAccessToken, "PROFILE - " & FBProfileName)
            End If

            If HasAccessToken = True AndAlso HasUserID = True Then
                Dim objStreamFB As Stream = Nothing
                Try
                    'OK this may be a bit slow (seems ok - tested on ralrorio client to 30 seconds)
                    'But if it is a problem it can be saved in the settings page as a drop down and select
                    'DB value enabled by a refresh button picking up the items again
                    Dim FBPageURL As String = gs.GetGlobalSettingLogical(PortalID, Common.GlobalSettingsKeys.FacebookAccountQuery_URL)
                    FBPageURL = FBPageURL.Replace("{access_token}", FBAccessToken)
                    Dim FBPageRequest As WebRequest = WebRequest.Create(FBPageURL)
                    FBPageRequest.Method = "GET"
                    objStreamFB = FBPageRequest.GetResponse().GetResponseStream()
                    Dim objStreamReaderFB As StreamReader = New StreamReader(objStreamFB)
                    Dim FBResults As String = objStreamReaderFB.ReadToEnd()
                    If FBResults.Length > 0 Then
                        ' Matches only brace blocks with no braces inside, so each page object is
                        ' found by itself. A page whose text contains a brace is not matched.
                        Dim objectsRegEx As New Regex("\{[^\{\}]*\}")
                        Dim objectsRegExMatch As Match = objectsRegEx.Match(FBResults)
                        While objectsRegExMatch.Value.Length > 0
                            Dim FBPageJSON As String = objectsRegExMatch.Value
                            If FBPageJSON.Length > 0 Then
                                Dim FBPageName As String = ""
                                Dim FBPageID As String = ""
                                Dim FBPageAccessToken As String = ""
                                Dim PageNameRegEx As New Regex("\""name\""\s*:\s*\""([^\""]*)\""")
                                Dim PageNameMatch As Match = PageNameRegEx.Match(FBPageJSON)
                                If PageNameMatch.Groups.Count = 2 Then
                                    FBPageName = PageNameMatch.Groups(1).Value
                                End If
                                Dim PageIDRegEx As New Regex("\""id\""\s*:\s*\""([^\""]*)\""")
                                Dim PageIDMatch As Match = PageIDRegEx.Match(FBPageJSON)
                                If PageIDMatch.Groups.Count = 2 Then
                                    FBPageID = PageIDMatch.Groups(1).Value
                                End If
                                Dim PageAccessTokenRegEx As New Regex("\""access_token\""\s*:\s*\""([^\""]*)\""")
                                Dim PageAccessTokenMatch As Match = PageAccessTokenRegEx.Match(FBPageJSON)
                                If PageAccessTokenMatch.Groups.Count = 2 Then
                                    FBPageAccessToken = PageAccessTokenMatch.Groups(1).Value
                                End If
                                ' A page is listed only when its name, id and token were all
                                ' found. A repeat of an earlier key makes Dictionary.Add throw,
                                ' which is caught and logged and ends the scan.
                                If FBPageName.Length > 0 And FBPageID.Length > 0 And FBPageAccessToken.Length > 0 Then
                                    FBPostToItems.Add(FBPageID & "|||" & FBPageAccessToken, "PAGE: " & FBPageName)
                                End If
                            End If
                            ' Every occurrence of the matched block is removed, and then the
                            ' search starts again. The loop ends when Match fails and returns an
                            ' empty Value.
                            FBResults = FBResults.Replace(objectsRegExMatch.Value, "")
                            objectsRegExMatch = objectsRegEx.Match(FBResults)
                        End While
                    End If
                    objStreamReaderFB.Close()
                    objStreamFB.Close()
                Catch ex As Exception
                    Common.RecordException(ex)
                Finally
                    If objStreamFB IsNot Nothing Then objStreamFB.Close()
                End Try
            End If

            Return FBPostToItems

        End Function

        ''' <summary>
        ''' Returns True only when the response contains a compact {"id":"..."} with a non-empty id;
        ''' every failure is recorded and returns False. Each field value is URL encoded before it
        ''' is appended.
        ''' </summary>
        Public Shared Function PostToFacebook(message As String, relativeImage As String, relativeArticleLink As String, Host As String, FBUserID As String, _
        _FBAccessToken As String, PortalID As Integer, PostByProfile As Boolean, Description As String, Title As String) As Boolean
            'check the message has the message bit
            If message.StartsWith("message=") Then
                ' A leading "message=" is removed so that it is not encoded into the text and
                ' doubled when the prefix is added back.
                message = message.Substring("message=".Length)
            End If
            message = "message=" & HttpUtility.UrlEncode(message)
            Dim FBImageURL As String = String.Format("http://{0}", Host)
            Description = Common.StripHtmlTags(Description)
            Title = Common.StripHtmlTags(Title)
            If Not String.IsNullOrEmpty(relativeImage) Then
                If HttpContext.Current IsNot Nothing Then
                    relativeImage = relativeImage.Replace("~/", DotNetNuke.Common.Globals.ApplicationPath)
                    If (Not relativeImage.StartsWith("/")) Then
                        relativeImage = "/" & relativeImage
                    End If
                    relativeImage = String.Format("http://{0}{1}", Host, relativeImage)
                End If
                message = message & "&picture=" & HttpUtility.UrlEncode(relativeImage)
            End If
            ' Name, link and description are always appended, even when empty, so the body always
            ' carries these fields.
            message = message & "&name=" & HttpUtility.UrlEncode(Title)
            message = message & "&link=" & HttpUtility.UrlEncode(relativeArticleLink)
            message = message & "&description=" & HttpUtility.UrlEncode(Description)
            Dim Success As Boolean = False

            Dim gs As RalroRio.DNN.Modules.Publishing.DAL.ControllerGlobalSettings = New RalroRio.DNN.Modules.Publishing.DAL.ControllerGlobalSettings

            Dim HasAccessToken As Boolean = False
            Dim HasUserID As Boolean = False
            'always check global settings as may not have passed in a profile post (e.g. the current token may now be a page
            Dim SiteFBAccessToken As String = gs.GetGlobalSettingByNameDB(PortalID, Common.GlobalSettingsKeys.FacebookAccessToken.ToString()).SettingValue

            ' Posting needs both the stored site token and the passed token to be non-empty.
            HasAccessToken = (SiteFBAccessToken.Length > 0 And _FBAccessToken.Length > 0)

            If HasAccessToken = True Then
                Dim FBPostURL As String = ""
                Dim postStream As Stream = Nothing
                Dim objStream As Stream = Nothing
                Try
                    If PostByProfile = True Then
                        ' When posting as the profile, the site token replaces the passed one,
                        ' while FBUserID still selects the target.
                        _FBAccessToken = SiteFBAccessToken
                    End If
                    FBPostURL = gs.GetGlobalSettingByNameDB(PortalID, Common.GlobalSettingsKeys.FacebookPOST_URL.ToString()).SettingValue
                    FBPostURL = FBPostURL.Replace("{user_id}", FBUserID)
                    ' The template's {user_id} and {access_token} are filled in; the form fields
                    ' travel in the POST body as UTF-8 bytes.
                    FBPostURL = FBPostURL.Replace("{access_token}", _FBAccessToken)
                    Dim postWebRequest As WebRequest = WebRequest.Create(FBPostURL)
                    postWebRequest.Method = "POST"
                    Dim postEncoding As New UTF8Encoding
                    Dim postByteArray() As Byte = postEncoding.GetBytes(message)
                    postStream = postWebRequest.GetRequestStream()
                    postStream.Write(postByteArray, 0, postByteArray.Length)
                    postStream.Close()
                    objStream = postWebRequest.GetResponse().GetResponseStream()
                    Dim objStreamReader As StreamReader = New StreamReader(objStream)
                    Dim jResult As String = objStreamReader.ReadToEnd
                    If jResult.Length > 0 Then
                        ' Matches only a compact {"id":"..."} reply with no spaces. The greedy
                        ' group takes everything up to the last "\"}".
                        Dim idRegEx As New Regex("{""id"":""(.+)""}")
                        Dim idMatch As Match = idRegEx.Match(jResult)
                        If idMatch.Groups.Count = 2 Then
                            Dim _id As String = idMatch.Groups(1).Value
                            If _id.Length > 0 Then
                                Success = True
                            End If
                        End If
                    End If
                    objStreamReader.Close()
                    objStream.Close()
                Catch ex As Exception
                    Common.RecordException(ex)
                    Success = False
                Finally
                    If postStream IsNot Nothing Then postStream.Close()
                    If objStream IsNot Nothing Then objStream.Close()
                End Try
            End If

            Return Success

        End Function

        ''' <summary>
        ''' Reads both values straight from the database settings. Both must be non-empty; nothing
        ''' is checked against Facebook.
        ''' </summary>
        Public Shared Function CanPostToFacebook(ByVal PortalID As Integer) As Boolean
            Dim CanPost As Boolean = False
            Dim gs As RalroRio.DNN.Modules.Publishing.DAL.ControllerGlobalSettings = New RalroRio.DNN.Modules.Publishing.DAL.ControllerGlobalSettings
            Dim HasAccessToken As Boolean = False
            Dim HasUserID As Boolean = False
            Dim FBAccessToken As String = gs.GetGlobalSettingByNameDB(PortalID, Common.GlobalSettingsKeys.FacebookAccessToken.ToString()).SettingValue
            Dim FBUserID As String = gs.GetGlobalSettingByNameDB(PortalID, Common.GlobalSettingsKeys.FacebookUserID.ToString()).SettingValue

            HasAccessToken = (FBAccessToken.Length > 0)
            HasUserID = (FBUserID.Length > 0)

            CanPost = (HasAccessToken And HasUserID)

            Return CanPost
        End Function

    End Class

End Namespace
