' Supplies the article list control with one page of articles and a total count. Each class makes
' the same pair of controller calls: GetPageArticlesBySQL for the rows and GetCountBySQL for the
' total, which is written back to the control's TotalRecord. Paging, ordering and user settings
' are read from the control passed in. The classes differ only in their filters: the module's
' articles, optionally narrowed to a category; a list that also passes the user's ID in a slot the
' others leave null; or not-yet-approved articles.
Imports System.Web

Imports RALRORA.Modules.DNNArticle.Util
Imports DotNetNuke
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Services
Imports Microsoft.VisualBasic

Public Class DNNArticleDataSource
    Inherits BaseDataSource
    Public Overrides Function GetDataSource(ByVal ctllist As ctlArticleListBase) As Generic.List(Of DNNArticleInfo)

        Dim myncontroller As New DNNArticleController

        With ctllist
            ' 分页数据源
            If .CurCatalog = Null.NullInteger Then
                '判断是否具有审核权限
                Dim mapp As Enums.ApprovedDisplayType
                If .CanApprove = True Then
                    mapp = Enums.ApprovedDisplayType.All
                Else
                    mapp = Enums.ApprovedDisplayType.ApprovedOnly
                End If

                ' CurPage is zero-based: with CurPage 2 and PageSize 10 the range is rows 21
                ' through 30, and page 0 gives rows 1 to 10.
                Dim DNNArticleDataSource As Generic.List(Of DNNArticleInfo) = myncontroller.GetPageArticlesBySQL(Null.NullInteger, .ModuleID.ToString, "", .ViewOrder, .TopNumber, .ShowArticleType, mapp, -1, Enums.FeaturedDisplayType.All, .UserID, .CheckPermission, Null.NullInteger, Null.NullDate, Null.NullDate, .CurPage * .PageSize + 1, (.CurPage + 1) * .PageSize)

                ' The count repeats the list's filters but leaves out ViewOrder, TopNumber and the
                ' row range, so the total is not limited to this page.
                .TotalRecord = myncontroller.GetCountBySQL(Null.NullInteger, .ModuleID.ToString, "", .ShowArticleType, mapp, -1, Enums.FeaturedDisplayType.All, ctllist.UserID, .CheckPermission, Null.NullInteger, Null.NullDate, Null.NullDate)
                Return DNNArticleDataSource
            Else
                Dim categorycontroller As New CategoryController
                ' Get may return Nothing, which the condition below turns into False instead of
                ' reading Moderator.
                Dim category As CategoryInfo = categorycontroller.Get(.CurCatalog, .ModuleID)
                Dim mapp As Enums.ApprovedDisplayType
                ' Moderator is compared as a whole string with the user ID text, so a value of "5"
                ' gives user 5 all approval states, while "5,7" matches no user.
                If .CanApprove = True OrElse If(category Is Nothing, False, category.Moderator = .UserID.ToString) = True Then
                    mapp = Enums.ApprovedDisplayType.All
                Else
                    mapp = Enums.ApprovedDisplayType.ApprovedOnly
                End If
                Dim DNNArticleDataSource As Generic.List(Of DNNArticleInfo) = myncontroller.GetPageArticlesBySQL(Null.NullInteger, .ModuleID.ToString, .CurCatalog.ToString, .ViewOrder, .TopNumber, .ShowArticleType, mapp, -1, Enums.FeaturedDisplayType.All, .UserID, .CheckPermission, Null.NullInteger, Null.NullDate, Null.NullDate, .CurPage * .PageSize + 1, (.CurPage + 1) * .PageSize)
                .TotalRecord = myncontroller.GetCountBySQL(Null.NullInteger, .ModuleID.ToString, .CurCatalog.ToString, .ShowArticleType, mapp, -1, Enums.FeaturedDisplayType.All, ctllist.UserID, .CheckPermission, Null.NullInteger, Null.NullDate, Null.NullDate)
                Return DNNArticleDataSource
            End If
        End With

    End Function
End Class

Public Class MyArticleDataSource
    Inherits BaseDataSource
    Public Overrides Function GetDataSource(ByVal ctllist As ctlArticleListBase) As Generic.List(Of DNNArticleInfo)
        Dim myncontroller As New DNNArticleController

        With ctllist
            .TotalRecord = myncontroller.GetCountBySQL(Null.NullInteger, .ModuleID.ToString, "", Enums.DisplayType.All, Enums.ApprovedDisplayType.All, -1, Enums.FeaturedDisplayType.All, .UserID, False, .UserID, Null.NullDate, Null.NullDate)
            ' Counting first allows this check before fetching: with PageSize 10 and CurPage 3 the
            ' first row would be 31, so a total of 25 sends the control back to page 0 and rows 1
            ' to 10.
            If .TotalRecord < .CurPage * .PageSize + 1 Then .CurPage = 0
            ' TopNumber is -1 and CheckPermission False; .UserID fills both the user slot and the
            ' later slot DNNArticleDataSource leaves null.
            Dim MyArticleDataSource As Generic.List(Of DNNArticleInfo) = myncontroller.GetPageArticlesBySQL(Null.NullInteger, .ModuleID.ToString, "", .ViewOrder, -1, Enums.DisplayType.All, Enums.ApprovedDisplayType.All, -1, Enums.FeaturedDisplayType.All, .UserID, False, .UserID, Null.NullDate, Null.NullDate, .CurPage * .PageSize + 1, (.CurPage + 1) * .PageSize)
            Return MyArticleDataSource
        End With

    End Function
End Class

Public Class UnApprovedArticleDataSource

    Inherits BaseDataSource
    Public Overrides Function GetDataSource(ByVal ctllist As ctlArticleListBase) As Generic.List(Of DNNArticleInfo)
        Dim myncontroller As New DNNArticleController

        With ctllist
            ' Counts only not-approved rows of every display type, with the later user slot left
            ' null.
            .TotalRecord = myncontroller.GetCountBySQL(Null.NullInteger, .ModuleID.ToString, "", Enums.DisplayType.All, Enums.ApprovedDisplayType.NotApprovedOnly, -1, Enums.FeaturedDisplayType.All, .UserID, False, Null.NullInteger, Null.NullDate, Null.NullDate)
            ' Same reset as MyArticleDataSource: a CurPage beyond the last row returns to 0.
            If .TotalRecord < .CurPage * .PageSize + 1 Then .CurPage = 0
            Dim UnApprovedArticleDataSource As Generic.List(Of DNNArticleInfo) = myncontroller.GetPageArticlesBySQL(Null.NullInteger, .ModuleID.ToString, "", .ViewOrder, -1, Enums.DisplayType.All, Enums.ApprovedDisplayType.NotApprovedOnly, -1, Enums.FeaturedDisplayType.All, .UserID, False, Null.NullInteger, Null.NullDate, Null.NullDate, .CurPage * .PageSize + 1, (.CurPage + 1) * .PageSize)
            Return UnApprovedArticleDataSource
        End With

    End Function
End Class
