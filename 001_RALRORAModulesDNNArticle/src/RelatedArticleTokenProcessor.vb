' Lists the articles related to one article. RelatedArticleTokenProcessor reuses its base class's
' list rendering and overrides only GetDataSource, adding an optional category filter, sort field
' and count limit. RelatedArticleTokenProcessWrapper is the control-token provider that parses the
' token argument into those settings and returns the rendered list.
Imports System.IO.Path
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Common.Utilities.Null
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Entities.Users

Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Public Class RelatedArticleTokenProcessor
    Inherits ArticleListTokenProcessor
    Dim objArticle As DNNArticleInfo
    Public Sub New(ByVal objDNNArticle As DNNArticleInfo, ByVal Settings As Hashtable, ByVal ctlModule As PortalModuleBase, ByVal ViewTabID As Integer)
        ' The base list works with the article's own module.
        MyBase.New(objDNNArticle.ModuleId, Settings, ctlModule, ViewTabID)
        objArticle = objDNNArticle
    End Sub
    Private _categoryid As Integer = NullInteger
    Public Property CategoryID() As Integer
        Get
            Return _categoryid
        End Get
        Set(ByVal value As Integer)
            _categoryid = value
        End Set
    End Property
    ''' <summary>
    ''' Title forwards to the base class's label text.
    ''' </summary>
    Public Property Title() As String
        Get
            Return Me.RelatedArticleLabelText
        End Get
        Set(ByVal value As String)
            Me.RelatedArticleLabelText = value
        End Set
    End Property
    Private _OrderField As String
    Public Property OrderField() As String
        Get
            Return _OrderField
        End Get
        Set(ByVal value As String)
            _OrderField = value
        End Set
    End Property
    Private _DisplayNumber As Integer = NullInteger
    Public Property DisplayNumber() As Integer
        Get
            Return _DisplayNumber
        End Get
        Set(ByVal value As Integer)
            _DisplayNumber = value
        End Set
    End Property
    ''' <summary>
    ''' An empty OrderField becomes " title ", and that value is stored in the property. CategoryID
    ''' above zero filters by category. DisplayNumber left at NullInteger means no limit; a value of
    ''' 5 with 8 related articles keeps the first five.
    ''' </summary>
    Public Overrides Function GetDataSource() As Generic.List(Of DNNArticleInfo)
        Dim related As New RelatedArticleController
        If OrderField = "" Then OrderField = " title "
        Dim ls As List(Of DNNArticleInfo)
        If CategoryID > 0 Then
            ls = related.GetRelatedDNNArticles(objArticle.ItemID, [OrderField], CategoryID)
        Else
            ls = related.GetRelatedDNNArticles(objArticle.ItemID, [OrderField])
        End If
        If Not Null.IsNull(DisplayNumber) And DisplayNumber < ls.Count Then
            ls = ls.GetRange(0, DisplayNumber)
        End If

        Return ls
    End Function

End Class
Public Class RelatedArticleTokenProcessWrapper
    Implements IControlToken

    Public Function ProcessToken(ByVal objDNNArticle As DNNArticleInfo, ByVal Settings As System.Collections.Hashtable, ByVal HomeDirectory As String, ByVal ctlModule As DotNetNuke.Entities.Modules.PortalModuleBase, ByVal TabID As Integer, ByVal para As String) As System.Web.UI.Control Implements IControlToken.ProcessToken
        Dim re As New RelatedArticleTokenProcessor(objDNNArticle, Settings, ctlModule, TabID)
        ' The argument is order,category,title,count, for example createddate,3,See also,5. Empty
        ' entries are dropped before positions are read, so title,,Label puts Label at position 1.
        ' That is not numeric, so neither the category nor the title is set.
        If para <> "" Then
            Dim strsplit() As String
            strsplit = para.Split(",".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
            re.OrderField = strsplit(0)
            If strsplit.Length > 2 Then
                re.Title = strsplit(2)
            End If
            If strsplit.Length > 1 AndAlso IsNumeric(strsplit(1)) Then
                re.CategoryID = Integer.Parse(strsplit(1))
            End If
            If strsplit.Length > 3 AndAlso IsNumeric(strsplit(3)) Then
                re.DisplayNumber = Integer.Parse(strsplit(3))
            End If

        End If
        Return re.GetRelatedAritcles

    End Function
End Class
