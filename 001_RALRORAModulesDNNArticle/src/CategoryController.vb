' Reads and writes article categories through DataProvider, turning reader rows into CategoryInfo
' objects with CBO. The list methods load all of a module's categories in one query and key them
' by ItemID in a Hashtable. They hang each child on its parent's SubCategories, then flatten the
' tree depth-first from the root categories, so each child follows its parent. Titles on the
' returned objects are rewritten for display: translated when the module has multiple languages,
' and prefixed with dots or parent names. The move methods reload siblings or children through
' GetByParent and save every changed row with Update, one call per category.
Imports DotNetNuke.Common.Utilities
Public Class CategoryController
    ''' <summary>
    ''' Returns one category filled from the provider's row for this item and module; the ItemID
    ''' setter of the new object also loads its language rows.
    ''' </summary>
    Public Function [Get](ByVal itemID As Integer, ByVal moduleId As Integer) As CategoryInfo
        Dim instance As DataProvider = DataProvider.Instance()
        Dim reader As Data.IDataReader = instance.GetCategory(itemID, moduleId)
        Dim res As CategoryInfo = CType(CBO.FillObject(reader, GetType(CategoryInfo)), CategoryInfo)
        Return res
    End Function

    ''' <summary>
    ''' Returns every category, not limited to one module, in the provider's order; titles are not
    ''' translated.
    ''' </summary>
    Public Function List() As ArrayList
        Dim instance As DataProvider = DataProvider.Instance()
        Dim reader As Data.IDataReader = instance.ListCategory()
        Dim res As ArrayList = CBO.FillCollection(reader, GetType(CategoryInfo))
        Return res
    End Function
    ''' <summary>
    ''' Returns the flat list in view order straight from the provider, with no tree ordering,
    ''' translation or permission checks.
    ''' </summary>
    Public Function GetByModules(ByVal moduleid As Integer) As ArrayList
        Dim instance As DataProvider = DataProvider.Instance()
        Dim reader As Data.IDataReader = instance.GetCategoryByModules(moduleid, "VIEWORDER ASC")
        Dim res As ArrayList = CBO.FillCollection(reader, GetType(CategoryInfo))
        Return res
    End Function
    ''' <summary>
    ''' These overloads fill in defaults and end in GetByModulesWithOrder: indenting on, permission
    ''' checks off, and an empty order, which means VIEWORDER ASC.
    ''' </summary>
    Public Function GetByModules(ByVal moduleID As Integer, ByVal bNoSpec As Boolean) As ArrayList
        Dim res As ArrayList = GetByModules(moduleID, bNoSpec, True, False)
        Return res
    End Function
    Public Function GetByModulesWithOrder(ByVal moduleID As Integer, ByVal bNoSpec As Boolean, ByVal ViewOrder As String) As ArrayList
        Dim res As ArrayList = GetByModulesWithOrder(moduleID, bNoSpec, True, False, ViewOrder)
        Return res
    End Function
    Public Function GetByModules(ByVal moduleID As Integer, ByVal bNoSpec As Boolean, ByVal bIntend As Boolean) As ArrayList
        Dim res As ArrayList = GetByModules(moduleID, bNoSpec, bIntend, False)
        Return res
    End Function
    Public Function GetByModulesWithOrder(ByVal moduleID As Integer, ByVal bNoSpec As Boolean, ByVal bIntend As Boolean, ByVal ViewOrder As String) As ArrayList
        Dim res As ArrayList = GetByModulesWithOrder(moduleID, bNoSpec, bIntend, False, ViewOrder)
        Return res
    End Function
    Public Function GetByModules(ByVal moduleID As Integer, ByVal bNoSpec As Boolean, ByVal bIntend As Boolean, ByVal CheckPermission As Boolean) As ArrayList
        Dim res As ArrayList = GetByModulesWithOrder(moduleID, bNoSpec, bIntend, CheckPermission, "")
        Return res
    End Function
    ''' <summary>
    ''' Returns a depth-first list: each root (ParentID below zero), then its descendants. bNoSpec
    ''' adds a placeholder first entry and bIntend adds dot prefixes. CheckPermission drops any
    ''' category the user's roles can't view, along with its whole subtree.
    ''' </summary>
    Public Function GetByModulesWithOrder(ByVal moduleID As Integer, ByVal bNoSpec As Boolean, ByVal bIntend As Boolean, ByVal CheckPermission As Boolean, ByVal ViewOrder As String) As ArrayList
        Dim btm As Boolean = pubModule.EnableMultiLanguage(moduleID)
        Dim currentLanguage As String = pubModule.CurrentLanguage
        ' An empty order falls back to ascending ViewOrder; any other string goes to the provider
        ' as is.
        If (ViewOrder = "") Then ViewOrder = "VIEWORDER ASC"
        Dim res As ArrayList = CBO.FillCollection(DataProvider.Instance().GetCategoryByModules(moduleID, ViewOrder), GetType(CategoryInfo))
        Dim categories As New Hashtable
        Dim category As CategoryInfo
        ' The prefix is repeated Level + 1 times: Level 0 gives "...News" and Level 2 gives
        ' ".........News" (with multi-language, before the translated title). A negative Level runs no prefix pass.
        If bIntend Then
            For Each category In res
                ' A negative Level skips the prefix loop, so the translated title is set here
                ' instead.
                If (category.Level < 0) Then
                    If (btm) Then
                        category.Title = category.GetTitle(currentLanguage)
                    End If
                End If
                Dim i As Integer
                For i = 0 To category.Level
                    If (btm) Then
                        ' On the first pass the title comes from the language table. Later passes
                        ' build on the already prefixed Title, because GetTitle would return the
                        ' bare translation and drop the earlier dots.
                        category.Title = "..." + If(i = 0, category.GetTitle(currentLanguage), category.Title)
                    Else
                        category.Title = "..." + category.Title
                    End If
                Next i

            Next category
        Else
            If btm Then
                For Each category In res
                    category.Title = category.GetTitle(currentLanguage)
                Next category
            End If
        End If
        ' A child is attached only if its parent is in res. A child that is not
        ' attached never reaches the result. Hashtable.Add throws on a repeated ItemID.
        Dim cat As CategoryInfo
        For Each cat In res
            categories.Add(cat.ItemID, cat)
        Next cat
        For Each cat In res
            ' A ParentID of zero is neither attached here nor treated as a root below, so such a
            ' category is left out of the result.
            If cat.ParentID > 0 Then
                Dim pCategory As CategoryInfo = CType(categories.Item(cat.ParentID), CategoryInfo)
                If Not pCategory Is Nothing Then
                    pCategory.SubCategories.Add(cat)
                End If
            End If
        Next cat
        Dim categorys As New ArrayList
        Dim c As CategoryInfo
        For Each c In res
            ' Only roots start the walk. AddToArr emits each subtree from SubCategories, so each
            ' child comes right after its parent, and siblings keep the order of res.
            If c.ParentID < 0 Then
                AddToArr(categorys, c, CheckPermission)
            End If
        Next
        If bNoSpec Then
            Dim noselect As New CategoryInfo
            ' The placeholder's ItemID is DotNetNuke's null integer, so callers can tell the None
            ' choice apart from a real category.
            noselect.Title = "<" & DotNetNuke.Services.Localization.Localization.GetString("None_Specified") & ">"
            noselect.ItemID = Null.NullInteger
            categorys.Insert(0, noselect)
        End If
        Return categorys
    End Function
    Public Function GetByModulesWithParentName(ByVal moduleID As Integer, ByVal CheckPermission As Boolean) As ArrayList
        Dim res As ArrayList = GetByModulesWithParentNameWithOrder(moduleID, CheckPermission, "")
        Return res
    End Function
    ''' <summary>
    ''' Builds the same tree and flattening as GetByModulesWithOrder, but non-root titles become
    ''' parent paths instead of dotted ones, and no placeholder is added.
    ''' </summary>
    Public Function GetByModulesWithParentNameWithOrder(ByVal moduleID As Integer, ByVal CheckPermission As Boolean, ByVal ViewOrder As String) As ArrayList
        Dim btm As Boolean = pubModule.EnableMultiLanguage(moduleID)
        Dim currentLanguage As String = pubModule.CurrentLanguage
        If (ViewOrder = "") Then ViewOrder = "VIEWORDER ASC"
        Dim res As ArrayList = CBO.FillCollection(DataProvider.Instance().GetCategoryByModules(moduleID, ViewOrder), GetType(CategoryInfo))
        Dim categories As New Hashtable
        Dim cat As CategoryInfo
        For Each cat In res
            categories.Add(cat.ItemID, cat)
        Next cat
        ' Every category is in the table before parents are looked up.
        For Each cat In res
            If cat.ParentID > 0 Then
                Dim pCategory As CategoryInfo = CType(categories.Item(cat.ParentID), CategoryInfo)
                pCategory.SubCategories.Add(cat)
            End If
        Next cat
        Dim categorys As New ArrayList
        Dim c As CategoryInfo

        For Each c In res
            If c.ParentID < 0 Then
                ' Prefixes are applied to the whole subtree before the permission check runs.
                PrefixParentName(c, btm, currentLanguage)
                AddToArr(categorys, c, CheckPermission)
            End If
        Next
        Return categorys
    End Function
    ''' <summary>
    ''' Walks in pre-order: adds the category, then recurses into SubCategories. An empty ViewRoles
    ''' means visible to everyone. A failed role check returns before the add, so all of that
    ''' category's descendants are skipped too.
    ''' </summary>
    Private Sub AddToArr(ByVal newarr As ArrayList, ByVal o As CategoryInfo, Optional ByVal CheckPermission As Boolean = False)
        If (CheckPermission AndAlso o.ViewRoles <> "" AndAlso Not DotNetNuke.Security.PortalSecurity.IsInRoles(o.ViewRoles)) Then Exit Sub
        newarr.Add(o)
        Dim c As CategoryInfo
        For Each c In o.SubCategories
            AddToArr(newarr, c, CheckPermission)
        Next c
    End Sub
    ''' <summary>
    ''' Rewrites every descendant title to parent-&gt;child, recursing after each rename. Without
    ''' multiple languages the path grows: root A, child B and grandchild C give A-&gt;B and
    ''' A-&gt;B-&gt;C. With multiple languages the parent part comes from GetTitle, which reads the
    ''' language table rather than the renamed Title. So when B has a translation, C shows only
    ''' B-&gt;C. The root title is not changed.
    ''' </summary>
    Private Sub PrefixParentName(ByVal p As CategoryInfo, ByVal btm As Boolean, ByVal currentLanguage As String)
        Dim c As CategoryInfo
        For Each c In p.SubCategories
            If btm Then
                c.Title = p.GetTitle(currentLanguage) + "->" & c.GetTitle(currentLanguage)
            Else
                c.Title = p.Title + "->" & c.Title
            End If
            PrefixParentName(c, btm, currentLanguage)
        Next c
    End Sub
    ''' <summary>
    ''' A ParentID above zero returns that category's direct children from the provider, translated
    ''' when the module has multiple languages. Otherwise it returns only the roots, picked from the
    ''' flattened module list so descendants are filtered out; no permission check is done.
    ''' </summary>
    Public Function GetByParentWithOrder(ByVal moduleid As Integer, ByVal ParentID As Integer, ByVal ViewOrder As String) As ArrayList
        If (ViewOrder = "") Then ViewOrder = "VIEWORDER ASC"
        If ParentID > 0 Then
            Dim faqs As ArrayList = CBO.FillCollection(DataProvider.Instance().GetCategoryByParent(moduleid, ParentID, ViewOrder), GetType(CategoryInfo))
            Dim blem As Boolean = pubModule.EnableMultiLanguage(moduleid)
            Dim currentLanguage As String = pubModule.CurrentLanguage
            Dim faqcatalog As CategoryInfo
            If blem Then
                For Each faqcatalog In faqs
                    faqcatalog.Title = faqcatalog.GetTitle(currentLanguage)
                Next
            End If
            Return faqs
        Else
            ' This call adds no placeholder and no dots, and GetByModulesWithOrder has already
            ' translated the titles.
            Dim faqs As ArrayList = GetByModulesWithOrder(moduleid, False, False, ViewOrder)
            Dim retFAQCatalogs As New ArrayList
            Dim faqcatalog As CategoryInfo
            For Each faqcatalog In faqs
                If faqcatalog.ParentID < 0 Then retFAQCatalogs.Add(faqcatalog)
            Next
            Return retFAQCatalogs
        End If
    End Function
    ''' <summary>
    ''' Works like the overload above, but with checkpermission each child whose ViewRoles the user
    ''' doesn't hold is dropped. For roots the pruning happens inside GetByModulesWithOrder.
    ''' </summary>
    Public Function GetByParentWithOrder(ByVal moduleid As Integer, ByVal ParentID As Integer, ByVal checkpermission As Boolean, ByVal ViewOrder As String) As ArrayList
        If (ViewOrder = "") Then ViewOrder = "VIEWORDER ASC"
        Dim blem As Boolean = pubModule.EnableMultiLanguage(moduleid)
        Dim currentLanguage As String = pubModule.CurrentLanguage
        If ParentID > 0 Then
            Dim faqs As ArrayList = CBO.FillCollection(DataProvider.Instance().GetCategoryByParent(moduleid, ParentID, ViewOrder), GetType(CategoryInfo))
            Dim retfaqs As New ArrayList
            Dim faqcatalog As CategoryInfo
            For Each faqcatalog In faqs
                If checkpermission Then
                    If faqcatalog.ViewRoles <> "" AndAlso Not DotNetNuke.Security.PortalSecurity.IsInRoles(faqcatalog.ViewRoles) Then
                        Continue For
                    End If
                End If
                If blem Then
                    faqcatalog.Title = faqcatalog.GetTitle(currentLanguage)
                End If
                retfaqs.Add(faqcatalog)
            Next
            Return retfaqs
        Else
            Dim faqs As ArrayList = GetByModulesWithOrder(moduleid, False, False, checkpermission, ViewOrder)
            Dim retFAQCatalogs As New ArrayList
            Dim faqcatalog As CategoryInfo
            For Each faqcatalog In faqs
                If faqcatalog.ParentID < 0 Then
                    If blem Then
                        faqcatalog.Title = faqcatalog.GetTitle(currentLanguage)
                    End If
                    retFAQCatalogs.Add(faqcatalog)
                End If
            Next
            Return retFAQCatalogs
        End If
    End Function

    ''' <summary>
    ''' Passes an empty order, so the result is sorted by ascending ViewOrder.
    ''' </summary>
    Public Function GetByParent(ByVal moduleid As Integer, ByVal ParentID As Integer, ByVal checkpermission As Boolean) As ArrayList
        Dim res As ArrayList = GetByParentWithOrder(moduleid, ParentID, checkpermission, "")
        Return res
    End Function
    Public Function GetByParent(ByVal moduleid As Integer, ByVal ParentID As Integer) As ArrayList
        Dim res As ArrayList = GetByParentWithOrder(moduleid, ParentID, "")
        Return res
    End Function

    ''' <summary>
    ''' Saves a new row from the object's fields and returns the provider's result; ItemID is not
    ''' sent.
    ''' </summary>
    Public Function Add(ByVal o As CategoryInfo) As Integer
        Return DataProvider.Instance().AddCategory(o.ModuleID, o.ImagePath, o.Title, o.Description, o.ViewOrder, o.CreatedDate, o.CreatedByUser, o.ParentID, o.Level, o.Moderator, o.IsAutoApprove, o.IsEmailNotification, o.EmailAddress, o.ViewRoles, o.AddRoles, o.CategoryLink)
    End Function

    Public Sub Update(ByVal o As CategoryInfo)
        ' Overwrites every stored field of the row with this ItemID, so callers pass a fully
        ' loaded object. SubCategories and language rows are not written.
        DataProvider.Instance().UpdateCategory(o.ItemID, o.ModuleID, o.ImagePath, o.Title, o.Description, o.ViewOrder, o.CreatedDate, o.CreatedByUser, o.ParentID, o.Level, o.Moderator, o.IsAutoApprove, o.IsEmailNotification, o.EmailAddress, o.ViewRoles, o.AddRoles, o.CategoryLink)
    End Sub

    Public Sub Delete(ByVal itemID As Integer)
        DataProvider.Instance().DeleteCategory(itemID)
    End Sub

    ''' <summary>
    ''' Returns False when the category's ParentID equals the ItemID of any of its descendants, that
    ''' is, when its parent lies inside its own subtree; otherwise it returns True. Descendants are
    ''' read level by level, one query per category, and stored in each visited object's
    ''' SubCategories.
    ''' </summary>
    Public Function CheckSubCategories(ByVal objFAQCatalog As CategoryInfo) As Boolean
        Dim bTure As Boolean = True
        Dim ctrl As New RALRORA.Modules.DNNArticle.CategoryController
        objFAQCatalog.SubCategories = ctrl.GetByParent(objFAQCatalog.ModuleID, objFAQCatalog.ItemID)
        bTure = CheckSub(objFAQCatalog.ParentID, objFAQCatalog.SubCategories)
        Return bTure
    End Function
    ''' <summary>
    ''' Searches depth-first and returns False up the whole chain at the first match.
    ''' </summary>
    Private Function CheckSub(ByVal pid As Integer, ByVal arr As ArrayList) As Boolean
        Dim o As CategoryInfo
        For Each o In arr
            If pid = o.ItemID Then Return False
            Dim ctrl As New RALRORA.Modules.DNNArticle.CategoryController
            o.SubCategories = ctrl.GetByParent(o.ModuleID, o.ItemID)
            If Not CheckSub(pid, o.SubCategories) Then Return False
        Next
        Return True
    End Function
    ''' <summary>
    ''' With intend -1 the category takes its parent's ParentID and Level and becomes the parent's
    ''' sibling. For example, a category under P (Level 1, parent R) becomes Level 1 under R. With
    ''' intend 1, the sibling just before it in view order becomes its parent, one level deeper.
    ''' Nothing changes when no parent is found, when it is first among its siblings, or for any
    ''' other intend value.
    ''' </summary>
    Public Sub UpdateCategoryLevel(ByVal objfaqcategory As CategoryInfo, ByVal intend As Integer)
        If (objfaqcategory Is Nothing) Then Exit Sub
        If intend = -1 Then
            Dim o As CategoryInfo = [Get](objfaqcategory.ParentID, objfaqcategory.ModuleID)
            If Not o Is Nothing Then
                objfaqcategory.ParentID = o.ParentID
                objfaqcategory.Level = o.Level
                Update(objfaqcategory)
                UpdateSubCategories(objfaqcategory)
            End If
        End If
        If intend = 1 Then
            Dim ctrl As New RALRORA.Modules.DNNArticle.CategoryController
            Dim o As CategoryInfo = Nothing
            Dim oo As CategoryInfo
            For Each oo In ctrl.GetByParent(objfaqcategory.ModuleID, objfaqcategory.ParentID)
                ' oo is the freshly loaded copy, so the caller's object keeps its old ParentID and
                ' Level.
                If (oo.ItemID = objfaqcategory.ItemID) Then
                    If (Not o Is Nothing) Then
                        oo.ParentID = o.ItemID
                        oo.Level = o.Level + 1
                        Update(oo)
                        UpdateSubCategories(oo)
                    End If
                    Exit Sub
                End If
                o = oo
            Next
        End If
    End Sub
    ''' <summary>
    ''' Walks the stored subtree, sets each descendant's Level to its parent's Level plus one, and
    ''' saves each row. For example, obj at Level 1 gives children Level 2 and grandchildren Level
    ''' 3. Each category costs one query and one update.
    ''' </summary>
    Public Sub UpdateSubCategories(ByVal obj As CategoryInfo)
        Dim ctrl As New RALRORA.Modules.DNNArticle.CategoryController
        obj.SubCategories = ctrl.GetByParent(obj.ModuleID, obj.ItemID)
        Dim o As CategoryInfo
        For Each o In obj.SubCategories
            o.Level = obj.Level + 1
            Update(o)
            UpdateSubCategories(o)
        Next
    End Sub
    ''' <summary>
    ''' Moves a category one place among its siblings. Siblings are first renumbered 0, 10, 20 by
    ''' position, then the category swaps ViewOrder with its neighbour. With A, B, C and B moving up
    ''' (-1), B gets 0 and A gets 10. All siblings are saved even when no swap happens, so the
    ''' renumbering is stored too.
    ''' </summary>
    Public Sub UpdateCategoryOrder(ByVal objfaqcategory As CategoryInfo, ByVal intend As Integer)
        If (objfaqcategory Is Nothing) Then Exit Sub

        Dim ctrl As New RALRORA.Modules.DNNArticle.CategoryController
        Dim f As ArrayList = ctrl.GetByParent(objfaqcategory.ModuleID, objfaqcategory.ParentID)
        Dim [of] As CategoryInfo = Nothing
        Dim ol As CategoryInfo = Nothing
        Dim ocur As CategoryInfo = Nothing
        Dim o As CategoryInfo
        For Each o In f
            o.ViewOrder = (f.IndexOf(o) * 10)
            If (o.ItemID = objfaqcategory.ItemID) Then
                ocur = o
                ' Remembers the neighbours before and after. At either end the missing one stays
                ' Nothing, and a move in that direction does nothing.
                If f.IndexOf(o) > 0 Then [of] = CType(f(f.IndexOf(o) - 1), CategoryInfo)
                If f.IndexOf(o) < f.Count - 1 Then ol = CType(f(f.IndexOf(o) + 1), CategoryInfo)
            End If
        Next

        If intend = -1 AndAlso Not [of] Is Nothing And Not ocur Is Nothing Then
            Dim tort As Integer = [of].ViewOrder
            [of].ViewOrder = ocur.ViewOrder
            ocur.ViewOrder = tort
        End If
        If intend = 1 AndAlso Not ol Is Nothing And Not ocur Is Nothing Then
            Dim tort As Integer = ol.ViewOrder
            ol.ViewOrder = ocur.ViewOrder
            ocur.ViewOrder = tort
        End If
        Dim oupd As CategoryInfo
        For Each oupd In f
            Update(oupd)
        Next
    End Sub
End Class
