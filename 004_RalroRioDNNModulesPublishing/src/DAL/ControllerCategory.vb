Imports RalroRio.DNN.Modules.Publishing.Base

Namespace DAL
    ''' <summary>
    ''' Nothing here is cached; every call goes to the data provider.
    ''' </summary>
    Public Class ControllerCategory
        Inherits ControllerBase
        Implements IImportable, ISelectData

        Public Function GetCategoriesByParentID(ByVal PortalID As Integer, ByVal NotDeletedOnly As Boolean, ByVal ParentID As Integer, ByVal CategoryType As Integer, ByVal ContentTypeIDs As String, ByVal RalroRioModuleIDs As String, ByVal Locale As String) As System.Collections.Generic.List(Of InfoCategory)
            Return DotNetNuke.Common.Utilities.CBO.FillCollection(Of InfoCategory)(DataProvider.Instance().GetCategory_s_By_ParentID(PortalID, NotDeletedOnly, ParentID, CategoryType, ContentTypeIDs, RalroRioModuleIDs, Locale))
        End Function

        ''' <summary>
        ''' CBO.FillObject maps the provider's reader onto a new InfoCategory by matching column
        ''' names to property names, and the result is cast back from Object. Unlike GetCategory
        ''' below, this lookup takes no category type or ID-list filters.
        ''' </summary>
        Public Function GetCategoryByID(ByVal PortalID As Integer, ByVal CategoryID As Integer, ByVal NotDeletedOnly As Boolean) As InfoCategory
            Return CType(DotNetNuke.Common.Utilities.CBO.FillObject(DataProvider.Instance().GetCategory_By_ID(PortalID, CategoryID, NotDeletedOnly), GetType(InfoCategory)), InfoCategory)
        End Function

        ''' <summary>
        ''' Returns every category of one type for the portal and locale as a flat list with no
        ''' ordering of its own; GetSortedIndentedCategories can turn it into an indented tree.
        ''' </summary>
        Public Function GetCategories(ByVal PortalID As Integer, ByVal NotDeletedOnly As Boolean, ByVal CategoryType As Integer, ByVal Locale As String) As System.Collections.Generic.List(Of InfoCategory)
            Return DotNetNuke.Common.Utilities.CBO.FillCollection(Of InfoCategory)(DataProvider.Instance().GetCategory_s(PortalID, NotDeletedOnly, CategoryType, Locale))
        End Function

        ''' <summary>
        ''' Unlike GetCategoryByID, this passes CategoryID first and adds type, content-type and
        ''' module-ID filters, so the same ID can come back empty here but not there.
        ''' </summary>
        Public Function GetCategory(ByVal CategoryID As Integer, ByVal PortalID As Integer, ByVal NotDeletedOnly As Boolean, ByVal CategoryType As Integer, ByVal ContentTypeIDs As String, ByVal RalroRioModuleIDs As String) As InfoCategory
            Return CType(DotNetNuke.Common.Utilities.CBO.FillObject(DataProvider.Instance().GetCategory_(CategoryID, PortalID, NotDeletedOnly, CategoryType, ContentTypeIDs, RalroRioModuleIDs), GetType(InfoCategory)), InfoCategory)
        End Function

        ''' <summary>
        ''' The ID list goes to the provider as one comma-separated string, so splitting it and
        ''' checking its format are left to the data layer.
        ''' </summary>
        Public Function GetCategoriesByIDList(ByVal PortalID As Integer, ByVal NotDeletedOnly As Boolean, ByVal CommaSeparatedCategoryIDs As String, ByVal CategoryType As Integer) As System.Collections.Generic.List(Of InfoCategory)
            Return DotNetNuke.Common.Utilities.CBO.FillCollection(Of InfoCategory)(DataProvider.Instance().GetCategory_sByIDList(PortalID, NotDeletedOnly, CommaSeparatedCategoryIDs, CategoryType))
        End Function

        Public Function GetCategoriesForNavigation(ByVal PortalID As Integer, ByVal NotDeletedOnly As Boolean, ByVal CategoryType As Integer, ByVal ContentTypeIDs As String, ByVal RalroRioModuleIDs As String, ByVal Locale As String) As System.Collections.Generic.List(Of InfoCategory)
            ' All provider parameters are passed in the same order as this method's own signature.
            Return DotNetNuke.Common.Utilities.CBO.FillCollection(Of InfoCategory)(DataProvider.Instance().GetCategoriesForNavigation(PortalID, NotDeletedOnly, CategoryType, ContentTypeIDs, RalroRioModuleIDs, Locale))
        End Function

        Public Function GetCategoriesForNavigation_WithFilter(ByVal PortalID As Integer, ByVal CategoryIDs As String, ByVal NotDeletedOnly As Boolean, ByVal CategoryType As Integer, ByVal Locale As String) As System.Collections.Generic.List(Of InfoCategory)
            ' Unlike GetCategoriesForNavigation, this variant narrows by a CategoryIDs string and
            ' drops the content-type and module filters.
            Return DotNetNuke.Common.Utilities.CBO.FillCollection(Of InfoCategory)(DataProvider.Instance().GetCategoriesForNavigation_WithFilter(PortalID, CategoryIDs, NotDeletedOnly, CategoryType, Locale))
        End Function

        Public Function GetAllSiblingCategoriesByCategoryID(ByVal PortalID As Integer, ByVal CategoryID As Integer) As System.Collections.Generic.List(Of InfoCategory)

            ' Passes only the portal and category ID, so no deleted, type or locale filter is
            ' applied here.
            Return DotNetNuke.Common.Utilities.CBO.FillCollection(Of InfoCategory)(DataProvider.Instance().GetAllSiblingCategoriesByCategoryID(PortalID, CategoryID))
        End Function

        ''' <summary>
        ''' The item must be an InfoCategory, otherwise CType throws InvalidCastException. This uses
        ''' the AddCategory overload without locale strings.
        ''' </summary>
        Public Function Import(ByVal item As Object) As Integer Implements IImportable.Import
            ' Whatever integer AddCategory returns from the provider is handed back to the
            ' importer unchanged.
            Return AddCategory(CType(item, InfoCategory))
        End Function

        Public Function GetSiblingCategoryID(ByVal CategoryID As Integer, ByVal SiblingLocale As String) As Integer
            ' Returns the provider's integer directly, with no object mapping in between.
            Return DataProvider.Instance().GetSiblingCategoryID_(CategoryID, SiblingLocale)
        End Function

        Public Function AddCategory(ByVal objCategory_ As InfoCategory) As Integer
            ' CategoryID is not passed, since the provider supplies the row's identity. Any field
            ' added to InfoCategory must be added here, in both overloads and in UpdateCategory to
            ' be stored.
            Return DataProvider.Instance().AddCategory_(objCategory_.PortalID, objCategory_.CategoryName, objCategory_.ParentID, _
                objCategory_.Level, objCategory_.IsDeleted, objCategory_.Order, objCategory_.CategoryType, objCategory_.Description, _
                objCategory_.Keywords, objCategory_.Image, objCategory_.HomepageTabID, objCategory_.HeaderTemplate, objCategory_.URLTitle, _
                objCategory_.ListTemplate, objCategory_.DetailTabID, objCategory_.DetailTemplate, objCategory_.Title, objCategory_.Locale, objCategory_.SiblingID)
        End Function

        ''' <summary>
        ''' Same as the overload above, but also passes the locale strings through to the data
        ''' provider.
        ''' </summary>
        Public Function AddCategory(ByVal objCategory_ As InfoCategory, ByVal AllLocaleString As String, ByVal DefaultLocale As String, ByVal CurrentLocale As String) As Integer
            ' The three locale strings are appended after SiblingID, so the provider gets the same
            ' leading argument order as the shorter overload.
            Return DataProvider.Instance().AddCategory_(objCategory_.PortalID, objCategory_.CategoryName, objCategory_.ParentID, _
                objCategory_.Level, objCategory_.IsDeleted, objCategory_.Order, objCategory_.CategoryType, objCategory_.Description, _
                objCategory_.Keywords, objCategory_.Image, objCategory_.HomepageTabID, objCategory_.HeaderTemplate, objCategory_.URLTitle, _
                objCategory_.ListTemplate, objCategory_.DetailTabID, objCategory_.DetailTemplate, objCategory_.Title, objCategory_.Locale, objCategory_.SiblingID, _
                                                AllLocaleString, DefaultLocale, CurrentLocale)
        End Function

        Public Sub UpdateCategory(ByVal objCategory_ As InfoCategory)
            ' Uses the same field order as AddCategory but with CategoryID in front, which picks
            ' the row to overwrite; every listed field is written, so a partly filled object
            ' overwrites stored values with its defaults.
            DataProvider.Instance().UpdateCategory_(objCategory_.CategoryID, objCategory_.PortalID, objCategory_.CategoryName, objCategory_.ParentID, _
                objCategory_.Level, objCategory_.IsDeleted, objCategory_.Order, objCategory_.CategoryType, objCategory_.Description, _
                objCategory_.Keywords, objCategory_.Image, objCategory_.HomepageTabID, objCategory_.HeaderTemplate, objCategory_.URLTitle, _
                objCategory_.ListTemplate, objCategory_.DetailTabID, objCategory_.DetailTemplate, objCategory_.Title, objCategory_.Locale, objCategory_.SiblingID)
        End Sub

        Public Sub DeleteCategory(ByVal CategoryID As String)
            ' CategoryID is a String here and passed on unchanged, unlike the Integer IDs used by
            ' the read methods.
            DataProvider.Instance().DeleteCategory_(CategoryID)
        End Sub

        Public Function GetCategoryByName(ByVal CategoryName As String, ByVal PortalID As Integer, ByVal NotDeletedOnly As Boolean, ByVal CategoryType As Integer) As InfoCategory
            ' Looks up by name within one portal and category type, so the same name under another
            ' type is not matched.
            Return CType(DotNetNuke.Common.Utilities.CBO.FillObject(DataProvider.Instance().GetCategoryByName(CategoryName, PortalID, NotDeletedOnly, CategoryType), GetType(InfoCategory)), InfoCategory)
        End Function


        ''' <summary>
        ''' Returns a depth-first order: each category is followed at once by its descendants, and
        ''' siblings keep their input order. Categories not reachable from parentid are left out.
        ''' Excluding excludeindex also drops its whole subtree, since its children are only reached
        ''' through it. A ParentID cycle recurses until the stack overflows.
        ''' </summary>
        Public Shared Function GetSortedIndentedCategories(ByVal Categories As Generic.List(Of InfoCategory), ByVal parentid As Integer, ByVal excludeindex As Integer) As Generic.List(Of InfoCategory)
            ' A new list is built at every recursion level; the input list is never reordered,
            ' only its CategoryName values are changed.
            Dim newList As Generic.List(Of InfoCategory) = New Generic.List(Of InfoCategory)()

            For Each category As InfoCategory In Categories
                ' Example: A(ID 1, parent 0), B(ID 2, parent 1), C(ID 3, parent 0) called with
                ' parentid 0 and excludeindex 2 gives A then C, since B is skipped and nothing is
                ' reached below it.
                If category.ParentID = parentid And Not category.CategoryID = excludeindex Then
                    ' This changes CategoryName on the input objects themselves by prefixing Level
                    ' * 3 dots. Level 2 "News" becomes "......News", and Level 0 gets none.
                    ' Running it twice over the same objects adds the dots again.
                    For i As Integer = 1 To category.Level * 3
                        category.CategoryName = "." & category.CategoryName
                    Next
                    newList.Add(category)
                    ' Each included category triggers another full pass over Categories, so the
                    ' work grows with the number of included categories times the list length.
                    newList.AddRange(GetSortedIndentedCategories(Categories, category.CategoryID, excludeindex))
                End If
            Next

            ' An empty input, or a parentid that no category has, gives an empty list rather than
            ' Nothing.
            Return newList
        End Function
        ''' <summary>
        ''' Same as the overload above, but for InfoArticleCategory, linking by SeParentId and IID.
        ''' </summary>
        Public Shared Function GetSortedIndentedCategories(ByVal Categories As Generic.List(Of InfoArticleCategory), ByVal parentid As Integer, ByVal excludeindex As Integer) As Generic.List(Of InfoArticleCategory)
            Dim newList As Generic.List(Of InfoArticleCategory) = New Generic.List(Of InfoArticleCategory)()

            For Each category As InfoArticleCategory In Categories
                ' Only SeParentId and IID are compared, so ParentID and CategoryID on these
                ' objects play no part in the tree built here.
                If category.SeParentId = parentid And Not category.IID = excludeindex Then
                    ' Same in-place dot prefix as the other overload, so repeated calls on the
                    ' same objects keep lengthening the names.
                    For i As Integer = 1 To category.Level * 3
                        category.CategoryName = "." & category.CategoryName
                    Next
                    newList.Add(category)
                    ' The recursion passes the same excludeindex down, so an excluded IID is
                    ' skipped at every depth and not only among direct children.
                    newList.AddRange(GetSortedIndentedCategories(Categories, category.IID, excludeindex))
                End If
            Next

            Return newList
        End Function

        ''' <summary>
        ''' Selects data for Categories.
        ''' </summary>
        ''' <param name="PortalId"></param>
        ''' <param name="isadmin"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function SelectData(ByVal PortalId As Integer, ByVal isadmin As Boolean, ByVal RalroRioModuleID As Integer, ByVal Locale As String) As Object Implements ISelectData.SelectData
            ' Always passes NotDeletedOnly True and CategoryType 0. RalroRioModuleID is not used.
            Return GetCategories(PortalId, True, 0, Locale)
        End Function

        Public Sub AddCategoriesForNewLocales(ByVal PortalId As Integer, ByVal NewLocaleString As String, ByVal DefaultLocale As String)
            ' The whole copy for the new locales is done by the provider; NewLocaleString is
            ' passed through as a single string.
            DataProvider.Instance().AddCategoriesForNewLocales_(PortalId, NewLocaleString, DefaultLocale)
        End Sub
        ''' <summary>
        ''' Reads with NotDeletedOnly set to True, so a deleted category gives no search-engine data
        ''' here.
        ''' </summary>
        Public Overrides Function GetSeInfoById(ByVal EntityID As Integer, ByVal PortalId As Integer) As InfoObjectBase
            ' GetCategoryByID takes PortalID first, so the arguments are swapped here on purpose.
            Return GetCategoryByID(PortalId, EntityID, True)
        End Function
        Public Overrides Sub UpdateSeInfo(ByVal EntityID As Integer, ByVal InfoObject As InfoObjectBase)
            ' Only the search-engine and template or tab fields are written, keyed by EntityID
            ' rather than by any ID on InfoObject, so other category fields stay as stored.
            DataProvider.Instance().UpdateCategorySeInfo(EntityID, InfoObject.SeDescription, InfoObject.SeKeywords, InfoObject.SeUrlTitle, InfoObject.SeTitle, InfoObject.HomepageTabID, InfoObject.HeaderTemplate, InfoObject.ListTemplate, InfoObject.DetailTabID, InfoObject.DetailTemplate)
        End Sub
    End Class
End Namespace
