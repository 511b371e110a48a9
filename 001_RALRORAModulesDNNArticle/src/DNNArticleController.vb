Imports DotNetNuke
Imports DotNetNuke.Services.Search
Imports System.Xml
Imports DotNetNuke.Services.Portal
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Services
Imports System.Collections.Generic
Imports System.data
Imports System.Text
Imports System.Web

Public Class DNNArticleController
    Implements Entities.Modules.ISearchable
    Implements Entities.Modules.IPortable
    Private Sqlversion As String = ""
    ''' <summary>
    ''' get random list.
    ''' </summary>
    ''' <param name="list">original list</param>
    ''' <param name="topnumber">top count</param>
    ''' <returns>random list</returns>
    ''' <remarks></remarks>
    Public Function GetRandomList(ByVal list As List(Of DNNArticleInfo), ByVal topnumber As Integer) As List(Of DNNArticleInfo)
        ' Picks up to topnumber distinct articles at random. Each pick draws an index into the
        ' remaining pool and removes that item from the pool, so the caller's list loses every
        ' article it gets back. Example: with 5 items and topnumber 3, three distinct items come
        ' back and 2 stay in list. A topnumber of zero or less makes the loop run zero times and
        ' returns an empty list. Randomize seeds Rnd from the system timer, so calls draw
        ' different sequences.
        Randomize()
        Dim c As Integer
        ' The result size is the smaller of topnumber and the list length. Asking for more items
        ' than exist returns all of them in random order.
        If (list.Count > topnumber) Then
            c = topnumber
        Else
            c = list.Count
        End If


        Dim _list As New List(Of DNNArticleInfo)
        For i As Integer = 0 To c - 1
            ' Rnd() lies in [0,1) and CInt rounds to the nearest integer, so the product can round
            ' up to list.Count itself. Example: with 4 items, 0.9 * 4 = 3.6 rounds to 4, one past
            ' the last index.
            Dim index As Integer = CInt(Rnd() * list.Count)
            If (index < 0) Then
                index = 0
            End If
            ' Clamps that rounded-up case to the last valid index, so list.Item never goes out of
            ' range.
            If (index >= list.Count) Then
                index = list.Count - 1
            End If
            _list.Add(list.Item(index))
            ' Removing the picked item shrinks the pool, so no item is returned twice. It also
            ' keeps the next draw's range equal to the remaining count.
            list.RemoveAt(index)
        Next
        Return _list
    End Function

    ''' <summary>
    ''' Get Single DNNArticle
    ''' </summary>
    ''' <param name="ModuleId">The module ID</param>
    ''' <param name="ItemId">The item ID</param>
    ''' <returns>An DNNArticle object</returns>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' </history>
    Public Function GetDNNArticle(ByVal ModuleId As Integer, ByVal ItemId As Integer) As DNNArticleInfo
        ' Delegates to GetDNNArticleByItemID. The article is found by ItemId alone and the query
        ' never uses ModuleId, so an article from another module can come back.
        Return GetDNNArticleByItemID(ItemId)
    End Function

    ''' <summary>
    ''' Get Single DNNArticle
    ''' </summary>
    ''' <param name="ModuleId">The module ID</param>
    ''' <param name="Title">The title</param>
    ''' <returns>An DNNArticle object</returns>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' </history>
    Public Function GetDNNArticleByTitle(ByVal ModuleId As Integer, ByVal Title As String) As DNNArticleInfo
        ' Filtering by module and title happens inside the data provider. CBO.FillObject maps the
        ' first returned row onto a DNNArticleInfo.
        Return CType(CBO.FillObject(DataProvider.Instance().GetDNNArticlesByTitle(ModuleId, Title), GetType(DNNArticleInfo)), DNNArticleInfo)
    End Function

    ''' <summary>
    ''' Get Single DNNArticle
    ''' </summary>
    ''' <param name="ItemId">The item id</param>
    ''' <returns>An DNNArticle object</returns>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' </history>
    Public Function GetDNNArticleByItemID(ByVal ItemId As Integer) As DNNArticleInfo
        ' ItemId is an Integer, so its text holds only digits and an optional sign. The
        ' {databaseOwner}{objectQualifier} placeholders are passed unchanged to
        ' GetDNNArticlesBySQL along with the rest of the statement.
        Dim sql As String = "select  * from {databaseOwner}{objectQualifier}vw_RALRORA_DNNArticle where  itemid=" & ItemId.ToString
        ' CBO.FillObject gives Nothing when the reader has no row. That is the case
        ' GetDNNArticleModuleIDByItemID tests for before it reads ModuleId.
        Return CType(CBO.FillObject(DataProvider.Instance().GetDNNArticlesBySQL(sql), GetType(DNNArticleInfo)), DNNArticleInfo)
    End Function

    ''' <summary>
    ''' Get Module ID of Article by id
    ''' </summary>
    ''' <param name="ItemID">ID of Article</param>
    ''' <returns>Module ID</returns>
    ''' <remarks></remarks>
    Public Function GetDNNArticleModuleIDByItemID(ByVal ItemID As Integer) As Integer
        ' Loads the whole article only to read its ModuleId. An unknown id returns
        ' Null.NullInteger rather than raising an error, so callers must test for that value.
        Dim objDNNArticle As DNNArticleInfo = GetDNNArticleByItemID(ItemID)
        If objDNNArticle IsNot Nothing Then
            Return objDNNArticle.ModuleId
        Else
            Return Null.NullInteger
        End If
    End Function


    ''' <summary>
    ''' Passes every stored field positionally to the data provider and returns the new ItemId that
    ''' the provider reports. The ItemId on the passed object is not sent. ImportModule keeps the
    ''' returned value to map exported ids onto new rows.
    ''' </summary>
    Public Function AddDNNArticle(ByVal objDNNArticle As DNNArticleInfo) As Integer
        With objDNNArticle
            Return DataProvider.Instance().AddDNNArticle(.ModuleId, .Content, .CreatedByUser, .CreatedDate, .CategoryID, .URL, .Title, .Description, .ViewOrder, .ViewRoles, .Clicks, .VoteTotal, .VoteNumber, .CommentNumber, .ApprovedByUser, .ApprovedDate, .IsApproved, .Tags, .ExpireDate, .SEOTitle, .SEODescription, .SEOTags, .Featured, .ReleatedURL, .ExtraFields, .PublishDate, .UpdateDate, .PageNumber, .RelatedEntryID)
        End With
    End Function

    ''' <summary>
    ''' Uses the same field list as AddDNNArticle plus ItemId. A field added to DNNArticleInfo has
    ''' to be added to both calls, and to the matching provider methods, in the same position.
    ''' </summary>
    Public Sub UpdateDNNArticle(ByVal objDNNArticle As DNNArticleInfo)
        With objDNNArticle
            DataProvider.Instance().UpdateDNNArticle(.ModuleId, .ItemId, .Content, .CreatedByUser, .CreatedDate, .CategoryID, .URL, .Title, .Description, .ViewOrder, .ViewRoles, .Clicks, .VoteTotal, .VoteNumber, .CommentNumber, .ApprovedByUser, .ApprovedDate, .IsApproved, .Tags, .ExpireDate, .SEOTitle, .SEODescription, .SEOTags, .Featured, .ReleatedURL, .ExtraFields, .PublishDate, .UpdateDate, .PageNumber, .RelatedEntryID)
        End With
    End Sub

    ''' <summary>
    ''' Deletion is left entirely to the data provider, which receives both keys.
    ''' </summary>
    Public Sub DeleteDNNArticle(ByVal ModuleId As Integer, ByVal ItemId As Integer)
        DataProvider.Instance().DeleteDNNArticle(ModuleId, ItemId)
    End Sub

    ''' <summary>
    ''' Get top aritlce by SQL search
    ''' </summary>
    ''' <param name="portalid">search porta;</param>
    ''' <param name="Modules">search Modules</param>
    ''' <param name="Categories"></param>
    ''' <param name="strOrder"></param>
    ''' <param name="topnumber"></param>
    ''' <param name="DType"></param>
    ''' <param name="ApprovedType"></param>
    ''' <param name="recent"></param>
    ''' <param name="featuredType"></param>
    ''' <param name="userid"></param>
    ''' <param name="CheckPermission"></param>
    ''' <param name="CreatedByUserID"></param>
    ''' <returns>Article list</returns>
    ''' <remarks></remarks>
    Public Function GetTopArticlesBySQL(ByVal portalid As Integer, ByVal Modules As String, ByVal Categories As String, ByVal strOrder As String, ByVal topnumber As Integer, ByVal DType As DisplayType, ByVal ApprovedType As ApprovedDisplayType, ByVal recent As Integer, ByVal featuredType As FeaturedDisplayType, ByVal userid As Integer, ByVal CheckPermission As Boolean, ByVal CreatedByUserID As Integer, ByVal BeginDate As Date, ByVal EndDate As Date) As List(Of DNNArticleInfo)
        ' Wraps the separate arguments into a SearchCondition so the shared builders can be used.
        ' A non-empty Categories string becomes a single entry, which GetCondition later splits on
        ' commas. An empty string adds no category entry, so module scoping applies instead.
        Dim sc As New SearchCondition

        sc.SearchKey = ""
        sc.portalid = portalid
        sc.modules = Modules
        If Categories <> "" Then sc.categories.Add(Categories)
        sc.activeType = DType

        sc.ApprovedType = ApprovedType
        sc.recent = recent
        sc.featuredType = featuredType
        sc.CreatedByUserID = CreatedByUserID
        sc.BeginDate = BeginDate
        sc.EndDate = EndDate

        ' Null.IsNull(topnumber) means no row limit (-1, DNN's Null.NullInteger). That case and a
        ' server labelled "2000" use the single-select overload. Any other case pages rows
        ' 1..topnumber through ROW_NUMBER. Example: topnumber 10 on a "2005" server becomes
        ' GetPageArticlesBySQL(..., 1, 10).
        If Null.IsNull(topnumber) Then
            Return Me.GetTopArticlesBySQL(sc, strOrder, topnumber, userid, CheckPermission)
        ElseIf SQLVer = "2000" Then
            Return Me.GetTopArticlesBySQL(sc, strOrder, topnumber, userid, CheckPermission)
        Else
            Return GetPageArticlesBySQL(sc, strOrder, topnumber, userid, CheckPermission, 1, topnumber)
        End If
    End Function

    ''' <summary>
    ''' Get top aritlce by SQL search
    ''' </summary>
    ''' <param name="condition">search key</param>
    ''' <param name="strOrder">list order key</param>
    ''' <param name="topnumber">get top list count</param>
    ''' <param name="userid">search by userid</param>
    ''' <param name="CheckPermission"></param>
    ''' <returns>Article list</returns>
    ''' <remarks></remarks>
    Public Function GetTopArticlesBySQL(ByVal condition As SearchCondition, ByVal strOrder As String, ByVal topnumber As Integer, ByVal userid As Integer, ByVal CheckPermission As Boolean) As List(Of DNNArticleInfo)
        ' Returns up to topnumber articles that match the condition. With the "2000" label or no
        ' limit, it runs one SELECT [TOP n] ... ORDER BY. Otherwise it hands off to
        ' GetPageArticlesBySQL for rows 1..topnumber. GetPageArticlesBySQL calls back here only
        ' when the label is "2000", and in that case this method always takes its first branch, so
        ' the two methods nest at most one level.
        Dim sql As String = ""

        If SQLVer = "2000" Or Null.IsNull(topnumber) Then

            ' Only a positive topnumber adds TOP. A zero that reaches here on a "2000" server
            ' therefore selects every matching row.
            If topnumber > 0 Then
                sql = "  select top " & topnumber.ToString()
            Else
                sql = "  select "
            End If

            ' GetMyResultTable supplies the column list, the FROM clause and either the WHERE text
            ' or the permission join. This method adds only the SELECT keyword and ORDER BY.
            sql += Me.GetMyResultTable(condition, userid, CheckPermission)

            Dim strnewOrder As String
            ' An empty order falls back to newest PublishDate first, then ViewOrder. strOrder is
            ' inserted as raw SQL text, so it must already be a valid ORDER BY list over the
            ' article view's columns.
            If strOrder = "" Then
                strnewOrder = "PublishDate DESC, ViewOrder"
            Else
                strnewOrder = strOrder
            End If

            sql = sql & "    order by " & strnewOrder
            ' GetCondition wrote "publishdate between @BeginDate and @EndDate" under this same
            ' test. Both parameters therefore have to be supplied whenever either date is set. An
            ' unset bound becomes a fixed far-past or far-future date, which leaves that side of
            ' the range open. These defaults are written back into the caller's SearchCondition.
            If (Not Null.IsNull(condition.BeginDate)) Or (Not Null.IsNull(condition.EndDate)) Then
                If Null.IsNull(condition.BeginDate) Then condition.BeginDate = New Date(1800, 1, 1)
                If Null.IsNull(condition.EndDate) Then condition.EndDate = New Date(3500, 1, 1)
                Return CBO.FillCollection(Of DNNArticleInfo)(DataProvider.Instance().GetDNNArticlesBySQL(sql.ToString(), condition.BeginDate, condition.EndDate))
            Else
                Return CBO.FillCollection(Of DNNArticleInfo)(DataProvider.Instance().GetDNNArticlesBySQL(sql.ToString()))
            End If

        Else

            Return Me.GetPageArticlesBySQL(condition, strOrder, topnumber, userid, CheckPermission, 1, topnumber)

        End If

    End Function

    ''' <summary>
    ''' Returns the article next to articleid in the full filtered, ordered list. A positive
    ''' topnumber gives the following item; zero or negative gives the preceding one. It returns
    ''' Nothing when articleid is absent, or when it is the last item (stepping forward) or the
    ''' first item (stepping back). The whole result set is loaded with no TOP and scanned in
    ''' memory.
    ''' </summary>
    Public Function GetNearArticlesBySQL(ByVal articleid As Integer, ByVal condition As SearchCondition, ByVal strOrder As String, ByVal topnumber As Integer, ByVal userid As Integer, ByVal CheckPermission As Boolean) As DNNArticleInfo
        Dim sql As String = ""

        sql = "  select "

        sql += Me.GetMyResultTable(condition, userid, CheckPermission)

        Dim strnewOrder As String
        If strOrder = "" Then
            strnewOrder = "PublishDate DESC, ViewOrder"
        Else
            strnewOrder = strOrder
        End If

        ' This uses the same default order as the list methods, so "next" and "previous" match the
        ' order in which those lists show articles.
        sql = sql & "    order by " & strnewOrder
        Dim ls As List(Of DNNArticleInfo)
        ' Same date-parameter rule as GetTopArticlesBySQL: GetCondition wrote the placeholders
        ' under this test, so both values are supplied here.
        If (Not Null.IsNull(condition.BeginDate)) Or (Not Null.IsNull(condition.EndDate)) Then
            If Null.IsNull(condition.BeginDate) Then condition.BeginDate = New Date(1800, 1, 1)
            If Null.IsNull(condition.EndDate) Then condition.EndDate = New Date(3500, 1, 1)
            ls = CBO.FillCollection(Of DNNArticleInfo)(DataProvider.Instance().GetDNNArticlesBySQL(sql.ToString(), condition.BeginDate, condition.EndDate))
        Else
            ls = CBO.FillCollection(Of DNNArticleInfo)(DataProvider.Instance().GetDNNArticlesBySQL(sql.ToString()))
        End If
        ' Linear search by ItemId. Example: for items [7, 3, 9] and articleid 3, topnumber 1
        ' returns 9 and topnumber 0 returns 7.
        For i As Integer = 0 To ls.Count - 1
            Dim art As DNNArticleInfo
            art = ls(i)
            If art.ItemId = articleid Then
                If topnumber > 0 Then
                    If i < ls.Count - 1 Then
                        Return ls(i + 1)
                    Else
                        Return Nothing
                    End If
                Else
                    If i > 0 Then
                        Return ls(i - 1)
                    Else
                        Return Nothing
                    End If
                End If
            End If
        Next i

        Return Nothing

    End Function
    ''' <summary>
    ''' Get page articles
    ''' </summary>
    ''' <param name="condition"></param>
    ''' <param name="strOrder"></param>
    ''' <param name="topnumber"></param>
    ''' <param name="userid"></param>
    ''' <param name="CheckPermission"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetPageArticlesBySQL(ByVal condition As SearchCondition, ByVal strOrder As String, ByVal topnumber As Integer, ByVal userid As Integer, ByVal CheckPermission As Boolean, ByVal BeginNum As Integer, ByVal EndNum As Integer) As List(Of DNNArticleInfo)
        ' Returns the articles at 1-based positions BeginNum..EndNum of the filtered, ordered
        ' list. topnumber further limits the candidates before they are numbered. A negative start
        ' becomes 1.
        If BeginNum < 0 Then BeginNum = 1
        ' A negative end, or an end before the start, becomes start + 100. Example: Begin 1, End
        ' -1 gives rows 1..101.
        If EndNum < 0 Or EndNum < BeginNum Then EndNum = BeginNum + 100
        ' The span is capped at 20000 rows beyond the start. Example: Begin 1, End 50000 becomes
        ' End 20001. ExportModule's page size matches this cap.
        If (EndNum - BeginNum) > 20000 Then
            EndNum = BeginNum + 20000
        End If
        ' A server labelled "2000" is paged in memory: the whole top list is loaded, then sliced.
        If SQLVer = "2000" Then

            Dim ls As List(Of DNNArticleInfo)
            ls = Me.GetTopArticlesBySQL(condition, strOrder, topnumber, userid, CheckPermission)
            ' Example: with 30 rows, Begin 11 and End 50 give GetRange(10, 20), which is rows 11
            ' to 30. Begin 31 gives an empty list.
            If ls.Count < BeginNum Then
                Return New List(Of DNNArticleInfo)
            Else
                If ls.Count <= EndNum Then
                    Return ls.GetRange(BeginNum - 1, ls.Count - BeginNum + 1)
                Else
                    Return ls.GetRange(BeginNum - 1, EndNum - BeginNum + 1)
                End If
            End If

        Else
            Dim sql As String = ""
            Dim strnewOrder As String
            If strOrder = "" Then
                strnewOrder = "PublishDate DESC, ViewOrder"
            Else
                strnewOrder = strOrder
            End If

            ' On other servers, ROW_NUMBER numbers the permitted rows inside GetRowNumberTable.
            ' The outer query keeps the requested window and joins back to the article view to get
            ' every column.
            Dim newcondition As String = GetCondition(condition)

            Dim strsql As New System.Text.StringBuilder
            Dim myviewtable As String

            ' The same ORDER BY text drives both the row numbering and the final sort, so the
            ' window and the output order agree.
            myviewtable = GetRowNumberTable(CheckPermission, newcondition, userid, strnewOrder, topnumber)

            strsql.Append("  select  cc.* " _
                        & " from {objectQualifier}vw_ralrora_dnnarticle as cc " _
                        & " inner Join " _
                        & " ( ")
            strsql.Append(myviewtable)

            ' ROW_NUMBER starts at 1, so BeginNum and EndNum are inclusive 1-based positions.
            strsql.Append(" where rowNum between " & BeginNum.ToString & " and " & EndNum.ToString)
            strsql.Append("  ) as d on cc.itemid=d.itemid")
            ' The join does not keep the inner order, so the sort is applied again to the outer
            ' result.
            strsql.Append(" order by  " & strnewOrder)
            sql = strsql.ToString
            Dim dr As IDataReader
            ' Same date-parameter rule as the other list builders: the placeholders in the
            ' condition text need both values here.
            If Not Null.IsNull(condition.BeginDate) Or Not Null.IsNull(condition.EndDate) Then
                If Null.IsNull(condition.BeginDate) Then condition.BeginDate = New Date(1800, 1, 1)
                If Null.IsNull(condition.EndDate) Then condition.EndDate = New Date(3500, 1, 1)
                dr = DataProvider.Instance().GetDNNArticlesBySQL(sql.ToString(), condition.BeginDate, condition.EndDate)
            Else
                dr = DataProvider.Instance().GetDNNArticlesBySQL(sql.ToString())
            End If

            Dim obj As List(Of DNNArticleInfo)
            obj = CBO.FillCollection(Of DNNArticleInfo)(dr)

            Return obj

        End If
    End Function

    ''' <summary>
    ''' Asks the server once for SERVERPROPERTY('productversion') and caches a label. A version
    ''' string starting with "8" becomes "2000" and any other becomes "2005". If the query returns
    ''' no row, Sqlversion stays "" and the query runs again on the next access. Every list, page
    ''' and count path that branches on the label depends on this value.
    ''' </summary>
    Private ReadOnly Property SQLVer() As String
        Get
            If Sqlversion = "" Then
                Dim sql As String = "SELECT  SERVERPROPERTY('productversion')"
                Dim re As IDataReader

                re = DataProvider.Instance().GetDNNArticlesBySQL(sql)

                If re.Read() Then
                    Sqlversion = CType(re(0), String)
                    If Sqlversion.StartsWith("8") Then
                        Sqlversion = "2000"
                    Else
                        Sqlversion = "2005"
                    End If

                End If
                re.Close()

            End If

            Return Sqlversion
        End Get
    End Property

    ''' <summary>
    ''' Get page articles
    ''' </summary>
    ''' <param name="portalid"></param>
    ''' <param name="Modules"></param>
    ''' <param name="Categories"></param>
    ''' <param name="strOrder"></param>
    ''' <param name="topnumber"></param>
    ''' <param name="DType"></param>
    ''' <param name="ApprovedType"></param>
    ''' <param name="recent"></param>
    ''' <param name="featuredType"></param>
    ''' <param name="userid"></param>
    ''' <param name="CheckPermission"></param>
    ''' <param name="CreatedByUserID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetPageArticlesBySQL(ByVal portalid As Integer, ByVal Modules As String, ByVal Categories As String, ByVal strOrder As String, ByVal topnumber As Integer, ByVal DType As DisplayType, ByVal ApprovedType As ApprovedDisplayType, ByVal recent As Integer, ByVal featuredType As FeaturedDisplayType, ByVal userid As Integer, ByVal CheckPermission As Boolean, ByVal CreatedByUserID As Integer, ByVal BeginDate As Date, ByVal EndDate As Date, ByVal BeginNum As Integer, ByVal EndNum As Integer) As List(Of DNNArticleInfo)
        ' Same argument packing as the GetTopArticlesBySQL overload, then pages through the
        ' SearchCondition overload with explicit bounds.
        Dim sc As New SearchCondition

        sc.SearchKey = ""
        sc.portalid = portalid
        sc.modules = Modules
        If Categories <> "" Then sc.categories.Add(Categories)
        sc.activeType = DType

        sc.ApprovedType = ApprovedType
        sc.recent = recent
        sc.featuredType = featuredType
        sc.CreatedByUserID = CreatedByUserID
        sc.BeginDate = BeginDate
        sc.EndDate = EndDate
        Return GetPageArticlesBySQL(sc, strOrder, topnumber, userid, CheckPermission, BeginNum, EndNum)

    End Function
    ''' <summary>
    ''' Builds the text of a "select [top n] cc.itemid" query over the article view, joined to the
    ''' permission subquery. The result is SQL text, not data. No ORDER BY is added, so TOP keeps
    ''' whichever rows the server returns first.
    ''' </summary>
    Private Function GetIDByOrder(ByVal portalid As Integer, ByVal Modules As String, ByVal Categories As String, ByVal topnumber As Integer, ByVal DType As DisplayType, ByVal ApprovedType As ApprovedDisplayType, ByVal recent As Integer, ByVal featuredType As FeaturedDisplayType, ByVal userid As Integer, ByVal CheckPermission As Boolean, ByVal CreatedByUserID As Integer, ByVal BeginDate As Date, ByVal EndDate As Date) As String
        Dim newcondition As String = GetCondition(portalid, Modules, Categories, DType, ApprovedType, recent, featuredType, CreatedByUserID, BeginDate, EndDate)
        Dim tableStr As New System.Text.StringBuilder

        If topnumber > 0 Then
            tableStr.Append("  select top " & topnumber.ToString)
        Else
            tableStr.Append("  select ")
        End If
        tableStr.Append(" cc.itemid ")
        tableStr.Append(" from {databaseOwner}{objectQualifier}vw_ralrora_dnnarticle as cc ")
        tableStr.Append(" inner Join ")
        tableStr.Append(" (")
        ' userid is turned into text because GetMyViewTableNew takes it as a string and splices it
        ' into the user join.
        tableStr.Append(Me.GetMyViewTableNew(CheckPermission, newcondition, userid.ToString))
        tableStr.Append(" ) as MyViewTable on MyViewTable.itemid=cc.itemid ")
        Return tableStr.ToString
    End Function

    ''' <summary>
    ''' Get article count
    ''' </summary>
    ''' <param name="portalid"></param>
    ''' <param name="Modules"></param>
    ''' <param name="Categories"></param>
    ''' <param name="DType"></param>
    ''' <param name="ApprovedType"></param>
    ''' <param name="recent"></param>
    ''' <param name="featuredType"></param>
    ''' <param name="userid"></param>
    ''' <param name="CheckPermission"></param>
    ''' <param name="CreatedByUserID"></param>
    ''' <returns>article count</returns>
    ''' <remarks></remarks>
    Public Function GetCountBySQL(ByVal portalid As Integer, ByVal Modules As String, ByVal Categories As String, ByVal DType As DisplayType, ByVal ApprovedType As ApprovedDisplayType, ByVal recent As Integer, ByVal featuredType As FeaturedDisplayType, ByVal userid As Integer, ByVal CheckPermission As Boolean, ByVal CreatedByUserID As Integer, ByVal BeginDate As Date, ByVal EndDate As Date) As Integer
        ' Packs the arguments into a SearchCondition and counts through the condition overload.
        Dim sc As New SearchCondition

        sc.SearchKey = ""
        sc.portalid = portalid
        sc.modules = Modules
        If Categories <> "" Then sc.categories.Add(Categories)
        sc.activeType = DType

        sc.ApprovedType = ApprovedType
        sc.recent = recent
        sc.featuredType = featuredType
        sc.CreatedByUserID = CreatedByUserID
        sc.BeginDate = BeginDate
        sc.EndDate = EndDate

        Return GetCountBySQL(sc, userid, CheckPermission)
    End Function

    ''' <summary>
    ''' Get article count
    ''' </summary>
    ''' <param name="condition"></param>
    ''' <param name="userid"></param>
    ''' <param name="CheckPermission"></param>
    ''' <returns>article count</returns>
    ''' <remarks></remarks>
    Public Function GetCountBySQL(ByVal condition As SearchCondition, ByVal userid As Integer, ByVal CheckPermission As Boolean) As Integer
        ' Counts distinct permitted articles. GetMyViewTableNew groups by itemid, so the outer
        ' count(*) sees one row per article even when the role joins repeat rows. Returns
        ' Null.NullInteger if the reader yields no row.
        Dim newcondition As String = GetCondition(condition)
        Dim strsql As New System.Text.StringBuilder
        strsql.Append("   Select count(*) from ")
        strsql.Append("( " & GetMyViewTableNew(CheckPermission, newcondition, userid.ToString) & ") as x")
        Dim sql As String = strsql.ToString
        Dim dr As IDataReader
        ' The count text contains the same date placeholders as the list queries, so the same
        ' defaults and parameters apply.
        If Not Null.IsNull(condition.BeginDate) Or Not Null.IsNull(condition.EndDate) Then
            If Null.IsNull(condition.BeginDate) Then condition.BeginDate = New Date(1800, 1, 1)
            If Null.IsNull(condition.EndDate) Then condition.EndDate = New Date(3500, 1, 1)
            dr = DataProvider.Instance().GetDNNArticlesBySQL(sql.ToString(), condition.BeginDate, condition.EndDate)
        Else
            dr = DataProvider.Instance().GetDNNArticlesBySQL(sql.ToString())
        End If

        Dim count As Integer = Null.NullInteger
        If dr.Read() Then
            count = CInt(dr(0))
        End If
        dr.Close()

        Return count
    End Function

    ''' <summary>
    ''' Get condition
    ''' </summary>
    ''' <param name="portalid"></param>
    ''' <param name="Modules"></param>
    ''' <param name="Categories"></param>
    ''' <param name="DType"></param>
    ''' <param name="ApprovedType"></param>
    ''' <param name="recent"></param>
    ''' <param name="featuredType"></param>
    ''' <param name="CreatedByUserID"></param>
    ''' <returns>new condition</returns>
    ''' <remarks></remarks>
    Public Function GetCondition(ByVal portalid As Integer, ByVal Modules As String, ByVal Categories As String, ByVal DType As DisplayType, ByVal ApprovedType As ApprovedDisplayType, ByVal recent As Integer, ByVal featuredType As FeaturedDisplayType, ByVal CreatedByUserID As Integer, ByVal BeginDate As Date, ByVal EndDate As Date) As String
        ' Public entry that builds a SearchCondition from loose arguments and returns only the
        ' predicate text from the private overload.
        Dim sc As New SearchCondition

        sc.SearchKey = ""
        sc.portalid = portalid
        sc.modules = Modules
        If Categories <> "" Then sc.categories.Add(Categories)
        sc.activeType = DType

        sc.ApprovedType = ApprovedType
        sc.recent = recent
        sc.featuredType = featuredType
        sc.CreatedByUserID = CreatedByUserID
        sc.BeginDate = BeginDate
        sc.EndDate = EndDate

        Return GetCondition(sc)

    End Function
    ''' <summary>
    ''' Get new condition by old Condition
    ''' </summary>
    ''' <param name="condition"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetCondition(ByVal condition As SearchCondition) As String
        ' Turns a SearchCondition into predicate text that follows a WHERE keyword. It starts with
        ' " 1=1 " so that every later clause can begin with "and". Clauses refer to dd.itemid, the
        ' permission view's alias; GetMyResultTable rewrites these to cc. when it leaves that view
        ' out. The method also changes the passed condition: it moves CreatedByUserID into
        ' CreatedByUsers.
        Dim newcondition As New System.Text.StringBuilder
        newcondition.Append(" 1=1 ")

        ' Scope is chosen in priority order: categories if any, otherwise explicit module ids,
        ' otherwise every module ModuleSelectorController lists for the portal. Module ids are
        ' used only if the string is non-empty and contains no "-1" anywhere. For example, "5,-1"
        ' counts as all portal modules.
        If condition.categories.Count > 0 Then
            ' Each categories entry is a comma-separated list that becomes its own AND group, with
            ' ids ORed inside it. Example: entries "3,7" and "9" require membership in category 3
            ' or 7, and also in category 9.
            For Each strid As String In condition.categories
                ' RemoveEmptyEntries drops stray commas. An entry such as "," yields no ids and
                ' adds no clause.
                Dim ids() As String = strid.Split(",".ToCharArray, System.StringSplitOptions.RemoveEmptyEntries)
                For i As Integer = 0 To ids.Length - 1
                    Dim id As String = ids(i)
                    If i = 0 Then
                        newcondition.Append(" and ( ")
                        newcondition.Append("dd.itemid in ")
                        newcondition.Append("(select ArticleID from {objectQualifier}RALRORA_DNNArticleAssignedCategories where ")
                    End If
                    ' ToSqlInteger lets only integer text into the statement. Text such as "abc"
                    ' raises FormatException, and building the whole query fails.
                    newcondition.Append("CategoryID=" & ToSqlInteger(id) & " ")
                    If i < ids.Length - 1 Then
                        newcondition.Append(" or ")
                    Else
                        newcondition.Append(" )) ")
                    End If
                Next
            Next
        ElseIf condition.modules <> "" AndAlso condition.modules.IndexOf("-1") < 0 Then
            ' Example: modules "4,12" give " and ( ModuleID=4  or ModuleID=12  ) ".
            Dim ids() As String = condition.modules.Split(",".ToCharArray, System.StringSplitOptions.RemoveEmptyEntries)
            For i As Integer = 0 To ids.Length - 1
                Dim id As String = ids(i)
                If i = 0 Then
                    newcondition.Append(" and ( ")
                End If
                newcondition.Append("ModuleID=" & ToSqlInteger(id) & " ")
                If i < ids.Length - 1 Then
                    newcondition.Append(" or ")
                Else
                    newcondition.Append(" ) ")
                End If
            Next

        Else
            ' With no categories and no usable module list, every module the selector returns for
            ' condition.portalid is allowed. If it returns none, no module clause is added at all.
            Dim objMod As New ModuleSelectorController
            Dim m As ArrayList = objMod.GetModules(condition.portalid)
            For i As Integer = 0 To m.Count - 1
                Dim MM As ModuleNameID = CType(m(i), ModuleNameID)
                If i = 0 Then newcondition.Append(" and ( ")
                newcondition.Append("ModuleID=" & MM.ModuleID.ToString & " ")
                If i < m.Count - 1 Then
                    newcondition.Append(" or ")
                Else
                    newcondition.Append(" ) ")
                End If
            Next
        End If

        ' Excluded categories remove any article assigned to at least one of them. This applies on
        ' top of whichever scope was chosen above.
        If condition.ExcludeCategories.Count > 0 Then
            newcondition.Append(" and not ( ")
            newcondition.Append("dd.itemid in ")
            newcondition.Append("(select ArticleID from {objectQualifier}RALRORA_DNNArticleAssignedCategories where ")
            For j As Integer = 0 To condition.ExcludeCategories.Count - 1
                newcondition.Append("CategoryID=" & ToSqlInteger(condition.ExcludeCategories(j).ToString) & " ")
                If j < condition.ExcludeCategories.Count - 1 Then
                    newcondition.Append(" or ")
                Else
                    newcondition.Append(" )) ")
                End If
            Next
        End If

        'tags
        If condition.Tags.Count > 0 Then
            ' Tag ids are ORed, so an article needs any one of them. The counter places " or "
            ' between ids but not after the last one.
            newcondition.Append(" and ( ")
            newcondition.Append("dd.itemid in ")
            newcondition.Append("(select ArticleID from {objectQualifier}RALRORA_DNNArticleTagInArticle where ")
            Dim i As Integer = 0
            For Each tagid As String In condition.Tags
                newcondition.Append("tagid=" & ToSqlInteger(tagid) & " ")
                If i < condition.Tags.Count - 1 Then newcondition.Append(" or ")
                i += 1
            Next
            newcondition.Append(" )) ")
        End If

        ' DisplayType.All adds nothing. The other values compare PublishDate and ExpireDate with
        ' the server's GetDate(). In ActivedOnly and NoExpired a null ExpireDate counts as not
        ' expired, and in ActivedOnly a null PublishDate counts as already published.
        Select Case condition.activeType
            Case DisplayType.ActivedOnly
                newcondition.Append(" and (ExpireDate > GetDate() or ExpireDate is null) and (PublishDate < GetDate() or PublishDate is null) ")
            Case DisplayType.All
            Case DisplayType.ExpiredOnly
                newcondition.Append("  and ExpireDate < GetDate() ")
            Case DisplayType.NoPublishedYet
                newcondition.Append(" and PublishDate > GetDate() ")
            Case DisplayType.NoExpired
                newcondition.Append(" and  (ExpireDate > GetDate() or ExpireDate is null) ")
        End Select

        ' NotApprovedOnly treats a NULL IsApproved the same as 0.
        Select Case condition.ApprovedType
            Case ApprovedDisplayType.All
            Case ApprovedDisplayType.ApprovedOnly
                newcondition.Append("  and  IsApproved=1 ")
            Case ApprovedDisplayType.NotApprovedOnly
                newcondition.Append("  and ( IsApproved=0 or IsApproved is NULL) ")
        End Select

        ' NotFeaturedOnly likewise treats a NULL featured flag as not featured.
        Select Case condition.featuredType
            Case FeaturedDisplayType.All
            Case FeaturedDisplayType.FeatruedOnly
                newcondition.Append("  and  featured=1 ")
            Case FeaturedDisplayType.NotFeaturedOnly
                newcondition.Append("  and  (featured=0 or featured is NULL) ")
        End Select

        ' recent counts whole calendar days with datediff. For example, 7 keeps articles published
        ' up to 7 days ago. A future PublishDate gives a negative difference and also passes.
        If condition.recent > 0 Then
            newcondition.Append("  and  datediff(day,PublishDate,getdate())<=" & condition.recent.ToString & " ")
        End If

        ' Moves the single CreatedByUserID into the CreatedByUsers list and clears it. A second
        ' GetCondition call on the same object therefore does not add the id twice; the list keeps
        ' it for that call.
        If Not Null.IsNull(condition.CreatedByUserID) Then
            condition.CreatedByUsers.Add(condition.CreatedByUserID)
            condition.CreatedByUserID = Null.NullInteger
        End If
        If condition.CreatedByUsers.Count > 0 Then
            newcondition.Append("  and ( ")
            ' i starts at 1 and stops increasing at the last id, so " or " only falls between
            ' entries. Example: users 2 and 5 give " and (   createdbyuser=2  or   createdbyuser=5
            ' ) ".
            Dim i As Integer = 1
            For Each uId As Integer In condition.CreatedByUsers
                newcondition.Append("  createdbyuser=" & uId.ToString & " ")
                If i < condition.CreatedByUsers.Count Then
                    newcondition.Append(" or ")
                    i += 1
                End If
            Next
            newcondition.Append(" ) ")
        End If

        ' Same OR-list shape as the creator filter, applied to related entry ids.
        If condition.RelatedEntryIDs.Count > 0 Then
            newcondition.Append("  and ( ")
            Dim i As Integer = 1
            For Each relatedentryid As Integer In condition.RelatedEntryIDs
                newcondition.Append("  relatedentryid=" & relatedentryid.ToString & " ")
                If i < condition.RelatedEntryIDs.Count Then
                    newcondition.Append(" or ")
                    i += 1
                End If
            Next
            newcondition.Append(" ) ")
        End If

        ' Keeps only articles listed as related to RelatedArticleID in the relation table.
        If Not Null.IsNull(condition.RelatedArticleID) Then
            newcondition.Append("  and ( dd.itemid in ( select rl.rarticleid from {objectQualifier}RALRORA_DNNArticleRelate as rl where rl.ArticleId=" & condition.RelatedArticleID.ToString & "  )) ")
        End If

        ' Only the placeholders are written here. Every caller that runs this text supplies
        ' @BeginDate and @EndDate under the same test.
        If (Not Null.IsNull(condition.BeginDate)) Or (Not Null.IsNull(condition.EndDate)) Then
            newcondition.Append("  and  publishdate between @BeginDate  and @EndDate ")
        End If

        ' Quotes, hyphens and percent signs are removed before the key goes inside the LIKE
        ' literals. Example: "O'Neil 50%" becomes "ONeil 50". A key that ends up empty adds no
        ' text filter.
        Dim SearchKeystr As String = condition.SearchKey.Replace("'", "").Replace("-", "").Replace("%", "")
        If SearchKeystr <> "" Then
            ' Local "default" searches only the main article fields. An empty Local also matches
            ' any translation row. Any other value matches translation rows of that language, with
            ' its quotes doubled for the literal.
            If condition.Local = "default" Then
                newcondition.Append("  and (  title like N'%" & SearchKeystr & "%' or dd.description like  N'%" & SearchKeystr & "%' or content like N'%" & SearchKeystr & "%' or tags like  N'%" & SearchKeystr & "%'   ) ")
            ElseIf condition.Local = "" Then
                newcondition.Append("  and ( ( title like N'%" & SearchKeystr & "%' or dd.description like  N'%" & SearchKeystr & "%' or content like N'%" & SearchKeystr & "%' or tags like  N'%" & SearchKeystr & "%'   ) or dd.itemid in (select ff.articleid from {databaseOwner}{objectQualifier}RALRORA_DNNArticleLanguage as ff where  ff.title like N'%" & SearchKeystr & "%' or ff.description like  N'%" & SearchKeystr & "%' or ff.content like N'%" & SearchKeystr & "%' or ff.tags like  N'%" & SearchKeystr & "%' )) ")
            Else
                newcondition.Append("  and ( ( title like N'%" & SearchKeystr & "%' or dd.description like  N'%" & SearchKeystr & "%' or content like N'%" & SearchKeystr & "%' or tags like  N'%" & SearchKeystr & "%'   ) or dd.itemid in (select ff.articleid from {databaseOwner}{objectQualifier}RALRORA_DNNArticleLanguage as ff where ff.Language='" & condition.Local.Replace("'", "''") & "' and " _
                                    & "ff.title like N'%" & SearchKeystr & "%' or ff.description like  N'%" & SearchKeystr & "%' or ff.content like N'%" & SearchKeystr & "%' or ff.tags like  N'%" & SearchKeystr & "%' )) ")
            End If
        End If

        Return newcondition.ToString
    End Function

    ''' <summary>
    ''' Normalises an id to invariant integer text; for example, " 12 " becomes "12". Non-numeric or
    ''' out-of-range text raises FormatException or OverflowException instead of reaching the SQL.
    ''' </summary>
    Private Shared Function ToSqlInteger(ByVal id As String) As String
        Return Integer.Parse(id.Trim(), System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Returns subquery text that yields one itemid per article passing Condition. When
    ''' CheckPermission is set, the article must also pass the role check for userid. Callers wrap
    ''' the text in parentheses and join or count on itemid.
    ''' </summary>
    Public Function GetMyViewTableNew(ByVal CheckPermission As Boolean, ByVal Condition As String, ByVal userid As String) As String
        Dim tableStr As New System.Text.StringBuilder

        tableStr.Append(" Select dd.itemid ")
        tableStr.Append(" from {objectQualifier}vw_RALRORA_DNNArticlePermission as dd")
        If CheckPermission Then
            ' Left joins keep articles for a userid that matches no user; a, b and c are then
            ' NULL, so only the "All Users" and no-roles tests can succeed.
            tableStr.Append(" left outer join {objectQualifier}users as a on a.userid=" & userid)
            tableStr.Append(" left outer join {objectQualifier}userroles  b on b.userid=a.userid")
            tableStr.Append(" left outer join {objectQualifier}roles c on b.roleid=c.roleid ")
        End If
        tableStr.Append(" where")
        tableStr.Append(Condition)
        If CheckPermission Then
            tableStr.Append(" and( ")
            ' Access is granted in any of these cases: the article has no roles and its category
            ' has none or includes "All Users"; the article roles include "All Users"; the user is
            ' a superuser; or one of the user's role names is in the category or article role
            ' list. Prefixing ';' lets the first name in a list match the ';name;' pattern. A name
            ' matches only when a ';' follows it in the stored list.
            tableStr.Append("  (dd.ViewRoles is null and (dd.CategoryViewRoles is null or CHARINDEX(';All Users;',';'+dd.CategoryViewRoles)>0)) ")
            tableStr.Append("  or CHARINDEX(';All Users;',';'+dd.ViewRoles)>0 or ")
            tableStr.Append(" (a.issuperuser=1 or")
            tableStr.Append(" CHARINDEX(';'+c.rolename+';',';'+dd.CategoryViewRoles)>0 ")
            tableStr.Append("  or CHARINDEX(';'+c.rolename+';',';'+dd.ViewRoles)>0 ")
            tableStr.Append(" )  ) ")
        End If
        ' Grouping removes the duplicate rows created when a user holds several roles.
        tableStr.Append(" group by dd.itemid ")

        Return tableStr.ToString
    End Function

    'for rownumber
    Public Function GetRowNumberTable(ByVal CheckPermission As Boolean, ByVal Condition As String, ByVal userid As Integer, ByVal vieworder As String, ByVal topnumber As Integer) As String
        ' Builds the same permission-filtered subquery as GetMyViewTableNew, and also numbers its
        ' rows with ROW_NUMBER over vieworder, optionally keeping only the first topnumber.
        ' Everything is wrapped as derived table "c" so the caller can append "where rowNum
        ' between ...".
        Dim tableStr As New System.Text.StringBuilder

        tableStr.Append(" Select * from ( ")
        tableStr.Append(" Select ")
        ' Only -1 (Null.NullInteger) skips TOP. Any other value is emitted as written, including
        ' 0.
        If Not Null.IsNull(topnumber) Then
            tableStr.Append(" top " & topnumber.ToString)
        End If

        tableStr.Append(" dd.itemid ")
        tableStr.Append(" ,ROW_NUMBER() Over(")
        tableStr.Append(" order by " & vieworder)
        tableStr.Append(" ) as rowNum ")
        tableStr.Append(" from {objectQualifier}vw_RALRORA_DNNArticlePermission as dd")
        If CheckPermission Then
            tableStr.Append(" left outer join {objectQualifier}users as a on a.userid=" & userid.ToString)
            tableStr.Append(" left outer join {objectQualifier}userroles  b on b.userid=a.userid")
            tableStr.Append(" left outer join {objectQualifier}roles c on b.roleid=c.roleid ")
        End If
        tableStr.Append(" where ")
        tableStr.Append(Condition)
        If CheckPermission Then
            tableStr.Append(" and( ")
            tableStr.Append("  (dd.ViewRoles is null and (dd.CategoryViewRoles is null or CHARINDEX(';All Users;',';'+dd.CategoryViewRoles)>0)) ")
            tableStr.Append("  or CHARINDEX(';All Users;',';'+dd.ViewRoles)>0 or ")
            tableStr.Append(" (a.issuperuser=1 or ")
            tableStr.Append(" CHARINDEX(';'+c.rolename+';',';'+dd.CategoryViewRoles)>0 ")
            tableStr.Append("  or CHARINDEX(';'+c.rolename+';',';'+dd.ViewRoles)>0 ")
            tableStr.Append(" )  ) ")
        End If
        ' On grouped rows, ROW_NUMBER's ORDER BY may use only grouped columns, so the order
        ' columns are added to GROUP BY with direction words removed. Example: "PublishDate DESC,
        ' ViewOrder" becomes "publishdate , vieworder".
        Dim oStr As String = vieworder.ToLower(System.Globalization.CultureInfo.GetCultureInfo("en-us")).Replace("desc", "").Replace("asc", "")
        tableStr.Append(" group by dd.itemid, " & oStr)
        tableStr.Append(") as c")


        Return tableStr.ToString
    End Function

    ''' <summary>
    ''' Builds everything after "select": the article view cc plus its filter. With CheckPermission
    ''' set or categories present, filtering happens inside the permission subquery, joined on
    ''' itemid. Otherwise the same condition text is applied to cc directly.
    ''' </summary>
    Private Function GetMyResultTable(ByVal condition As SearchCondition, ByVal userid As Integer, ByVal CheckPermission As Boolean) As String
        Dim newcondition As String = GetCondition(condition)

        Dim tableStr As New System.Text.StringBuilder
        tableStr.Append(" cc.* " & vbCrLf)
        tableStr.Append(" from {databaseOwner}{objectQualifier}vw_ralrora_dnnarticle as cc ")
        If CheckPermission Or condition.categories.Count > 0 Then
            tableStr.Append(" inner Join")
            tableStr.Append(" (")
            tableStr.Append(Me.GetMyViewTableNew(CheckPermission, newcondition, userid.ToString))
            tableStr.Append(" ) as MyViewTable on MyViewTable.itemid=cc.itemid ")
        Else
            ' The rewrite lets clauses such as "dd.itemid in (...)" and "dd.description like" run
            ' against cc when the permission view is absent.
            newcondition = newcondition.Replace("dd.", "cc.")
            tableStr.Append(" where ")
            tableStr.Append(newcondition)
        End If
        Return tableStr.ToString
    End Function


#Region "obsolete functions"
    ''' <summary>
    ''' Boolean form kept for older callers. True maps to ApprovedOnly or FeatruedOnly and false
    ''' maps to All, then the enum overload runs.
    ''' </summary>
    <Obsolete("This function has been replaced by GetCountBySQL(ByVal portalid As Integer, ByVal Modules As String, ByVal Categories As String, ByVal DType As DisplayType,byVal ApprovedType As ApprovedDisplayType, ByVal recent As Integer, ByVal featuredType As FeaturedDisplayType, ByVal userid As Integer, ByVal CheckPermission As Boolean, ByVal CreatedByUserID As Integer, ByVal BeginDate As Date, byval EndDate As Date) As Integer")> _
    Public Function GetCountBySQL(ByVal portalid As Integer, ByVal Modules As String, ByVal Categories As String, ByVal DType As DisplayType, ByVal ApprovedOnly As Boolean, ByVal recent As Integer, ByVal featuredonly As Boolean, ByVal userid As Integer, ByVal CheckPermission As Boolean, ByVal CreatedByUserID As Integer, ByVal BeginDate As Date, ByVal EndDate As Date) As Integer

        Dim ApprovedType As ApprovedDisplayType

        If ApprovedOnly Then
            ApprovedType = ApprovedDisplayType.ApprovedOnly
        Else
            ApprovedType = ApprovedDisplayType.All
        End If

        Dim featuredType As FeaturedDisplayType

        If featuredonly Then
            featuredType = FeaturedDisplayType.FeatruedOnly
        Else
            featuredType = FeaturedDisplayType.All
        End If


        Return GetCountBySQL(portalid, Modules, Categories, DType, ApprovedType, recent, featuredType, userid, CheckPermission, CreatedByUserID, BeginDate, EndDate)

    End Function
    ''' <summary>
    ''' Same boolean-to-enum mapping as the obsolete count overload, forwarding to the enum
    ''' GetTopArticlesBySQL.
    ''' </summary>
    <Obsolete("This function has been replaced by GetTopArticlesBySQL(ByVal portalid As Integer, ByVal Modules As String, ByVal Categories As String, ByVal DType As DisplayType,byVal ApprovedType As ApprovedDisplayType, ByVal recent As Integer, ByVal featuredType As FeaturedDisplayType, ByVal userid As Integer, ByVal CheckPermission As Boolean, ByVal CreatedByUserID As Integer, ByVal BeginDate As Date, byval EndDate As Date) As List(Of DNNArticleInfo)")> _
    Public Function GetTopArticlesBySQL(ByVal portalid As Integer, ByVal Modules As String, ByVal Categories As String, ByVal strOrder As String, ByVal topnumber As Integer, ByVal DType As DisplayType, ByVal ApprovedOnly As Boolean, ByVal recent As Integer, ByVal featuredonly As Boolean, ByVal userid As Integer, ByVal CheckPermission As Boolean, ByVal CreatedByUserID As Integer, ByVal BeginDate As Date, ByVal EndDate As Date) As List(Of DNNArticleInfo)

        Dim ApprovedType As ApprovedDisplayType

        If ApprovedOnly Then
            ApprovedType = ApprovedDisplayType.ApprovedOnly
        Else
            ApprovedType = ApprovedDisplayType.All
        End If

        Dim featuredType As FeaturedDisplayType

        If featuredonly Then
            featuredType = FeaturedDisplayType.FeatruedOnly
        Else
            featuredType = FeaturedDisplayType.All
        End If

        Return GetTopArticlesBySQL(portalid, Modules, Categories, strOrder, topnumber, DType, ApprovedType, recent, featuredType, userid, CheckPermission, CreatedByUserID, BeginDate, EndDate)

    End Function
    ''' <summary>
    ''' Same mapping again, forwarding to the enum GetPageArticlesBySQL with the caller's row
    ''' bounds.
    ''' </summary>
    <Obsolete("This function has been replaced by GetPageArticlesBySQL(ByVal portalid As Integer, ByVal Modules As String, ByVal Categories As String, ByVal DType As DisplayType,byVal ApprovedType As ApprovedDisplayType, ByVal recent As Integer, ByVal featuredType As FeaturedDisplayType, ByVal userid As Integer, ByVal CheckPermission As Boolean, ByVal CreatedByUserID As Integer, ByVal BeginDate As Date, byval EndDate As Date ByVal BeginNum As Integer, ByVal EndNum As Integer) As List(Of DNNArticleInfo)")> _
    Public Function GetPageArticlesBySQL(ByVal portalid As Integer, ByVal Modules As String, ByVal Categories As String, ByVal strOrder As String, ByVal topnumber As Integer, ByVal DType As DisplayType, ByVal ApprovedOnly As Boolean, ByVal recent As Integer, ByVal featuredonly As Boolean, ByVal userid As Integer, ByVal CheckPermission As Boolean, ByVal CreatedByUserID As Integer, ByVal BeginDate As Date, ByVal EndDate As Date, ByVal BeginNum As Integer, ByVal EndNum As Integer) As List(Of DNNArticleInfo)

        Dim ApprovedType As ApprovedDisplayType

        If ApprovedOnly Then
            ApprovedType = ApprovedDisplayType.ApprovedOnly
        Else
            ApprovedType = ApprovedDisplayType.All
        End If

        Dim featuredType As FeaturedDisplayType

        If featuredonly Then
            featuredType = FeaturedDisplayType.FeatruedOnly
        Else
            featuredType = FeaturedDisplayType.All
        End If

        Return GetPageArticlesBySQL(portalid, Modules, Categories, strOrder, topnumber, DType, ApprovedType, recent, featuredType, userid, CheckPermission, CreatedByUserID, BeginDate, EndDate, BeginNum, EndNum)

    End Function
    ''' <summary>
    ''' Old function
    ''' </summary>
    ''' <param name="ModuleId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Obsolete("This function has been replaced by GetTopArticlesBySQL(ByVal portalid As Integer, ByVal Modules As String, ByVal Categories As String, ByVal DType As DisplayType,byVal ApprovedType As ApprovedDisplayType, ByVal recent As Integer, ByVal featuredType As FeaturedDisplayType, ByVal userid As Integer, ByVal CheckPermission As Boolean, ByVal CreatedByUserID As Integer, ByVal BeginDate As Date, byval EndDate As Date) As List(Of DNNArticleInfo)")> _
    Public Function GetDNNArticles(ByVal ModuleId As Integer) As List(Of DNNArticleInfo)
        ' Returns up to 500 active, approved articles of one module in the default order, with no
        ' permission check. The module id is passed as text, so -1 would fall back to all portal
        ' modules.
        Return GetTopArticlesBySQL(-1, ModuleId.ToString, "", "", 500, DisplayType.ActivedOnly, ApprovedDisplayType.ApprovedOnly, -1, FeaturedDisplayType.All, -1, False, -1, Null.NullDate, Null.NullDate)
    End Function
    ''' <summary>
    ''' Old function
    ''' </summary>
    ''' <param name="ModuleId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Obsolete("This function has been replaced by GetTopArticlesBySQL(ByVal portalid As Integer, ByVal Modules As String, ByVal Categories As String, ByVal DType As DisplayType,byVal ApprovedType As ApprovedDisplayType, ByVal recent As Integer, ByVal featuredType As FeaturedDisplayType, ByVal userid As Integer, ByVal CheckPermission As Boolean, ByVal CreatedByUserID As Integer, ByVal BeginDate As Date, byval EndDate As Date) As List(Of DNNArticleInfo)")> _
    Public Function GetDNNArticles(ByVal ModuleId As Integer, ByVal strOrder As String, ByVal bALL As Boolean) As List(Of DNNArticleInfo)
        ' The default order here is newest PublishDate first. bALL includes expired and
        ' unpublished articles instead of only active ones. Results are still approved-only and
        ' capped at 500.
        If strOrder = "" Then strOrder = " publishdate DESC "
        Dim ds As DisplayType
        If bALL Then
            ds = DisplayType.All
        Else
            ds = DisplayType.ActivedOnly
        End If
        Return GetTopArticlesBySQL(-1, ModuleId.ToString, "", strOrder, 500, ds, ApprovedDisplayType.ApprovedOnly, -1, FeaturedDisplayType.All, -1, False, -1, Null.NullDate, Null.NullDate)
    End Function
    <Obsolete("This function has been replaced by GetTopArticlesBySQL(ByVal portalid As Integer, ByVal Modules As String, ByVal Categories As String, ByVal DType As DisplayType,byVal ApprovedType As ApprovedDisplayType, ByVal recent As Integer, ByVal featuredType As FeaturedDisplayType, ByVal userid As Integer, ByVal CheckPermission As Boolean, ByVal CreatedByUserID As Integer, ByVal BeginDate As Date, byval EndDate As Date) As List(Of DNNArticleInfo)")> _
    Public Function GetApprovedDNNArticlesByCategoryID(ByVal Categoryid As String, ByVal approved As Boolean, ByVal strOrder As String, ByVal topnumber As Integer, ByVal bALL As Boolean, ByVal recent As Integer, ByVal featuredonly As Boolean, ByVal IsPermission As Boolean, ByVal UserID As Integer) As List(Of DNNArticleInfo)
        ' Maps the three booleans onto the display, featured and approval enums before delegating.
        Dim ds As DisplayType
        If bALL Then
            ds = DisplayType.All
        Else
            ds = DisplayType.ActivedOnly
        End If
        Dim featuredType As FeaturedDisplayType
        If featuredonly Then
            featuredType = FeaturedDisplayType.FeatruedOnly
        Else
            featuredType = FeaturedDisplayType.All
        End If
        Dim approvedType As ApprovedDisplayType
        If approved Then
            approvedType = ApprovedDisplayType.ApprovedOnly
        Else
            approvedType = ApprovedDisplayType.All
        End If
        ' Passes "-1" as the module list, so GetCondition filters by Categoryid when one is given.
        ' With an empty Categoryid, the scope falls back to the selector's modules for portal
        ' Null.NullInteger.
        Return GetTopArticlesBySQL(Null.NullInteger, Null.NullInteger.ToString, Categoryid, strOrder, topnumber, ds, approvedType, recent, featuredType, UserID, IsPermission, Null.NullInteger, Null.NullDate, Null.NullDate)
    End Function
#End Region


    ''' <summary>
    ''' Feeds the platform search index with the module's newest SearchIndexNumber articles by
    ''' creation date (500 when the setting is empty). Every display, approval and featured state is
    ''' included and no permission check is made. Each article yields one SearchItemInfo, plus one
    ''' more for each of its translations.
    ''' </summary>
    Public Function GetSearchItems(ByVal ModInfo As Entities.Modules.ModuleInfo) As Search.SearchItemInfoCollection Implements Entities.Modules.ISearchable.GetSearchItems

        Dim SearchItemCollection As New SearchItemInfoCollection
        Dim objModules As New Entities.Modules.ModuleController
        Dim Settings As Hashtable = objModules.GetModuleSettings(ModInfo.ModuleID)
        Dim SearchDNNArticleNumber As Integer = 500

        ' CInt raises an exception for non-numeric setting text, which stops indexing for this
        ' module. Values above 20001 are trimmed by GetPageArticlesBySQL's span cap to 20001 rows.
        If CStr(Settings("SearchIndexNumber")) <> "" Then

            SearchDNNArticleNumber = CInt(Settings("SearchIndexNumber"))

        End If

        ' topnumber -1 means no TOP inside the row numbering, so the window
        ' 1..SearchDNNArticleNumber covers the whole module.
        Dim DNNArticles As List(Of DNNArticleInfo) = Me.GetPageArticlesBySQL(-1, ModInfo.ModuleID.ToString, "", "CreatedDate desc", -1, DisplayType.All, ApprovedDisplayType.All, -1, FeaturedDisplayType.All, -1, False, -1, Null.NullDate, Null.NullDate, 1, SearchDNNArticleNumber)

        Dim xmlContent As String
        Dim dnnarticleController As DNNArticleLanguageController
        Dim languages As List(Of DNNArticleLanguageInfo)
        Dim SearchItem As SearchItemInfo

        For Each DNNArticle As DNNArticleInfo In DNNArticles

            ' The indexed body joins title, description, tags and content, HTML-decodes them, then
            ' strips markup with HtmlUtils.Clean.
            xmlContent = HtmlUtils.Clean(HttpUtility.HtmlDecode(DNNArticle.Title & " " & DNNArticle.Description & " " & DNNArticle.Tags & " " & DNNArticle.Content), False)

            ' The summary is the cleaned description, cut to 100 characters with "..." appended
            ' when it is shortened.
            Dim strsummary As String = HtmlUtils.Shorten(HtmlUtils.Clean(HttpUtility.HtmlDecode(DNNArticle.Description), False), 100, "...")

            ' The search key is the ItemId, and the link parameters carry smid and ArticleId, so a
            ' hit opens this article in this module.
            SearchItem = New SearchItemInfo(ModInfo.ModuleTitle & " - " & DNNArticle.Title, strsummary, DNNArticle.CreatedByUser, DNNArticle.UpdateDate, ModInfo.ModuleID, _
                                DNNArticle.ItemId.ToString, xmlContent, "smid=" & ModInfo.ModuleID.ToString & "&ArticleId=" & DNNArticle.ItemId.ToString)


            SearchItemCollection.Add(SearchItem)
            dnnarticleController = New DNNArticleLanguageController
            ' Each translation becomes its own entry keyed "itemid-language", for example
            ' "42-fr-FR". This keeps keys distinct from the base entry while the link still opens
            ' article 42.
            languages = dnnarticleController.GetDNNArticleLanguages(DNNArticle.ItemId)
            Dim language As DNNArticleLanguageInfo
            For Each language In languages

                xmlContent = HtmlUtils.Clean(HttpUtility.HtmlDecode(language.Title & " " & language.Description & " " & language.Tags & " " & language.Content), False)

                Dim languagestrsummary As String = HtmlUtils.Shorten(HtmlUtils.Clean(HttpUtility.HtmlDecode(language.Description), False), 100, "...")
                Dim SearchItem1 As New SearchItemInfo(ModInfo.ModuleTitle & " - " & language.Title, languagestrsummary, language.CreatedByUser, language.CreatedDate, ModInfo.ModuleID, _
                              DNNArticle.ItemId.ToString & "-" & language.Language, xmlContent, "smid=" & ModInfo.ModuleID.ToString & "&ArticleId=" & DNNArticle.ItemId.ToString)
                SearchItemCollection.Add(SearchItem1)
            Next
        Next

        Return SearchItemCollection

    End Function

#Region "Portable"
    ''' <summary>
    ''' Serialises the module into sibling XML fragments in this order: categories, category
    ''' translations, articles, article-category links, extra fields, tags, article pages, article
    ''' translations and translation pages. Per-article children are collected while articles are
    ''' written and emitted afterwards as flat lists keyed by old ids, which ImportModule maps to
    ''' new ids. Empty sections are omitted, except DNNArticles, which is always written. The result
    ''' has no single root element.
    ''' </summary>
    Public Function ExportModule(ByVal ModuleID As Integer) As String Implements Entities.Modules.IPortable.ExportModule
        Dim strXML As String = ""

        Dim sb As New StringBuilder

        Dim categories As ArrayList = (New CategoryController).GetByModules(ModuleID)
        Dim categorylanguages As New List(Of CategoryLanguageInfo)
        Dim categorylanguagecontroller As New CategoryLanguageController
        If categories.Count <> 0 Then
            sb.Append("<categories>")
            For Each objCategory As CategoryInfo In categories
                sb.Append("<category>")
                sb.Append("<title>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(objCategory.Title) & "</title>")
                sb.Append("<description>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(objCategory.Description) & "</description>")
                sb.Append("<path>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(objCategory.ImagePath) & "</path>")
                sb.Append("<vieworder>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(objCategory.ViewOrder.ToString) & "</vieworder>")
                ' The old id and parent id are exported so that import can rebuild the category
                ' tree.
                sb.Append("<id>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(objCategory.ItemID.ToString) & "</id>")
                sb.Append("<pid>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(objCategory.ParentID.ToString) & "</pid>")
                sb.Append("</category>")
                ' Translations are collected per category during this loop and written afterwards
                ' as a separate section.
                Dim strcategorylanguages As List(Of CategoryLanguageInfo) = categorylanguagecontroller.CategoryLanguageGetByCategory(objCategory.ItemID)
                categorylanguages.AddRange(strcategorylanguages)
            Next
            sb.Append("</categories>")
        End If

        If categorylanguages.Count > 0 Then
            sb.Append("<categorylanguages>")

            For Each categorylanguage As CategoryLanguageInfo In categorylanguages
                sb.Append("<categorylanguage>")
                sb.Append("<categoryid>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(categorylanguage.CategoryID.ToString) & "</categoryid>")
                sb.Append("<title>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(categorylanguage.Title.ToString) & "</title>")
                sb.Append("<description>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(categorylanguage.Description.ToString) & "</description>")
                sb.Append("<language>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(categorylanguage.Language.ToString) & "</language>")
                sb.Append("</categorylanguage>")
            Next
            sb.Append("</categorylanguages>")
        End If
        'dnn articles
        Dim DNNArticleAssignedCategories As New List(Of ArticleAssignedCategoriesInfo)
        Dim articlecategorycontroller As New ArticleAssignedCategoriesController
        Dim articlepagecontroller As DNNArticlePageController
        Dim pages As List(Of DNNArticlePageInfo)
        Dim AllPages As New List(Of DNNArticlePageInfo)

        Dim dnnarticlelanguagecontroller As New DNNArticleLanguageController
        Dim languages As List(Of DNNArticleLanguageInfo)
        Dim AllLanguages As New List(Of DNNArticleLanguageInfo)

        Dim languagepagecontroller As DNNArticleLanguagePageController
        Dim languagepages As List(Of DNNArticleLanguagePageInfo)
        Dim AllLanguagePages As New List(Of DNNArticleLanguagePageInfo)

        sb.Append("<DNNArticles>")
        Dim idx As Integer = 0
        ' Counts every article of the module with the same unrestricted filters as the page query
        ' below, so the loop reaches all of them. A Null.NullInteger count means no row came back,
        ' and the loop is skipped.
        Dim totalcount As Integer = Me.GetCountBySQL(-1, ModuleID.ToString, "", DisplayType.All, ApprovedDisplayType.All, -1, FeaturedDisplayType.All, -1, False, -1, Null.NullDate, Null.NullDate)
        Dim pagesize As Integer = 20000
        ' Reads 20000 rows per pass, matching GetPageArticlesBySQL's span cap. Example: 45000
        ' articles are read as rows 1–20000, 20001–40000 and 40001–60000, the last pass returning
        ' 5000. The empty strOrder gives the default PublishDate/ViewOrder sort on every pass.
        While idx < totalcount
            Dim DNNArticles As List(Of DNNArticleInfo) = Me.GetPageArticlesBySQL(-1, ModuleID.ToString, "", "", -1, DisplayType.All, ApprovedDisplayType.All, -1, FeaturedDisplayType.All, -1, False, -1, Null.NullDate, Null.NullDate, idx + 1, idx + pagesize)
            For Each objDNNArticle As DNNArticleInfo In DNNArticles
                sb.Append("<DNNArticle>")
                ' The old id is exported so that the link, tag, page and translation sections can
                ' refer back to it.
                sb.Append("<id>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(objDNNArticle.ItemId.ToString) & "</id>")
                sb.Append("<title>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(objDNNArticle.Title) & "</title>")
                sb.Append("<content>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(objDNNArticle.Content) & "</content>")
                sb.Append("<description>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(objDNNArticle.Description) & "</description>")
                sb.Append("<vieworder>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(objDNNArticle.ViewOrder.ToString) & "</vieworder>")
                sb.Append("<isapproved>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(objDNNArticle.IsApproved.ToString) & "</isapproved>")
                sb.Append("<url>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(objDNNArticle.URL) & "</url>")
                sb.Append("<featured>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(objDNNArticle.Featured.ToString) & "</featured>")
                sb.Append("<relatedurl>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(objDNNArticle.ReleatedURL) & "</relatedurl>")
                sb.Append("<seotitle>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(objDNNArticle.SEOTitle) & "</seotitle>")
                sb.Append("<seodescription>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(objDNNArticle.SEODescription) & "</seodescription>")
                sb.Append("<seotags>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(objDNNArticle.SEOTags) & "</seotags>")
                ' The "s" format writes a sortable date-time (yyyy-MM-ddTHH:mm:ss), which the
                ' import turns back into a Date with CType.
                sb.Append("<publishdate>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(objDNNArticle.PublishDate.ToString("s")) & "</publishdate>")
                sb.Append("<expiredate>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(objDNNArticle.ExpireDate.ToString("s")) & "</expiredate>")
                sb.Append("<extrafield>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(objDNNArticle.ExtraFields) & "</extrafield>")
                sb.Append("</DNNArticle>")

                ' Each category link is recorded as an (article id, category id) pair using the
                ' old ids.
                Dim articlecategories As List(Of CategoryInfo) = articlecategorycontroller.GetArticleCategoriesByArticleID(objDNNArticle.ItemId)
                For Each articlecategory As CategoryInfo In articlecategories
                    Dim articlecategoryinfo As New ArticleAssignedCategoriesInfo
                    articlecategoryinfo.ArticleID = objDNNArticle.ItemId
                    articlecategoryinfo.CategoryID = articlecategory.ItemID
                    DNNArticleAssignedCategories.Add(articlecategoryinfo)
                Next
                articlepagecontroller = New DNNArticlePageController
                pages = articlepagecontroller.GetDNNArticlePageByArticle(objDNNArticle.ItemId)
                AllPages.AddRange(pages)

                languages = dnnarticlelanguagecontroller.GetDNNArticleLanguages(objDNNArticle.ItemId)
                AllLanguages.AddRange(languages)

                For Each language As DNNArticleLanguageInfo In languages
                    languagepagecontroller = New DNNArticleLanguagePageController
                    ' Language pages are looked up by the translation's ItemID, which is also
                    ' exported as languagearticleid to link the two sections.
                    languagepages = languagepagecontroller.GetDNNArticleLanguagePageByArticle(language.ItemID)
                    AllLanguagePages.AddRange(languagepages)
                Next


            Next
            idx += pagesize
        End While
        sb.Append("</DNNArticles>")

        If DNNArticleAssignedCategories.Count <> 0 Then
            sb.Append("<DNNArticleCategory>")
            For Each articlecategory As ArticleAssignedCategoriesInfo In DNNArticleAssignedCategories
                sb.Append("<obj>")
                sb.Append("<articleid>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(articlecategory.ArticleID.ToString) & "</articleid>")
                sb.Append("<categoryid>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(articlecategory.CategoryID.ToString) & "</categoryid>")
                sb.Append("</obj>")
            Next
            sb.Append("</DNNArticleCategory>")
        End If

        'extra fields
        Dim extrafieldcontroller As New ExtraFieldController
        Dim extrafields As List(Of ExtraFieldInfo) = extrafieldcontroller.GetByModules(ModuleID)
        If extrafields.Count > 0 Then
            sb.Append("<DNNExtraField>")
            For Each extrafielda As ExtraFieldInfo In extrafields
                sb.Append("<obj>")

                sb.Append("<moduleid>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(extrafielda.ModuleID.ToString) & "</moduleid>")
                sb.Append("<content>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(extrafielda.Content) & "</content>")
                sb.Append("<type>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(extrafielda.Type) & "</type>")
                sb.Append("<vieworder>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(extrafielda.ViewOrder.ToString) & "</vieworder>")

                sb.Append("</obj>")
            Next
            sb.Append("</DNNExtraField>")
        End If
        'tags
        Dim tagcontroller As New TagController
        Dim tags As List(Of TagInfo) = tagcontroller.GetTags(ModuleID)
        If tags.Count > 0 Then
            sb.Append("<tags>")

            For Each objtag As TagInfo In tags
                sb.Append("<obj>")

                sb.Append("<moduleid>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(objtag.ModuleID.ToString) & "</moduleid>")
                sb.Append("<itemid>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(objtag.Itemid.ToString) & "</itemid>")
                sb.Append("<tag>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(objtag.Tag) & "</tag>")
                ' A tag's articles are written as a comma list of old article ids.
                Dim articles As List(Of DNNArticleInfo) = tagcontroller.GetArticlesByTag(ModuleID, objtag.Itemid, "VIEWORDER DESC", True)

                Dim t As String = ""

                For Each objArticle As DNNArticleInfo In articles
                    t &= objArticle.ItemId.ToString & ","
                Next

                ' Drops the trailing comma, so "4,9," becomes "4,9". A tag with no articles leaves
                ' "".
                If t.Length > 1 Then t = t.Substring(0, t.Length - 1)


                sb.Append("<articles>" & t & "</articles>")
                sb.Append("</obj>")
            Next

            sb.Append("</tags>")
        End If
        If AllPages.Count > 0 Then
            sb.Append("<pages>")

            For Each page As DNNArticlePageInfo In AllPages
                sb.Append("<page>")

                sb.Append("<articleid>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(page.ArticleID.ToString) & "</articleid>")
                sb.Append("<content>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(page.Content) & "</content>")
                sb.Append("<idx>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(page.Page.ToString) & "</idx>")
                sb.Append("<title>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(page.Title) & "</title>")

                sb.Append("</page>")
            Next

            sb.Append("</pages>")
        End If

        If AllLanguages.Count > 0 Then
            sb.Append("<articlelanguages>")
            For Each articlelanguage As DNNArticleLanguageInfo In AllLanguages
                sb.Append("<articlelanguage>")
                sb.Append("<languagearticleid>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(articlelanguage.ItemID.ToString) & "</languagearticleid>")
                sb.Append("<articleid>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(articlelanguage.ArticleID.ToString) & "</articleid>")
                sb.Append("<language>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(articlelanguage.Language.ToString) & "</language>")
                sb.Append("<content>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(articlelanguage.Content.ToString) & "</content>")
                sb.Append("<title>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(articlelanguage.Title.ToString) & "</title>")
                sb.Append("<description>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(articlelanguage.Description.ToString) & "</description>")
                sb.Append("<tags>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(articlelanguage.Tags.ToString) & "</tags>")
                sb.Append("<seotitle>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(articlelanguage.SEOTitle.ToString) & "</seotitle>")
                sb.Append("<seotags>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(articlelanguage.SEOTags.ToString) & "</seotags>")
                sb.Append("<seodescription>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(articlelanguage.SEODescription.ToString) & "</seodescription>")
                sb.Append("<pagenumber>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(articlelanguage.PageNumber.ToString) & "</pagenumber>")
                sb.Append("</articlelanguage>")
            Next
            sb.Append("</articlelanguages>")
        End If

        If AllLanguagePages.Count > 0 Then
            sb.Append("<languagepages>")

            For Each page As DNNArticleLanguagePageInfo In AllLanguagePages
                sb.Append("<languagepage>")
                sb.Append("<languagearticleid>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(page.LanguageArticleID.ToString) & "</languagearticleid>")
                sb.Append("<content>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(page.Content) & "</content>")
                sb.Append("<idx>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(page.Page.ToString) & "</idx>")
                sb.Append("<title>" & DotNetNuke.Common.Utilities.XmlUtils.XMLEncode(page.Title) & "</title>")

                sb.Append("</languagepage>")
            Next

            sb.Append("</languagepages>")
        End If


        strXML = sb.ToString

        Return strXML

    End Function

    ''' <summary>
    ''' Rebuilds exported content under ModuleID, creating new rows and mapping old ids to the new
    ''' objects. Sections must be processed in order: categories before category translations and
    ''' links, articles before links, tags, pages and translations, and translations before their
    ''' pages. Creator and dates come from UserId and the current time, not from the XML.
    ''' Article-category links, extra fields and tags skip failing entries; an error elsewhere ends
    ''' the import and leaves earlier rows in place.
    ''' </summary>
    Public Sub ImportModule(ByVal ModuleID As Integer, ByVal Content As String, ByVal Version As String, ByVal UserId As Integer) Implements Entities.Modules.IPortable.ImportModule
        ' Maps old category id text to the new CategoryInfo, for use by parents, category
        ' translations and article links.
        Dim hashtableOldNewID As New Hashtable
        'language article new id - article id and article language id / language article id in xml
        Dim hashtableArticleLanguage As New Hashtable
        ' Maps old article id text to the new DNNArticleInfo, for use by links, tags, pages and
        ' translations.
        Dim hashtableArticleID As New Hashtable


        Dim objCategoryController As New CategoryController
        ' Each section is cut out of Content by its tag name. A missing section gives "" and is
        ' skipped below, except the article section, which is always parsed.
        Dim xmlCategories As String = pubModule.GetXMLPiece(Content, "categories")
        Dim xmlCategorylanguages As String = pubModule.GetXMLPiece(Content, "categorylanguages")

        Dim xmlDNNArticleCategory As String = pubModule.GetXMLPiece(Content, "DNNArticleCategory")
        Dim xmlDNNArticles As String = pubModule.GetXMLPiece(Content, "DNNArticles")
        Dim xmlExtraField As String = pubModule.GetXMLPiece(Content, "DNNExtraField")
        Dim xmlTags As String = pubModule.GetXMLPiece(Content, "tags")
        Dim xmlpages As String = pubModule.GetXMLPiece(Content, "pages")
        Dim xmlarticlelanguages As String = pubModule.GetXMLPiece(Content, "articlelanguages")
        Dim xmllanguagepages As String = pubModule.GetXMLPiece(Content, "languagepages")
        Dim node As Xml.XmlNode
        'Import categories
        If xmlCategories <> "" Then
        Dim nodes As Xml.XmlNode = Globals.GetContent(xmlCategories, "categories")

        ' Categories are processed in XML order, which decides whether a parent can be resolved.
        For Each node In nodes

            Dim objInfo As New CategoryInfo

            objInfo.ModuleID = ModuleID
            objInfo.Title = node.Item("title").InnerText
            objInfo.ImagePath = node.Item("path").InnerText
            objInfo.Description = node.Item("description").InnerText
            objInfo.ViewOrder = Integer.Parse(node.Item("vieworder").InnerText)
            objInfo.CreatedByUser = UserId.ToString
            objInfo.CreatedDate = Now


            ' The category is inserted first to get its new ItemID, so that children later in the
            ' XML can find it in the map.
            objInfo.ItemID = objCategoryController.Add(objInfo)


            ' A duplicate old id makes Hashtable.Add throw, which ends the import.
            hashtableOldNewID.Add(CType(node.Item("id").InnerText, String), CType(objInfo, CategoryInfo))

            If Not node.Item("pid") Is Nothing Then

                ' A parent is resolved only if it appeared earlier in the XML. A parent listed
                ' later, or not at all, leaves the category at top level.
                If Not CType(hashtableOldNewID.Item(node.Item("pid").InnerText), CategoryInfo) Is Nothing Then


                    ' The new parent id comes from the map, and Level is one more than the
                    ' parent's stored Level.
                    objInfo.ParentID = CType(hashtableOldNewID.Item(node.Item("pid").InnerText), CategoryInfo).ItemID
                    objInfo.Level = CType(hashtableOldNewID.Item(node.Item("pid").InnerText), CategoryInfo).Level + 1

                Else
                    objInfo.ParentID = Null.NullInteger
                    objInfo.Level = Null.NullInteger
                End If

            Else
                objInfo.ParentID = Null.NullInteger
                objInfo.Level = Null.NullInteger
            End If

            'update parentid
            objCategoryController.Update(objInfo)
        Next
        End If

        If xmlCategorylanguages <> "" Then

            Dim objCategoryLanguageController As New CategoryLanguageController
            Dim objectCategories As XmlNode = Globals.GetContent(xmlCategorylanguages, "categorylanguages")

            For Each xmlCategoryLanguage As Xml.XmlNode In objectCategories

                Dim objInfo As New CategoryLanguageInfo

                Dim oldmapid As String
                oldmapid = xmlCategoryLanguage.Item("categoryid").InnerText
                ' An unknown categoryid makes the lookup Nothing, and reading ItemID then throws,
                ' which stops the import.
                objInfo.CategoryID = CType(hashtableOldNewID.Item(oldmapid), CategoryInfo).ItemID

                objInfo.Title = xmlCategoryLanguage.Item("title").InnerText
                objInfo.Description = xmlCategoryLanguage.Item("description").InnerText

                objInfo.Language = xmlCategoryLanguage.Item("language").InnerText

                objCategoryLanguageController.CategoryLanguageAdd(objInfo)

            Next
        End If





        ' The articles section is parsed without the emptiness check that the other sections have.
        Dim objContent As XmlNode = Globals.GetContent(xmlDNNArticles, "DNNArticles")

        Dim xmlDNNArticle As XmlNode
        For Each xmlDNNArticle In objContent.SelectNodes("DNNArticle")
            Dim objInfo As New DNNArticleInfo
            objInfo.ModuleId = ModuleID

            ' Category membership comes from the DNNArticleCategory section, so the single
            ' CategoryID field is left unset.
            objInfo.CategoryID = Null.NullInteger

            objInfo.Title = xmlDNNArticle.Item("title").InnerText
            objInfo.Description = xmlDNNArticle.Item("description").InnerText
            objInfo.Content = xmlDNNArticle.Item("content").InnerText

            ' CType reads the "True"/"False" text written by Boolean.ToString. Approved articles
            ' record the importing user as the approver.
            objInfo.IsApproved = CType(xmlDNNArticle.Item("isapproved").InnerText, Boolean)
            objInfo.CreatedByUser = UserId
            objInfo.CreatedDate = Now
            objInfo.UpdateDate = Now
            If objInfo.IsApproved Then
                objInfo.ApprovedByUser = UserId
            End If

            objInfo.URL = xmlDNNArticle.Item("url").InnerText
            objInfo.ViewOrder = CType(xmlDNNArticle.Item("vieworder").InnerText, Integer)

            ' Optional elements are checked first, so older exports that lack them still import.
            ' Missing elements keep DNNArticleInfo's defaults.
            If Not xmlDNNArticle.Item("featured") Is Nothing Then
                objInfo.Featured = CType(xmlDNNArticle.Item("featured").InnerText, Boolean)
            End If

            If Not xmlDNNArticle.Item("relatedurl") Is Nothing Then
                objInfo.ReleatedURL = xmlDNNArticle.Item("relatedurl").InnerText
            End If

            If Not xmlDNNArticle.Item("seotitle") Is Nothing Then
                objInfo.SEOTitle = xmlDNNArticle.Item("seotitle").InnerText
            End If

            If Not xmlDNNArticle.Item("seodescription") Is Nothing Then
                objInfo.SEODescription = xmlDNNArticle.Item("seodescription").InnerText
            End If

            If Not xmlDNNArticle.Item("seotags") Is Nothing Then
                objInfo.SEOTags = xmlDNNArticle.Item("seotags").InnerText
            End If

            If Not xmlDNNArticle.Item("publishdate") Is Nothing Then
                objInfo.PublishDate = CType(xmlDNNArticle.Item("publishdate").InnerText, Date)
            End If

            If Not xmlDNNArticle.Item("expiredate") Is Nothing Then
                objInfo.ExpireDate = CType(xmlDNNArticle.Item("expiredate").InnerText, Date)
            End If

            If Not xmlDNNArticle.Item("extrafield") Is Nothing Then
                objInfo.ExtraFields = xmlDNNArticle.Item("extrafield").InnerText
            End If


            ' The new id is stored on objInfo before it goes into the map, so later sections get
            ' the new key.
            objInfo.ItemId = AddDNNArticle(objInfo)
            ' Articles without an id element get no map entry, so no later section can attach
            ' anything to them.
            If Not xmlDNNArticle.Item("id") Is Nothing Then
                hashtableArticleID.Add(CType(xmlDNNArticle.Item("id").InnerText, String), CType(objInfo, DNNArticleInfo))
            End If

        Next


        If xmlDNNArticleCategory <> "" Then


            Dim objectCategories As XmlNode = Globals.GetContent(xmlDNNArticleCategory, "DNNArticleCategory")


            If Not objectCategories Is Nothing Then
                Dim objDNNArticleCategoryController As New ArticleAssignedCategoriesController
                For Each objectCategorie As XmlNode In objectCategories.SelectNodes("obj")
                    ' One Try per link: an unmapped article or category id skips only that link.
                    Try

                        Dim objDNNArticleCategoryInfo As New ArticleAssignedCategoriesInfo

                        objDNNArticleCategoryInfo.ArticleID = CType(hashtableArticleID.Item(objectCategorie.Item("articleid").InnerText), DNNArticleInfo).ItemId
                        objDNNArticleCategoryInfo.CategoryID = CType(hashtableOldNewID.Item(objectCategorie.Item("categoryid").InnerText), CategoryInfo).ItemID

                        objDNNArticleCategoryController.AddDNNArticleCategories(objDNNArticleCategoryInfo)
                    Catch ex As Exception

                    End Try

                Next
            End If
        End If

        If xmlExtraField <> "" Then


            Dim objectExtraFields As XmlNode = Globals.GetContent(xmlExtraField, "DNNExtraField")


            If Not objectExtraFields Is Nothing Then
                Dim _extrafieldcontroller As New ExtraFieldController
                For Each objectExtraField As XmlNode In objectExtraFields.SelectNodes("obj")
                    Try

                        Dim extrafieldinfo As New ExtraFieldInfo

                        extrafieldinfo.Type = objectExtraField.Item("type").InnerText
                        extrafieldinfo.Content = objectExtraField.Item("content").InnerText
                        ' Extra fields are attached to the target module; the exported moduleid is
                        ' not read.
                        extrafieldinfo.ModuleID = ModuleID
                        extrafieldinfo.ViewOrder = CType(objectExtraField.Item("vieworder").InnerText, Integer)

                        _extrafieldcontroller.Add(extrafieldinfo)
                    Catch ex As Exception

                    End Try

                Next
            End If
        End If

        If xmlTags <> "" Then


            Dim objectTags As XmlNode = Globals.GetContent(xmlTags, "tags")


            If Not objectTags Is Nothing Then
                Dim _tagcontroller As New TagController
                For Each objecttag As XmlNode In objectTags.SelectNodes("obj")
                    ' The whole tag entry sits in one Try. If an article id cannot be mapped, the
                    ' already-added tag keeps the links made so far and the remaining ids are
                    ' skipped.
                    Try

                        Dim taginfo As New TagInfo

                        taginfo.ModuleID = ModuleID
                        taginfo.Tag = objecttag.Item("tag").InnerText

                        Dim newtagid As Integer

                        newtagid = _tagcontroller.Add(taginfo)

                        'articles
                        Dim articles As String = objecttag.Item("articles").InnerText
                        If articles <> "" Then
                            ' Empty pieces from stray commas are skipped.
                            For Each strarticleid As String In articles.Split(",".ToCharArray)
                                If strarticleid <> "" Then
                                    _tagcontroller.AddArticleTag(newtagid, CType(hashtableArticleID.Item(strarticleid), DNNArticleInfo).ItemId)
                                End If
                            Next
                        End If
                    Catch ex As Exception

                    End Try

                Next
            End If
        End If

        If xmlpages <> "" Then


            Dim objectPages As XmlNode = Globals.GetContent(xmlpages, "pages")


            If Not objectPages Is Nothing Then
                Dim articlepagecontroller As New DNNArticlePageController
                For Each objectpage As XmlNode In objectPages.SelectNodes("page")
                    Dim articlepageinfo As New DNNArticlePageInfo
                    articlepageinfo.Title = objectpage.Item("title").InnerText
                    articlepageinfo.Content = objectpage.Item("content").InnerText
                    articlepageinfo.Page = Integer.Parse(objectpage.Item("idx").InnerText)
                    Dim oldarticleid As Integer = Integer.Parse(objectpage.Item("articleid").InnerText)
                    ' There is no Try here, so an unmapped article id throws and ends the import.
                    articlepageinfo.ArticleID = CType(hashtableArticleID.Item(oldarticleid.ToString), DNNArticleInfo).ItemId

                    articlepagecontroller.AddDNNArticlePage(articlepageinfo)

                Next
            End If
        End If

        If xmlarticlelanguages <> "" Then


            Dim objectarticlelanguages As XmlNode = Globals.GetContent(xmlarticlelanguages, "articlelanguages")


            If Not objectarticlelanguages Is Nothing Then
                Dim articlelanguagecontroller As New DNNArticleLanguageController
                For Each objectarticlelanguage As XmlNode In objectarticlelanguages.SelectNodes("articlelanguage")
                    Dim articlelanguageinfo As New DNNArticleLanguageInfo
                    articlelanguageinfo.Title = objectarticlelanguage.Item("title").InnerText
                    articlelanguageinfo.Description = objectarticlelanguage.Item("description").InnerText
                    articlelanguageinfo.Content = objectarticlelanguage.Item("content").InnerText
                    articlelanguageinfo.Language = objectarticlelanguage.Item("language").InnerText
                    articlelanguageinfo.PageNumber = Integer.Parse(objectarticlelanguage.Item("pagenumber").InnerText)
                    articlelanguageinfo.SEODescription = objectarticlelanguage.Item("seodescription").InnerText
                    articlelanguageinfo.SEOTags = objectarticlelanguage.Item("seotags").InnerText
                    articlelanguageinfo.SEOTitle = objectarticlelanguage.Item("seotitle").InnerText
                    articlelanguageinfo.CreatedByUser = UserId
                    articlelanguageinfo.CreatedDate = Now
                    Dim oldarticleid As Integer = Integer.Parse(objectarticlelanguage.Item("articleid").InnerText)
                    articlelanguageinfo.ArticleID = CType(hashtableArticleID.Item(oldarticleid.ToString), DNNArticleInfo).ItemId
                    articlelanguageinfo.ItemID = articlelanguagecontroller.AddDNNArticleLanguage(articlelanguageinfo)
                    ' Maps the old languagearticleid to the new translation so the language pages
                    ' section can find its parent.
                    hashtableArticleLanguage.Add(objectarticlelanguage.Item("languagearticleid").InnerText, articlelanguageinfo)
                Next
            End If
        End If
        If xmllanguagepages <> "" Then


            Dim objectlanguagepages As XmlNode = Globals.GetContent(xmllanguagepages, "languagepages")


            If Not objectlanguagepages Is Nothing Then
                Dim articlelanguagepagecontroller As New DNNArticleLanguagePageController
                For Each objectlanguagepage As XmlNode In objectlanguagepages.SelectNodes("languagepage")
                    Dim articlelanguagepageinfo As New DNNArticleLanguagePageInfo
                    articlelanguagepageinfo.Title = objectlanguagepage.Item("title").InnerText
                    articlelanguagepageinfo.Content = objectlanguagepage.Item("content").InnerText
                    articlelanguagepageinfo.Page = Integer.Parse(objectlanguagepage.Item("idx").InnerText)
                    Dim oldlanguagearticleid As Integer = Integer.Parse(objectlanguagepage.Item("languagearticleid").InnerText)
                    ' Language pages are resolved through the translation map filled above. An
                    ' unknown id throws and ends the import.
                    articlelanguagepageinfo.LanguageArticleID = CType(hashtableArticleLanguage.Item(oldlanguagearticleid.ToString), DNNArticleLanguageInfo).ItemID

                    articlelanguagepagecontroller.AddDNNArticleLanguagePage(articlelanguagepageinfo)

                Next
            End If
        End If

    End Sub

#End Region

End Class
