' Stores per-language translations of categories and articles, the pages of each translated
' article and saved snapshots of them, passing each call through DataProvider.Instance and mapping
' rows with CBO. A translated article row's ItemID keys its pages and versions.
' DNNArticleLanguageVersionController ties these together: GetDNNArticleObj loads an article row
' plus its pages into a LanguageArticleObj, SaveANewVersion stores that object as XML,
' GetObjFromString turns the XML back into an object, and RollbackToOldVersion writes it back over
' the current rows.
Imports System.IO
Imports System.Text
Imports System.Xml.Serialization
Imports DotNetNuke.Common.Utilities

''' <summary>
''' Thin wrapper over the data provider for category translations; each method forwards the matching
''' fields unchanged.
''' </summary>
Public Class CategoryLanguageController

    ''' <summary>
    ''' ItemID is not passed on insert; it is sent only on update, where it selects the row to
    ''' change.
    ''' </summary>
    Public Function CategoryLanguageAdd(obj As CategoryLanguageInfo) As Integer
        Return DataProvider.Instance().CategoryLanguageAdd(obj.CategoryID, obj.Title, obj.Description, obj.Language)
    End Function

    Public Sub CategoryLanguageUpdate(obj As CategoryLanguageInfo)
        DataProvider.Instance().CategoryLanguageUpdate(obj.ItemID, obj.CategoryID, obj.Title, obj.Description, obj.Language)
    End Sub

    Public Function CategoryLanguageGet(itemid As Integer) As CategoryLanguageInfo
        Return CType(CBO.FillObject(DataProvider.Instance().CategoryLanguageGet(itemid), GetType(CategoryLanguageInfo)), CategoryLanguageInfo)
    End Function

    Public Function CategoryLanguageGetByLanguage(categoryid As Integer, language As String) As CategoryLanguageInfo
        Return CType(CBO.FillObject(DataProvider.Instance().CategoryLanguageGetByLanguage(categoryid, language), GetType(CategoryLanguageInfo)), CategoryLanguageInfo)
    End Function

    Public Function CategoryLanguageGetByCategory(categoryid As Integer) As List(Of CategoryLanguageInfo)
        Return CBO.FillCollection(Of CategoryLanguageInfo)(DataProvider.Instance().CategoryLanguageGetByCategory(categoryid))
    End Function

    Public Sub CategoryLanguageDelete(itemid As Integer)
        DataProvider.Instance().CategoryLanguageDelete(itemid)
    End Sub


End Class

''' <summary>
''' One category's title and description in one language; ItemID identifies this translation row and
''' CategoryID the category it belongs to.
''' </summary>
Public Class CategoryLanguageInfo

    Public Property CategoryID As Integer

    Public Property ItemID As Integer

    Public Property Title As String

    Public Property Description As String

    Public Property Language As String

End Class

Public Class DNNArticleLanguageController

    Public Function GetDNNArticleLanguages(ArticleID As Integer) As List(Of DNNArticleLanguageInfo)
        Return CBO.FillCollection(Of DNNArticleLanguageInfo)(DataProvider.Instance().GetDNNArticleLanguages(ArticleID))
    End Function

    Public Function GetDNNArticleLanguage(ArticleID As Integer, language As String) As DNNArticleLanguageInfo
        Return CType(CBO.FillObject(DataProvider.Instance().GetDNNArticleLanguage(ArticleID, language), GetType(DNNArticleLanguageInfo)), DNNArticleLanguageInfo)
    End Function

    ''' <summary>
    ''' Returns whatever the provider returns for the insert; ItemID is left out here but sent on
    ''' update.
    ''' </summary>
    Public Function AddDNNArticleLanguage(obj As DNNArticleLanguageInfo) As Integer
        With obj
            Return DataProvider.Instance().AddDNNArticleLanguage(.ArticleID, .Content, .CreatedByUser, .CreatedDate, .Title, .Description, .Tags, .SEOTitle, .SEODescription, .SEOTags, .Language, .PageNumber)
        End With


    End Function

    Public Sub UpdateDNNArticleLanguage(obj As DNNArticleLanguageInfo)
        With obj
            DataProvider.Instance().UpdateDNNArticleLanguage(.ArticleID, .ItemID, .Content, .CreatedByUser, .CreatedDate, .Title, .Description, .Tags, .SEOTitle, .SEODescription, .SEOTags, .Language, .PageNumber)
        End With

    End Sub

    Public Sub DeleteDNNArticleLanguage(itemid As Integer)
        DataProvider.Instance().DeleteDNNArticleLanguage(itemid)
    End Sub


