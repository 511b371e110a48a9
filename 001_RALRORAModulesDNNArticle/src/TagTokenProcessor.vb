Imports DotNetNuke.Common.Utilities

''' <summary>
''' Builds a tag cloud for one article and puts it in place of [CSSTAGS]. Each of the article's tags
''' becomes a link to the article list for that tag, styled either by a stored CSS range or by a
''' size and color computed from tag counts.
''' </summary>
Public Class TagTokenProcessor

    Private TagCloudModuleID As Integer
    Private Settings As Hashtable
    Private TabID As Integer
    ''' <summary>
    ''' Settings and CSS ranges are read once here from the tag cloud module, so every property
    ''' below reflects them as they were at construction.
    ''' </summary>
    Public Sub New(TagCloudModuleID As Integer, Tabid As Integer)
        Me.TagCloudModuleID = TagCloudModuleID
        Dim objModules As New DotNetNuke.Entities.Modules.ModuleController
        Settings = objModules.GetModuleSettings(TagCloudModuleID)
        Me.TabID = Tabid
        Dim ctlTagCSS As New TagCSSController
        Me.CSSList = ctlTagCSS.GetTagCSSs(TagCloudModuleID)
    End Sub
    ''' <summary>
    ''' Every settings property returns its default when the key is missing or empty, and a
    ''' non-empty value that does not convert throws. This threshold is passed to the module-wide
    ''' tag query.
    ''' </summary>
    Public ReadOnly Property defMinNumber() As Integer
        Get
            Dim Result As Integer = 0
            If Settings("TagMinNumber") IsNot Nothing AndAlso CType(Settings("TagMinNumber"), String) <> "" Then
                Result = CType(Settings("TagMinNumber"), Integer)
            End If
            Return Result
        End Get
    End Property
    Public ReadOnly Property SpaceBetweenTags() As Integer
        Get
            Dim Result As Integer = 1
            If Settings("SpaceBetweenTags") IsNot Nothing AndAlso CType(Settings("SpaceBetweenTags"), String) <> "" Then
                Result = CType(Settings("SpaceBetweenTags"), Integer)
            End If
            Return Result
        End Get
    End Property

    Public ReadOnly Property MaxFontSize() As Integer
        Get
            Dim Result As Integer = 30
            If Settings("TagMaxNumberFontSize") IsNot Nothing AndAlso CType(Settings("TagMaxNumberFontSize"), String) <> "" Then
                Result = CType(Settings("TagMaxNumberFontSize"), Integer)
            End If
            Return Result
        End Get
    End Property
    ''' <summary>
    ''' Both font sizes default to 30, so with default settings every auto-styled tag gets 30px.
    ''' </summary>
    Public ReadOnly Property MinFontSize() As Integer
        Get
            Dim Result As Integer = 30
            If Settings("TagMinNumberFontSize") IsNot Nothing AndAlso CType(Settings("TagMinNumberFontSize"), String) <> "" Then
                Result = CType(Settings("TagMinNumberFontSize"), Integer)
            End If
            Return Result
        End Get
    End Property
    ''' <summary>
    ''' A custom list is split on commas without trimming, so "red, blue" yields " blue" with its
    ''' leading space.
    ''' </summary>
    Public ReadOnly Property Colors() As String()
        Get
            Dim Result As String = "red,green,blue,navy,yellow,blank,gray,pink"
            If Settings("TagColors") IsNot Nothing AndAlso CType(Settings("TagColors"), String) <> "" Then
                Result = CType(Settings("TagColors"), String)
            End If
            Return Result.Split(",".ToCharArray)
        End Get
    End Property
    Public ReadOnly Property OtherStyle() As String
        Get
            Dim Result As String = ""
            If Settings("TagOthers") IsNot Nothing AndAlso CType(Settings("TagOthers"), String) <> "" Then
                Result = CType(Settings("TagOthers"), String)
            End If
            Return Result
        End Get
    End Property
    ''' <summary>
    ''' Off unless the setting converts to True. When it is off, the stored CSS ranges are used
    ''' instead.
    ''' </summary>
    Public ReadOnly Property AutoGenerateStyle() As Boolean
        Get
            If Settings("TagAutoGenerateStyle") IsNot Nothing AndAlso CType(Settings("TagAutoGenerateStyle"), String) <> "" Then
                Return CType(Settings("TagAutoGenerateStyle"), Boolean)
            Else
                Return False
            End If

        End Get
    End Property
    ''' <summary>
    ''' Links go to the tab in the ViewTab setting, or else to the current tab. The tag text is
    ''' reshaped before URL encoding, so "C# .NET" becomes "CSharp--NET".
    ''' </summary>
    Private Function ArticleListByTagURL(tag As TagInfo) As String
        Dim _ModuleID As Integer
        If Settings("ViewTab") IsNot Nothing AndAlso CType(Settings("ViewTab"), String) <> "" Then
            _ModuleID = CType(Settings("ViewTab"), Integer)
        Else
            _ModuleID = TabID
        End If
        Return DotNetNuke.Common.Globals.NavigateURL(_ModuleID, "", New String() {"tagid=" & tag.Itemid.ToString, "selectedmodule=" & SelectedModuleID, "reftabid=" & TabID.ToString, "tag=" & System.Web.HttpContext.Current.Server.UrlEncode(tag.Tag.Replace(".", "-").Replace(" ", "-").Replace("&", "").Replace("#", "Sharp"))})
    End Function
    ''' <summary>
    ''' When unset this gives Null.NullInteger, which is still written into the selectedmodule URL
    ''' parameter.
    ''' </summary>
    Public ReadOnly Property SelectedModuleID() As Integer
        Get
            Dim Result As Integer = Null.NullInteger
            If Settings("SelectedModule") IsNot Nothing AndAlso CType(Settings("SelectedModule"), String) <> "" Then
                Result = CType(Settings("SelectedModule"), Integer)
            End If
            Return Result
        End Get
    End Property
    Public ReadOnly Property SelectedCategoryID() As Integer
        Get
            Dim Result As Integer = Null.NullInteger
            If Settings("SelectedCategory") IsNot Nothing AndAlso CType(Settings("SelectedCategory"), String) <> "" Then
                Result = CType(Settings("SelectedCategory"), Integer)
            End If
            Return Result
        End Get
    End Property
    ''' <summary>
    ''' Loaded in the constructor and consulted only when AutoGenerateStyle is false.
    ''' </summary>
    Private CSSList As List(Of TagCSSInfo)
    Public Function ProcessCSSTag(obj As DNNArticleInfo, ByVal template As String) As String
        Dim _template = template
        Dim TagCtl As New RALRORA.Modules.DNNArticle.TagController
        Dim objTagNodeList As List(Of TagInfo) = TagCtl.GetDNNArticleTagsNumberByArticle(obj.ModuleId, obj.ItemId)
        ' The module-wide list sets the count range used for scaling. If it is empty, max and min
        ' both stay 0 and every auto size falls to MinFontSize.
        Dim TagMinNumberNodeList As List(Of TagInfo) = TagCtl.GetTagsNumberMinNumber(obj.ModuleId, defMinNumber)
        Dim objMaxNumber, objMinNumber As Integer
        If TagMinNumberNodeList.Count > 0 Then
            objMaxNumber = TagMinNumberNodeList(0).Number
            objMinNumber = TagMinNumberNodeList(0).Number
            For Each node As TagInfo In TagMinNumberNodeList
                If node.Number > objMaxNumber Then
                    objMaxNumber = node.Number
                End If
                If node.Number < objMinNumber Then
                    objMinNumber = node.Number
                End If
            Next
        End If
        Dim TagNodes As String = ""
        For Each objTagNode As TagInfo In objTagNodeList
            Dim Url As String = ArticleListByTagURL(objTagNode)
            Dim objNumber As Integer = objTagNode.Number
            Dim TagName As String = ""
            Dim FindCSS As Boolean = False
            If Not AutoGenerateStyle Then
                For Each cssr As TagCSSInfo In CSSList
                    ' Ranges are inclusive at both ends and the first matching one wins. The title
                    ' shows the tag's count.
                    If cssr.MinNumber <= objTagNode.Number And cssr.MaxNumber >= objTagNode.Number Then
                        TagName = "<span style=""white-space:nowrap;" & cssr.TagCSS & """ title=""" & objNumber.ToString & """>" & System.Web.HttpUtility.HtmlEncode(objTagNode.Tag) & "</span>"
                        FindCSS = True
                        Exit For
                    End If
                Next
            Else

                Dim styleTemplate As String = "font-size:{0}px;color:{1};" & OtherStyle
                Dim objFontsize As Double
                If objMaxNumber = objMinNumber Then
                    objFontsize = MinFontSize
                Else
                    ' Linear scale: with counts 2..10 and sizes 12..30, a count of 6 gives
                    ' (6-2)*(30-12)/(10-2)+12 = 21.
                    objFontsize = (objNumber - objMinNumber) * (MaxFontSize - MinFontSize) / (objMaxNumber - objMinNumber) + MinFontSize
                End If
                ' Rnd() stays below 1, but CType rounds to nearest, so 0.95*8 = 7.6 becomes 8.
                ' That out-of-range index is pulled back to the last color.
                Dim RandomNum As Integer = CType(Rnd() * Colors.Length, Integer)
                If RandomNum = Colors.Length Then
                    RandomNum = RandomNum - 1
                End If
                Dim ObjColor As String = Me.Colors(RandomNum)
                ' "###" rounds the size to a whole number, so 21.4 gives "21".
                Dim CSS As String = String.Format(styleTemplate, objFontsize.ToString("###"), ObjColor)
                TagName = "<span style=""white-space:nowrap;" & CSS & """>" & System.Web.HttpUtility.HtmlEncode(objTagNode.Tag) & "</span>"
                FindCSS = True

            End If
            ' Reached only when auto style is off and no CSS range covers the count.
            If Not FindCSS Then
                TagName = "<span class=""Normal"" style="" white-space:nowrap "">" & System.Web.HttpUtility.HtmlEncode(objTagNode.Tag) & "</span>"
            End If
            ' Each link is followed by a space, so the output ends with one. An article without
            ' tags replaces the placeholder with an empty string.
            TagName = "<a class='mycss' href='" & System.Web.HttpUtility.HtmlAttributeEncode(Url) & "' title='" & objNumber.ToString & "'>" & TagName & "</a>"
            TagNodes = TagNodes & TagName & " "
        Next
        Dim result = _template.Replace("[CSSTAGS]", TagNodes)
        Return result
    End Function
End Class
