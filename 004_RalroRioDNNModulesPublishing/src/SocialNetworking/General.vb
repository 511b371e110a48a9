Namespace SocialNetworking
Public Class General

    Public Shared Function GetSocialNetworkingLink(ByVal article As DAL.InfoArticle, ByVal _userinfo As DotNetNuke.Entities.Users.UserInfo, ByVal _portalsettings As DotNetNuke.Entities.Portals.PortalSettings) As String

        ' get article permalink or friendlyURL if we can
        Dim result As String = ""
        If article.ArticleID > 0 Then
            Dim articleLink As String = ""
            Dim articlePermaLink As String = ""

            ' by modifying the getArticleLink function used elsewhere, 
            ' this function may be the only one needed instead of the GetPermalinkShort(s) function
            Common.getArticleLink(articlePermaLink, articleLink, article, _userinfo, _portalsettings, -1)

            Dim shortpermalink As String
            Dim sslBaseUrl As String
            shortpermalink = DotNetNuke.Common.ResolveUrl(articleLink)
            sslBaseUrl = System.Web.HttpContext.Current.Request.Url.GetLeftPart(UriPartial.Authority) & System.Web.HttpContext.Current.Request.ApplicationPath
            ' The trailing slash is trimmed so that a root application path does not double the
            ' slash when joined with a link that starts with one.
            sslBaseUrl = sslBaseUrl.TrimEnd("/")
            If shortpermalink.StartsWith(sslBaseUrl) Or shortpermalink.StartsWith("www.") Or shortpermalink.StartsWith("http://") Or shortpermalink.StartsWith("https://") Then
                result = shortpermalink
            Else
                ' add https and base url
                result = sslBaseUrl & shortpermalink
            End If
            ' note you cannot use _userinfo.profile.prefferredlocale as it isn't set
            ' i.e. doesn't work with: GetCurrentLanguage(_userinfo.Profile.PreferredLocale)
            result = Bitly.GetBitLyShortURL(result, _portalsettings.PortalId)
        Else
            ' Articles without an ID get the token from Common instead of a shortened link.
            result = Common.SocialNetworkingNewArticleLinkToken
        End If

        ' strip any html if we need to
        result = Common.StripHtmlTags(result)
        Return result

    End Function
    ''' <summary>
    ''' Assembles a final string to send to a social networking site less than NumberOfCharacters in length
    ''' </summary>
    ''' <param name="article"></param>
    ''' <param name="_userinfo"></param>
    ''' <param name="_portalsettings"></param>
    ''' <param name="MaxNumberOfCharactersInPost">Usually the Network-specific length of a post</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetPosting(ByVal article As DAL.InfoArticle, ByVal _userinfo As DotNetNuke.Entities.Users.UserInfo, ByVal _portalsettings As DotNetNuke.Entities.Portals.PortalSettings, ByVal MaxNumberOfCharactersInPost As Integer) As String

        ' Every branch below yields at most this many characters, for example 139 for a limit of
        ' 140. A posting exactly this long still counts as fitting.
        MaxNumberOfCharactersInPost = MaxNumberOfCharactersInPost - 1

        'At a minimum, need a title and URL
        '" - "
        Dim posting As String = ""
        Dim permalink As String
        Dim x As Integer

        permalink = General.GetSocialNetworkingLink(article, _userinfo, _portalsettings)
        ' remove all html from the title
        article.Title = Common.StripHtmlTags(article.Title)
        article.Description = Common.StripHtmlTags(article.Description)

        posting = permalink
        ' x is the overshoot, the number of characters that must be removed. Zero or less means
        ' the posting fits.
        x = posting.Length - MaxNumberOfCharactersInPost
        ' A link longer than the whole limit is dropped, and the posting is then built from the
        ' title and description alone.
        If x > 0 Then ' url is as large as posting is allowed to be!
            'Just send url
            posting = ""
            permalink = ""
        End If

        ''''''''''''''''''''''
        '''' Posting = Title + URL
        ''''''''''''''''''''''
        posting = article.Title & " - " & permalink
        x = posting.Length - MaxNumberOfCharactersInPost

        If x > 0 Then ' Title + URL is larger than MaxLen

            ' "... - " is three characters longer than " - ", so three more come off the title.
            ' For example, with a 50-character title, a 100-character link and a cap of 139, the
            ' overshoot is 14, so 33 title characters are kept and the total is 139.
            If article.Title.Length > x + 3 Then
                ' attach a chunk of the title
                Return article.Title.Substring(0, article.Title.Length - x - 3) & "... - " & permalink

            ElseIf article.Title.Length > x Then
                ' attach a chunk of the title
                Return article.Title.Substring(0, article.Title.Length - x) & " - " & permalink

            Else ' return as much of the title as we can!
                ' When the title is no longer than the overshoot, the link is sent on its own.
                Return permalink

            End If

        Else ' Posting (Title + URL) can be less than MaxLen 

            ''''''''''''''''''''''
            '''' Posting = Title + Description
            ''''''''''''''''''''''
            posting = article.Title & " - " & article.Description & " " & permalink
            x = posting.Length - MaxNumberOfCharactersInPost

            If x > 0 Then ' Title + Description is larger than MaxLen

                ' "... " is three characters longer than " ", so the description loses x + 3
                ' characters.
                If article.Description.Length > x + 3 Then
                    ' Chunk the Description in:
                    Return article.Title & " - " & article.Description.Substring(0, article.Description.Length - x - 3) & "... " & permalink

                ElseIf article.Description.Length > x Then
                    '' Partial Description
                    Return article.Title & " - " & article.Description.Substring(0, article.Description.Length - x) & " " & permalink

                Else
                    '' No Description
                    Return article.Title & " - " & permalink

                End If

            Else ' Title + Description is smaller than MaxLen

                Return posting 'all of title + description can fit

            End If

        End If


    End Function

End Class
End Namespace