End Class

''' <summary>
''' One article's text and SEO fields in one language; its ItemID is what pages and versions refer
''' to as LanguageArticleID.
''' </summary>
Public Class DNNArticleLanguageInfo

    Public Property ArticleID As Integer

    Public Property ItemID As Integer

    Public Property Content As String

    Public Property CreatedByUser As Integer

    Public Property CreatedDate As DateTime

    Public Property Title As String

    Public Property Description As String

    Public Property Tags As String

    Public Property SEOTitle As String

    Public Property SEODescription As String

    Public Property SEOTags As String

    Public Property Language As String

    Public Property PageNumber As Integer

End Class

Public Class DNNArticleLanguagePageController

    Public Function GetDNNArticleLanguagePageByArticle(LanguageArticleID As Integer) As List(Of DNNArticleLanguagePageInfo)
        Return CBO.FillCollection(Of DNNArticleLanguagePageInfo)(DataProvider.Instance.GetDNNArticleLanguagePageByArticle(LanguageArticleID))
    End Function

    Public Function GetDNNArticleLanguagePage(ItemId As Integer) As DNNArticleLanguagePageInfo
        Return CType(CBO.FillObject(DataProvider.Instance.GetDNNArticleLanguagePage(ItemId), GetType(DNNArticleLanguagePageInfo)), DNNArticleLanguagePageInfo)
    End Function

    Public Function GetDNNArticleLanguagePageByNumber(LanguageArticleID As Integer, Page As Integer) As DNNArticleLanguagePageInfo
        Return CType(CBO.FillObject(DataProvider.Instance.GetDNNArticleLanguagePageByNumber(LanguageArticleID, Page), GetType(DNNArticleLanguagePageInfo)), DNNArticleLanguagePageInfo)
    End Function

    Public Function AddDNNArticleLanguagePage(obj As DNNArticleLanguagePageInfo) As Integer
        With obj
            Return DataProvider.Instance.AddDNNArticleLanguagePage(.LanguageArticleID, .Content, .Page, .Title)
        End With
    End Function

    Public Sub UpdateDNNArticleLanguagePage(obj As DNNArticleLanguagePageInfo)
        With obj
            DataProvider.Instance.UpdateDNNArticleLanguagePage(.LanguageArticleID, .ItemId, .Content, .Page, .Title)
        End With
    End Sub

    Public Sub DeleteDNNArticleLanguagePage(ItemId As Integer)
        DataProvider.Instance.DeleteDNNArticleLanguagePage(ItemId)
    End Sub

    ''' <summary>
    ''' Takes the Page of the last row in the provider's order, so it is the highest number only if
    ''' rows come back sorted by page: pages 1, 2, 3 give 3, and no pages give 0. The argument is
    ''' used as a LanguageArticleID.
    ''' </summary>
    Public Function GetLastPageNumber(articleid As Integer) As Integer
        Dim lstPages As List(Of DNNArticleLanguagePageInfo) = GetDNNArticleLanguagePageByArticle(articleid)
        If lstPages.Count > 0 Then
            Return lstPages(lstPages.Count - 1).Page
        Else
            Return 0
        End If
    End Function

End Class

''' <summary>
''' LanguageArticleID points at DNNArticleLanguageInfo.ItemID; Page is the page number within that
''' translation.
''' </summary>
Public Class DNNArticleLanguagePageInfo

    Public Property LanguageArticleID As Integer

    Public Property ItemId As Integer

    Public Property Content As String

    Public Property Page As Integer

    Public Property Title As String


End Class

Public Class DNNArticleLanguageVersionController

    Public Function GetDNNArticleLanguageVersions(LanguageArticleID As Integer) As List(Of DNNArticleLanguageVersionInfo)
        Return CBO.FillCollection(Of DNNArticleLanguageVersionInfo)(DataProvider.Instance.GetDNNArticleLanguageVersions(LanguageArticleID))
    End Function

    Public Function GetDNNArticleLanguageVersion(ItemID As Integer) As DNNArticleLanguageVersionInfo
        Return CType(CBO.FillObject(DataProvider.Instance.GetDNNArticleLanguageVersion(ItemID), GetType(DNNArticleLanguageVersionInfo)), DNNArticleLanguageVersionInfo)
    End Function

    Public Function AddDNNArticleLanguageVersion(objDNNArticleLanguageVersion As DNNArticleLanguageVersionInfo) As Integer
        With objDNNArticleLanguageVersion
            Return DataProvider.Instance.AddDNNArticleLanguageVersion(.LanguageArticleID, .ArticleContent, .VersionNumber, .CreatedDate)
        End With
    End Function

    Public Sub UpdateDNNArticleLanguageVersion(objDNNArticleLanguageVersion As DNNArticleLanguageVersionInfo)
        With objDNNArticleLanguageVersion
            DataProvider.Instance.UpdateDNNArticleLanguageVersion(.LanguageArticleID, .ItemId, .ArticleContent, .VersionNumber, .CreatedDate)
        End With
    End Sub

    ''' <summary>
    ''' When called from SaveANewVersion, the first argument receives a LanguageArticleID.
    ''' </summary>
    Public Sub DeleteDNNArticleLanguageVersion(ArticleID As Integer, Itemid As Integer)
        DataProvider.Instance.DeleteDNNArticleLanguageVersion(ArticleID, Itemid)
    End Sub

    ''' <summary>
    ''' Returns Nothing for an ID marked as null or when no translation exists for that language;
    ''' otherwise the row plus every page found under the row's ItemID, not under articleid.
    ''' </summary>
    Public Function GetDNNArticleObj(articleid As Integer, language As String) As LanguageArticleObj
        If Not Null.IsNull(articleid) Then
            Dim obj As New LanguageArticleObj
            Dim objCtr As New DNNArticleLanguageController
            obj.LanguageArticle = objCtr.GetDNNArticleLanguage(articleid, language)
            If obj.LanguageArticle Is Nothing Then Return Nothing
            Dim objPageCtr As New DNNArticleLanguagePageController
            Dim lstPages As List(Of DNNArticleLanguagePageInfo) = objPageCtr.GetDNNArticleLanguagePageByArticle(obj.LanguageArticle.ItemID)
            obj.LanguageArticlePages = lstPages
            Return obj
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Snapshots the object as XML and stores it with the next version number, pruning one old
    ''' snapshot when a limit is set.
    ''' </summary>
    Public Function SaveANewVersion(obj As LanguageArticleObj, MaxVersionNumber As Integer) As Integer
        Dim v As New DNNArticleLanguageVersionInfo
        v.ArticleContent = GetContent(obj)
        ' The snapshot keeps the article's own date, not the time of saving.
        v.CreatedDate = obj.LanguageArticle.CreatedDate
        v.LanguageArticleID = obj.LanguageArticle.ItemID
        v.VersionNumber = 1
        Dim lstVersions As List(Of DNNArticleLanguageVersionInfo) = GetDNNArticleLanguageVersions(obj.LanguageArticle.ItemID)
        If lstVersions.Count > 0 Then
            ' Numbering follows the first row the provider returns: if it holds version 4, the new
            ' one is 5; with no rows the number stays 1.
            v.VersionNumber = lstVersions(0).VersionNumber + 1
        End If
        ' Zero or a negative limit means no pruning. With a limit of 3 and 3 stored rows, the last
        ' row is deleted before the add, leaving 3; only one row is removed per call, so a list
        ' already above the limit stays above it.
        If MaxVersionNumber > 0 And lstVersions.Count >= MaxVersionNumber Then
            DeleteDNNArticleLanguageVersion(lstVersions(lstVersions.Count - 1).LanguageArticleID, lstVersions(lstVersions.Count - 1).ItemId)
        End If
        Return AddDNNArticleLanguageVersion(v)
    End Function

    ''' <summary>
    ''' Writes a snapshot back: updates the article row, then reconciles its stored pages with the
    ''' snapshot's pages.
    ''' </summary>
    Public Sub RollbackToOldVersion(obj As LanguageArticleObj)
        Dim objArticleCtr As New DNNArticleLanguageController
        Dim objArticle As DNNArticleLanguageInfo = obj.LanguageArticle
        ' The restored row is stamped with the current time rather than the snapshot's date.
        objArticle.CreatedDate = Now
        objArticleCtr.UpdateDNNArticleLanguage(objArticle)
        Dim objPageCtr As New DNNArticleLanguagePageController
        Dim lstPages As List(Of DNNArticleLanguagePageInfo) = objPageCtr.GetDNNArticleLanguagePageByArticle(objArticle.ItemID)
        For Each page As DNNArticleLanguagePageInfo In obj.LanguageArticlePages
            Dim addnew As Boolean = False
            Dim oldpage As DNNArticleLanguagePageInfo = Nothing
            ' addnew turns True when an existing page has the same ItemId, meaning the page is
            ' updated rather than inserted.
            For Each p As DNNArticleLanguagePageInfo In lstPages
                If p.ItemId = page.ItemId Then
                    objPageCtr.UpdateDNNArticleLanguagePage(page)
                    addnew = True
                    oldpage = p
                End If
            Next
            ' Removal waits until the inner loop ends, since changing lstPages while enumerating
            ' it would throw.
            If Not addnew Then
                objPageCtr.AddDNNArticleLanguagePage(page)
            Else
                lstPages.Remove(oldpage)
            End If
        Next
        ' Pages left here exist now but not in the snapshot. Example: snapshot pages 10 and 11,
        ' current pages 10 and 12: 10 is updated, 11 is inserted as a new row, and 12 is deleted.
        For Each page As DNNArticleLanguagePageInfo In lstPages
            objPageCtr.DeleteDNNArticleLanguagePage(page.ItemId)
        Next
    End Sub

    ''' <summary>
    ''' Inverse of GetContent for LanguageArticleObj; malformed XML makes XmlSerializer throw, and
    ''' nothing here catches it.
    ''' </summary>
    Public Function GetObjFromString(strValue As String) As LanguageArticleObj
        Dim objReader As New System.IO.StringReader(strValue)
        Dim x As New XmlSerializer(GetType(LanguageArticleObj))
        Dim obj As LanguageArticleObj = CType(x.Deserialize(objReader), LanguageArticleObj)
        Return obj
    End Function

    ''' <summary>
    ''' Serializes with the runtime type of obj, so given a LanguageArticleObj the XML root matches
    ''' what GetObjFromString expects.
    ''' </summary>
    Private Function GetContent(obj As Object) As String
        Dim x As New XmlSerializer(obj.GetType)
        Dim content As New StringBuilder
        Dim objWriter As New StringWriter(content)
        x.Serialize(objWriter, obj)
        Return content.ToString
    End Function

End Class

''' <summary>
''' ArticleContent holds the XML of a whole LanguageArticleObj, pages included.
''' </summary>
Public Class DNNArticleLanguageVersionInfo

    Public Property LanguageArticleID As Integer

    Public Property ItemId As Integer

    Public Property VersionNumber As Integer

    Public Property ArticleContent As String

    Public Property CreatedDate As DateTime
End Class

''' <summary>
''' The unit that versions serialize and restore: one translation row together with its pages.
''' </summary>
Public Class LanguageArticleObj

    Public Property LanguageArticle As DNNArticleLanguageInfo

    Public Property LanguageArticlePages As List(Of DNNArticleLanguagePageInfo)

End Class
