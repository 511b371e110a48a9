' Builds a page fragment from an article template that contains control tokens. A singleton reads
' the enabled providers from an XML manifest into a lookup table by key and an ordered list.
' Process joins every provider's pattern into one regular expression. The text between matches
' becomes Literal controls after environment-token replacement. Each match becomes either the
' rating or comment control from the article view, or a control returned by the provider named in
' the token.
#Region " Namespaces "
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports System.Xml

Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Common.Utilities.XmlUtils
Imports DotNetNuke.Common.Utilities.Null
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Entities.Users
Imports DotNetNuke.Framework
Imports DotNetNuke.Framework.Providers
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Tokens
#End Region
Public Class ControlTokensProcessor
    ''' <summary>
    ''' Maps each Key to its ControlTokenInfo, so a token's name can find its provider.
    ''' </summary>
    Private providers As Hashtable
    ''' <summary>
    ''' Also fills lsrproviders, in manifest order, which sets the order of the alternatives in the
    ''' regex. A duplicate Key makes Hashtable.Add throw, which fails the constructor.
    ''' </summary>
    Private Function GetProviders() As Hashtable
        Dim ht As New Hashtable
        Dim strFile As String
        strFile = HttpContext.Current.Server.MapPath("~/desktopmodules/DnnArticle/Components/TokenProcessor/manifests/ControlTokenProviders.xml")
        If System.IO.File.Exists(strFile) Then
            Dim sr As StreamReader = System.IO.File.OpenText(strFile)
            Dim contents As String = sr.ReadToEnd()
            sr.Close()

            Dim objDoc As New XmlDocument
            objDoc.XmlResolver = Nothing
            objDoc.LoadXml(contents)
            Dim providersNode As XmlNode = DotNetNuke.Common.Globals.GetContent(objDoc.InnerXml, "providers")
            For Each nd As XmlNode In providersNode.SelectNodes("provider")
                Dim brtemp As Boolean = Boolean.Parse(nd.SelectSingleNode("Enable").InnerText)
                If brtemp = True Then
                    Dim onectlTokenInfo As New ControlTokenInfo
                    onectlTokenInfo.Provider = nd.SelectSingleNode("Name").InnerText
                    onectlTokenInfo.Key = nd.SelectSingleNode("Key").InnerText
                    onectlTokenInfo.Value = nd.SelectSingleNode("Value").InnerText
                    ht.Add(onectlTokenInfo.Key, onectlTokenInfo)
                    lsrproviders.Add(onectlTokenInfo)
                End If
            Next

        End If
        Return ht
    End Function

    ''' <summary>
    ''' The initializer runs before the constructor body, so the list already exists when
    ''' GetProviders adds to it.
    ''' </summary>
    Private lsrproviders As List(Of ControlTokenInfo) = New List(Of ControlTokenInfo)
#Region "Constructors"
    Private Shared sharedins As ControlTokensProcessor = Nothing
    Private Sub New()
        providers = GetProviders()
    End Sub

    Public Shared Function Instance() As ControlTokensProcessor
        If sharedins Is Nothing Then
            sharedins = New ControlTokensProcessor
        End If
        Return sharedins
    End Function

#End Region
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Process the Template replacing out the tokens  -[CT.KEY(PARA)]
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Sub Process( _
    ByVal objDNNArticle As DNNArticleInfo, _
    ByVal template As String, ByVal pl As Control, ByVal Settings As Hashtable, ByVal HomeDirectory As String, _
    ByVal ctlModule As PortalModuleBase, ByVal TabId As Integer, ByVal ctlView As ViewDNNArticle)


        Dim strOutput As String = template
        Dim strpattern As String = ""

        Dim lastIndex As Integer = 0
        Dim strTokent As String
        Dim index As Integer
        ' TokenUser defaults to true. When it is on and the author's account is found by user
        ' name, author and current-user tokens are available; otherwise only the configuration
        ' scope is used.
        Dim bUseUser As Boolean = True
        If CStr(Settings("TokenUser")) <> "" Then
            bUseUser = CBool(Settings("TokenUser"))
        End If
        Dim aToken As TokenReplace
        If bUseUser = False Then
            aToken = New TokenReplace(Scope.Configuration)
        Else
            Dim objuser As DotNetNuke.Entities.Users.UserInfo = UserController.GetCachedUser(objDNNArticle.PortalID, objDNNArticle.CreatedByUserName)
            If Not objuser Is Nothing Then
                aToken = New TokenReplace(Scope.SystemMessages)
                aToken.AccessingUser = ctlModule.UserInfo
                aToken.User = objuser
            Else
                aToken = New TokenReplace(Scope.Configuration)
            End If
        End If

        For Each oneProvider As ControlTokenInfo In lsrproviders
            ' Manifest values use parentheses for a character class and brackets as literals. For
            ' [RELATED:(^])*] the replacements give \[RELATED:[^\]]*\], which matches [RELATED:
            ' and everything up to the next ].
            strpattern = strpattern & oneProvider.Value.Replace("[", "\[").Replace("]", "\]").Replace("(", "[").Replace(")", "]") & "|"
        Next
        If strpattern.EndsWith("|") = True Then
            strpattern = strpattern.Substring(0, strpattern.Length - 1)
        End If
        ' With no providers, (?!) never matches, so the whole template becomes a single Literal.
        If strpattern = "" Then strpattern = "(?!)"
        Dim objRegex As New Regex(strpattern)

        ' Regex matches do not overlap, so each index is at least lastIndex. When they are equal,
        ' the token directly follows the previous one and no Literal is added.
        Dim collmatch As MatchCollection = objRegex.Matches(template)
        Dim para As String
        Dim strhostFix(1) As String
        For Each oneMatch As Match In collmatch

            strTokent = oneMatch.Value
            index = oneMatch.Index
            If index > lastIndex Then
                Dim lit As Literal = New Literal
                Dim str As String = template.Substring(lastIndex, index - lastIndex)
                Try
                    ' If the replacement throws, the Literal is still added, with empty text.
                    lit.Text = aToken.ReplaceEnvironmentTokens(str)
                Catch ex As Exception
                    Dim strm As String = ex.Message
                End Try
                pl.Controls.Add(lit)
                lastIndex = index + strTokent.Length
            Else
                lastIndex = lastIndex + strTokent.Length
            End If

            strhostFix(0) = ":"
            strhostFix(1) = "]"
            ' The name is the text before the first colon or ], minus the opening bracket.
            ' [RELATED:title,3] gives RELATED, and [CTLRATING] gives CTLRATING.
            para = strTokent.Split(strhostFix, StringSplitOptions.RemoveEmptyEntries)(0).Substring(1)
            ' The rating and comment controls are loaded from the article view and registered with
            ' it through SetRating and SetComment. Without a view, these names fall through to the
            ' provider table.
            If para = "CTLRATING" And Not ctlView Is Nothing Then
                Dim ctlRating As ctlRating = ctlView.LoadControl(DotNetNuke.Common.Globals.ResolveUrl("~/desktopmodules/dnnarticle/ctlRating.ascx"))
                ctlRating.ID = "ctlRating"
                ctlView.SetRating(ctlRating)
                pl.Controls.Add(ctlRating)
            ElseIf para = "CTLCOMMENT" And Not ctlView Is Nothing Then
                Dim ctlComent As ctlComment = ctlView.LoadControl(DotNetNuke.Common.Globals.ResolveUrl("~/desktopmodules/dnnarticle/ctlComment.ascx"))
                ctlComent.ID = "ctlComment"
                ctlView.SetComment(ctlComent)
                pl.Controls.Add(ctlComent)
            Else
                'Old style-PROVIDER:"
                Dim strcmd As String = strTokent.Replace("[" & para & ":", "").Replace("[" & para, "").Replace("]", "")
                ' A name with no enabled provider under the same key adds no control. The call is
                ' late-bound with the IControlToken argument list, and any exception drops that
                ' token's control.
                If Not (providers(para)) Is Nothing Then
                    Try
                        Dim obj As Object = DotNetNuke.Framework.Reflection.CreateObject(CType(providers(para), ControlTokenInfo).Provider, CType(providers(para), ControlTokenInfo).Provider, True)
                        pl.Controls.Add(obj.ProcessToken(objDNNArticle, Settings, HomeDirectory, ctlModule, TabId, strcmd))
                    Catch ex As Exception
                    End Try
                End If
            End If
        Next
        ' Adds the text after the last match, or the whole template when nothing matched.
        Dim litf As Literal = New Literal
        litf.Text = aToken.ReplaceEnvironmentTokens(template.Substring(lastIndex))
        pl.Controls.Add(litf)

    End Sub

End Class
