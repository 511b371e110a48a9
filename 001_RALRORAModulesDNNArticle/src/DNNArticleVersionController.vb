' Keeps saved versions of an article as serialized XML snapshots and restores them.
' GetDNNArticleObj gathers an article into one ArticleObj together with its related-article ids,
' category ids, tag ids, attached files and pages. SaveANewVersion turns that object into XML with
' GetContent and stores it as a numbered version, pruning one row when a limit is reached.
' GetObjFromString reverses the serialization, and RollbackToOldVersion writes the restored
' article and its pages back. The version rows themselves are plain DNNArticleVersionInfo records
' read and written through DataProvider.
Imports System.Collections.Generic
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Services.Search
Imports System.Xml
Imports System.Web
Imports DotNetNuke.Framework
Imports DotNetNuke.Services
Imports System.IO
Imports System.Xml.Serialization

Public Class DNNArticleVersionController
    Public Function GetDNNArticleVersions(ByVal ArticleID As Integer) As List(Of DNNArticleVersionInfo)
        Return CBO.FillCollection(Of DNNArticleVersionInfo)(DataProvider.Instance().GetDNNArticleVersions(ArticleID))
    End Function
    ''' <summary>
    ''' Fetches a single version by its own ItemID, not by article id.
    ''' </summary>
    Public Function GetDNNArticleVersion(ByVal ItemID As Integer) As DNNArticleVersionInfo
        Return CType(CBO.FillObject(DataProvider.Instance().GetDNNArticleVersion(ItemID), GetType(DNNArticleVersionInfo)), DNNArticleVersionInfo)
    End Function
    Public Function AddDNNArticleVersion(ByVal objDNNArticleVersion As DNNArticleVersionInfo) As Integer
        ' Returns whatever integer the provider's add call returns; ItemId on the info object is
        ' not sent.
        Return DataProvider.Instance().AddDNNArticleVersion(objDNNArticleVersion.ArticleID, objDNNArticleVersion.ArticleContent, objDNNArticleVersion.VersionNumber, objDNNArticleVersion.CreatedDate)
    End Function
    Public Sub UpdateDNNArticleVersion(ByVal objDNNArticleVersion As DNNArticleVersionInfo)
        DataProvider.Instance().UpdateDNNArticleVersion(objDNNArticleVersion.ArticleID, objDNNArticleVersion.ItemId, objDNNArticleVersion.ArticleContent, objDNNArticleVersion.VersionNumber, objDNNArticleVersion.CreatedDate)
    End Sub
    Public Sub DeleteDNNArticleVersion(ByVal ArticleID As Integer, ByVal Itemid As Integer)
        DataProvider.Instance().DeleteDNNArticleVersion(ArticleID, Itemid)
    End Sub

    ''' <summary>
    ''' Builds the snapshot that a version stores. A null-valued id, or an id with no article, gives
    ''' Nothing, so callers must check before saving. Each related list is reduced to an array of
    ''' item ids sized to the list, so an article with no tags gets a zero-length Tags array rather
    ''' than Nothing. Files and pages are kept as full objects.
    ''' </summary>
    Public Function GetDNNArticleObj(ByVal articleid As Integer) As ArticleObj
        If (Not Null.IsNull(articleid)) Then
            Dim obj As New ArticleObj
            Dim DNNArticleController As New DNNArticleController
            obj.Article = DNNArticleController.GetDNNArticleByItemID(articleid)
            If obj.Article Is Nothing Then Return Nothing
            Dim RelatedCtrl As New RelatedArticleController
            Dim articles As List(Of DNNArticleInfo) = RelatedCtrl.GetRelatedDNNArticles(articleid)
            Dim ra() As Integer
            ' Array.Resize on an unassigned array creates a new one of the given length, so ra
            ' ends up exactly as long as the related list.
            Array.Resize(ra, articles.Count)
            Dim i As Integer = 0
            For Each a As DNNArticleInfo In articles
                ra.SetValue(a.ItemId, i)
                i += 1
            Next
            obj.RelatedArticles = ra
            Dim ArticleAssignedCategoriesController As New ArticleAssignedCategoriesController
            Dim cats As List(Of CategoryInfo) = ArticleAssignedCategoriesController.GetArticleCategoriesByArticleID(articleid)
            Dim ca() As Integer
            Array.Resize(ca, cats.Count)
            i = 0
            For Each cat As CategoryInfo In cats

                ca.SetValue(cat.ItemID, i)
                i += 1
            Next
            obj.Categories = ca

            Dim Tag As New TagController
            Dim tags As List(Of TagInfo) = Tag.GetArticleTags(articleid)
            Dim ta() As Integer
            Array.Resize(ta, tags.Count)
            i = 0
            For Each tag1 As TagInfo In tags
                ta.SetValue(tag1.Itemid, i)
                i += 1
            Next
            obj.Tags = ta


            Dim DNNArticleFileController As New DNNArticleFileController
            Dim files As List(Of DNNArticleFileInfo) = DNNArticleFileController.GetDNNArticleFileByArticle(articleid)
            obj.AttachedFiles = files

            Dim DNNArticlePageController As New DNNArticlePageController
            Dim pages As List(Of DNNArticlePageInfo) = DNNArticlePageController.GetDNNArticlePageByArticle(articleid)
            obj.ArticlePages = pages

            Return obj
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Numbers the new version one above the first entry returned by GetDNNArticleVersions. When a
    ''' positive limit is set and already reached, it deletes the last entry before adding, so the
    ''' code treats index 0 as the newest and the last index as the oldest. Example: limit 5 and
    ''' stored numbers 7,6,5,4,3 give the new version number 8 and remove the row numbered 3,
    ''' leaving five.
    ''' </summary>
    Public Function SaveANewVersion(ByVal obj As ArticleObj, ByVal MaxVersionNumber As Integer) As Integer
        Dim version As New DNNArticleVersionInfo
        version.ArticleContent = GetContent(obj)
        ' The version is dated with the article's last update date, not the time of saving.
        version.CreatedDate = obj.Article.UpdateDate
        version.ArticleID = obj.Article.ItemId
        ' An article with no saved versions starts at 1.
        version.VersionNumber = 1
        Dim versions As List(Of DNNArticleVersionInfo) = GetDNNArticleVersions(obj.Article.ItemId)
        If versions.Count > 0 Then
            version.VersionNumber = versions(0).VersionNumber + 1

        End If
        ' A MaxVersionNumber of 0 or less turns pruning off; at most one row is removed per call.
        If MaxVersionNumber > 0 And versions.Count >= MaxVersionNumber Then
            DeleteDNNArticleVersion(versions((versions.Count - 1)).ArticleID, versions((versions.Count - 1)).ItemId)
        End If
        Return AddDNNArticleVersion(version)
    End Function
    ''' <summary>
    ''' Writes a snapshot back. The article is saved with UpdateDate set to the current time, which
    ''' also changes obj.Article in place. Pages are then reconciled by ItemId against what is
    ''' stored now. Example: stored pages 1,2,3 and snapshot pages 2,4 give an update of 2, an add
    ''' of 4, and deletes of 1 and 3. Categories, tags, related articles and files in the snapshot
    ''' are not written here.
    ''' </summary>
    Public Sub RollbackToOldVersion(ByVal obj As ArticleObj)

        Dim DNNArticleController As New DNNArticleController
        Dim a As DNNArticleInfo = obj.Article
        a.UpdateDate = Now
        DNNArticleController.UpdateDNNArticle(a)

        Dim DNNArticlePageController As New DNNArticlePageController
        Dim pages As List(Of DNNArticlePageInfo) = DNNArticlePageController.GetDNNArticlePageByArticle(a.ItemId)
        Dim bIsExist As Boolean
        Dim isexistpage As DNNArticlePageInfo = Nothing
        For Each t As DNNArticlePageInfo In obj.ArticlePages
            bIsExist = False
            For Each p As DNNArticlePageInfo In pages
                If p.ItemId = t.ItemId Then
                    DNNArticlePageController.UpdateDNNArticlePage(t)
                    bIsExist = True
                    isexistpage = p
                End If
            Next
            If Not bIsExist Then
                DNNArticlePageController.AddDNNArticlePage(t)
            Else
                ' Matched pages are taken out of the stored list, so whatever remains after the
                ' loop is exactly the set to delete.
                pages.Remove(isexistpage)
            End If
        Next
        For Each tt As DNNArticlePageInfo In pages
            DNNArticlePageController.DeleteDNNArticlePage(tt.ItemId)
        Next
    End Sub
    ''' <summary>
    ''' Inverse of GetContent. It reads the XML back into an ArticleObj with DTD processing
    ''' prohibited and no resolver, so a document containing a DTD raises an error instead of being
    ''' parsed.
    ''' </summary>
    Public Function GetObjFromString(ByVal strValue As String) As ArticleObj
        Dim xmlSerializer As XmlSerializer = New XmlSerializer(GetType(ArticleObj))
        Dim stringReader As New StringReader(strValue)
        Dim readerSettings As New XmlReaderSettings
        readerSettings.DtdProcessing = DtdProcessing.Prohibit
        readerSettings.XmlResolver = Nothing
        Dim reader As XmlReader = XmlReader.Create(stringReader, readerSettings)
        Dim obj As ArticleObj
        obj = CType(xmlSerializer.Deserialize(reader), ArticleObj)
        Return obj
    End Function
    ''' <summary>
    ''' Serializes by the object's runtime type into a string; SaveANewVersion stores this text as
    ''' ArticleContent, and GetObjFromString expects the same format.
    ''' </summary>
    Private Function GetContent(ByVal obj As Object) As String
        Dim serializer As New XmlSerializer(obj.GetType())
        Dim serializedTemplate As New System.Text.StringBuilder
        Dim writer As New StringWriter(serializedTemplate)
        serializer.Serialize(writer, obj)
        Return serializedTemplate.ToString
    End Function
