' Renders one category through a template. The constructor first swaps in the current-language
' title and description when the module is multi-language. ProcessToken then runs a fixed chain of
' replacements: category link, image, property tokens, the MORE link and [VIEWURL], followed by
' HTML decoding. The PlaceHolder overload runs the same chain and then puts an article list
' control from CategoryArticleTokenProcessor at each [CATEGORYARTICLES] token. The
' SelectedArticleList setting decides which tab the MORE and VIEWURL links point to.
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Common.Utilities.XmlUtils
Imports DotNetNuke.Common.Utilities.Null
Imports System.Web
Imports System.Web.UI.WebControls
Public Class CategoryTokenProcessor

    Dim obj As CategoryInfo
    Dim Settings As Hashtable
    Dim RootDir As String

    ''' <summary>
    ''' Title and Description on the held category are overwritten before any token runs, so the
    ''' image alt text and the property tokens read the translated values.
    ''' </summary>
    Public Sub New(ByVal objCategory As CategoryInfo, ByVal Settings As Hashtable, ByVal RootDir As String)

        obj = objCategory
        Me.Settings = Settings
        Me.RootDir = RootDir
        Dim bMultiLanguage As Boolean = pubModule.EnableMultiLanguage(obj.ModuleID)
        Dim stlan As String = pubModule.CurrentLanguage
        If bMultiLanguage = True Then
            obj.Title = obj.GetTitle(stlan)
            obj.Description = obj.GetDescription(stlan)
        End If

    End Sub
    ''' <summary>
    ''' Each step works on the previous step's output. HtmlDecode runs last and turns entity
    ''' references anywhere in the result back into characters, including those that came from
    ''' category values.
    ''' </summary>
    Public Function ProcessToken(ByVal Template As String) As String
        Dim temp As String

        temp = pubModule.ProcessTemplate(Template)

        temp = ProcessCategoryLink(obj, temp)
        temp = pubModule.ProcessImageURL(temp, "CATEGORYIMAGE", obj.ImagePath, obj.Title, RootDir)
        temp = pubModule.ProcessPropertyTokens(obj, GetType(CategoryInfo), temp)
        temp = ProcessMore(obj, temp)
        temp = ProcessViewURL(obj, temp)

        temp = HttpUtility.HtmlDecode(temp)
        Return temp
    End Function
    ''' <summary>
    ''' Returns controls because the article list is a live control. The text between tokens is
    ''' added as Literal controls.
    ''' </summary>
    Public Function ProcessToken(ByVal Template As String, ByVal ArticleTemplate As String, ByVal ctlmodule As DotNetNuke.Entities.Modules.PortalModuleBase) As PlaceHolder
        Dim phToReturn As PlaceHolder = New PlaceHolder
        Dim temp As String

        temp = pubModule.ProcessTemplate(Template)

        temp = ProcessCategoryLink(obj, temp)
        temp = pubModule.ProcessImageURL(temp, "CATEGORYIMAGE", obj.ImagePath, obj.Title, RootDir)
        temp = pubModule.ProcessPropertyTokens(obj, GetType(CategoryInfo), temp)
        temp = ProcessMore(obj, temp)
        temp = ProcessViewURL(obj, temp)

        temp = HttpUtility.HtmlDecode(temp)
        Dim arrContent() As String
        Dim mcontent() As String

        Dim lastIndex As Integer = 0
        Dim strTokent As String
        Dim childtem As Literal
        arrContent = New String() {"[CATEGORYARTICLES]"}
        ' Split drops the token, so lastIndex walks temp to find where each token was. For
        ' "A[CATEGORYARTICLES]B", piece "A" moves lastIndex to 1. The rest starts with the token,
        ' so the list is added and lastIndex jumps 18 characters to 19. Piece "B" then brings it
        ' to 20, the full length, where Substring returns an empty string.
        mcontent = temp.Split(arrContent, StringSplitOptions.None)
        lastIndex = 0
        For i As Integer = 0 To mcontent.Length - 1
            childtem = New Literal
            childtem.Text = mcontent(i)
            phToReturn.Controls.Add(childtem)
            lastIndex = lastIndex + mcontent(i).Length
            strTokent = temp.Substring(lastIndex)
            If strTokent.StartsWith("[CATEGORYARTICLES]") Then
                ' Each token gets its own list processor, with an empty label, the caller's
                ' article template and the ViewTab setting.
                Dim ctl As New CategoryArticleTokenProcessor(obj, Settings, ctlmodule, ViewTabID)
                ctl.RelatedArticleLabelText = ""
                ctl.RelatedArticlesDisplayTemplate = ArticleTemplate

                phToReturn.Controls.Add(ctl.GetRelatedAritcles())
                lastIndex = lastIndex + "[CATEGORYARTICLES]".Length
            End If
        Next
        Return phToReturn
    End Function
    ''' <summary>
    ''' With no list module selected, the link goes to the category's own module tab with
    ''' ArticleCategory and smid. Otherwise it goes to the selected module's tab, with cid set to
    ''' the category, smid to the list module and tmid to the category's module.
    ''' </summary>
    Private Function ProcessMore(ByVal obj As CategoryInfo, ByVal temp As String) As String
        Dim strURL As String
        If Null.IsNull(SelectedArticleList) Then
            strURL = DotNetNuke.Common.Globals.NavigateURL(pubModule.GetSelectedTab(obj.ModuleID), "", New String() {"ArticleCategory=" & obj.ItemID.ToString, "smid=" & obj.ModuleID.ToString})
        Else
            strURL = DotNetNuke.Common.Globals.NavigateURL(pubModule.GetSelectedTab(SelectedArticleList), "", New String() {"cid=" & obj.ItemID.ToString, "smid=" & CType(SelectedArticleList, Integer).ToString, "tmid=" & obj.ModuleID.ToString})
        End If
        Return pubModule.ProcessLink(temp, "MORE", strURL)
    End Function
    ''' <summary>
    ''' A numeric CategoryLink is treated as a tab id and replaced by that tab's URL. Any other text
    ''' is inserted as it stands, and an empty link removes the token.
    ''' </summary>
    Private Function ProcessCategoryLink(ByVal obj As CategoryInfo, ByVal temp As String) As String
        If obj.CategoryLink <> "" Then
            If IsNumeric(obj.CategoryLink) Then
                Return temp.Replace("[CATEGORYLINK]", DotNetNuke.Common.Globals.NavigateURL(Integer.Parse(obj.CategoryLink)))
            Else
                Return temp.Replace("[CATEGORYLINK]", obj.CategoryLink)
            End If
        Else
            Return temp.Replace("[CATEGORYLINK]", "")
        End If

    End Function
    ''' <summary>
    ''' Builds the same URL as ProcessMore but inserts it with a plain replace instead of
    ''' ProcessLink.
    ''' </summary>
    Private Function ProcessViewURL(ByVal obj As CategoryInfo, ByVal temp As String) As String
        Dim strURL As String
        If Null.IsNull(SelectedArticleList) Then
            strURL = DotNetNuke.Common.Globals.NavigateURL(pubModule.GetSelectedTab(obj.ModuleID), "", New String() {"ArticleCategory=" & obj.ItemID.ToString, "smid=" & obj.ModuleID.ToString})
        Else
            strURL = DotNetNuke.Common.Globals.NavigateURL(pubModule.GetSelectedTab(SelectedArticleList), "", New String() {"cid=" & obj.ItemID.ToString, "smid=" & CType(SelectedArticleList, Integer).ToString, "tmid=" & obj.ModuleID.ToString})
        End If

        Return temp.Replace("[VIEWURL]", strURL)

    End Function
    ''' <summary>
    ''' A missing or empty setting yields NullInteger, which the link builders test with
    ''' Null.IsNull.
    ''' </summary>
    Public ReadOnly Property SelectedArticleList() As Integer
        Get
            Dim id As Integer = NullInteger
            If Not Settings("SelectedArticleList") Is Nothing AndAlso CStr(Settings("SelectedArticleList")) <> "" Then
                id = CInt(Settings("SelectedArticleList"))
            End If

            Return id
        End Get
    End Property

    ''' <summary>
    ''' Read the same way as SelectedArticleList. The value is passed to the article list processor,
    ''' so it stays NullInteger when no view tab is set.
    ''' </summary>
    Public ReadOnly Property ViewTabID() As Integer
        Get
            Dim strView As Integer = NullInteger
            If Not Settings("ViewTab") Is Nothing AndAlso CStr(Settings("ViewTab")) <> "" Then
                strView = CType(Settings("ViewTab"), Integer)

            End If

            Return strView
        End Get
    End Property

End Class