End Class
''' <summary>
''' One stored version row; ArticleContent holds the XML text of a whole ArticleObj.
''' </summary>
Public Class DNNArticleVersionInfo

#Region " Private Members "
    Private _ArticleID As Integer
    Private _ItemId As Integer
    Private _VersionNumber As Integer
    Private _ArticleContent As String
    Private _CreatedDate As DateTime
#End Region
#Region " Public Methods "
    Public Property ArticleID() As Integer
        Get
            Return _ArticleID
        End Get
        Set(ByVal Value As Integer)
            _ArticleID = Value
        End Set
    End Property
    Public Property ItemId() As Integer
        Get
            Return _ItemId
        End Get
        Set(ByVal Value As Integer)
            _ItemId = Value
        End Set
    End Property
    Public Property VersionNumber() As Integer
        Get
            Return _VersionNumber
        End Get
        Set(ByVal Value As Integer)
            _VersionNumber = Value
        End Set
    End Property
    Public Property ArticleContent() As String
        Get
            Return _ArticleContent
        End Get
        Set(ByVal Value As String)
            _ArticleContent = Value
        End Set
    End Property
    Public Property CreatedDate() As DateTime
        Get
            Return _CreatedDate
        End Get
        Set(ByVal Value As DateTime)
            _CreatedDate = Value
        End Set
    End Property
#End Region
End Class
