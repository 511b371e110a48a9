Imports System.ComponentModel
Imports System.Globalization
Imports DotNetNuke.Entities.Users
Imports Pelviza.DNN.Modules.ModuleWorkflows.Business
Imports Pelviza.DNN.Services
Imports Blog = DotNetNuke.Modules.Blog

Namespace Providers

    ''' <summary>
    ''' The module flows of the blog module: its Blog List definition holds the users' blogs (a blog's
    ''' author is its owner), its View Blog definition the entries (query and edit key of an entry,
    ''' comments on it). Both give the portal's categories, so either may be the categories module.
    ''' </summary>
    Public MustInherit Class BlogFlowBase(Of T)
        Inherits ModuleFLow(Of T)

        ''' <summary>
        ''' Blog and entry modules hold lists of items, whereas HtmlTextModuleFlow answers False.
        ''' Both concrete blog flows inherit this answer.
        ''' </summary>
        Public Overrides Function HasItems() As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Each call creates a new BlogConverterProvider, which holds no fields, so any instance
        ''' works the same.
        ''' </summary>
        Public Overrides Function GetConverterProvider() As IConverterProvider
            Return New BlogConverterProvider
        End Function

        ''' <summary>
        ''' Adds the workflow's CategoryInfo as a content type alongside the flow's own item type.
        ''' This is why either blog flow can supply the categories.
        ''' </summary>
        Public Overrides Function GetAdditionalContentTypes() As List(Of Type)
            Return New List(Of Type)(New Type() {GetType(CategoryInfo)})
        End Function

        Public Overrides Function GetModuleController(ByVal objType As Type) As IModuleController
            ' Requests for CategoryInfo go to BlogCategoriesController, and every other type falls
            ' through to the base flow.
            If objType Is GetType(CategoryInfo) Then
                Return New BlogCategoriesController
            End If
            Return MyBase.GetModuleController(objType)
        End Function

    End Class

    Public Class BlogModuleFlow
        Inherits BlogFlowBase(Of Blog.BlogInfo)

        Public Overrides Function GetModuleController() As IModuleController(Of Blog.BlogInfo)
            Return New BlogsController
        End Function

    End Class

    Public Class BlogEntryModuleFlow
        Inherits BlogFlowBase(Of Blog.EntryInfo)

        Public Overrides Function GetModuleController() As IModuleController(Of Blog.EntryInfo)
            Return New BlogEntriesController
        End Function

    End Class

    ''' <summary>The items of the portal the blog module is in, reached by the module's keys.</summary>
    Public MustInherit Class BlogControllerBase(Of T)
        Inherits ModuleControllerBase(Of T)

        ''' <summary>
        ''' Looks up the module's portal. When GetModule returns Nothing, the lookup falls back to
        ''' NukeHelper.PortalId, so every caller still gets a portal to query.
        ''' </summary>
        Protected Shared Function PortalOf(ByVal moduleId As Integer) As Integer
            Dim objModule As DotNetNuke.Entities.Modules.ModuleInfo = NukeHelper.ModuleController.GetModule(moduleId, -1)
            Return If(objModule Is Nothing, NukeHelper.PortalId, objModule.PortalID)
        End Function

        ''' <summary>
        ''' Returns the first element of the key as an Integer, or -1 when the key is Nothing or
        ''' empty. CInt also converts numeric strings, so {"12"} gives 12, while a non-numeric first
        ''' element throws InvalidCastException.
        ''' </summary>
        Protected Shared Function Key(ByVal pKey() As Object) As Integer
            Return If(pKey Is Nothing OrElse pKey.Length = 0, -1, CInt(pKey(0)))
        End Function

        Public Overrides Function GetControlKey() As String
            Return ""
        End Function

        ''' <summary>
        ''' Items are shown by their Title property.
        ''' </summary>
        Public Overrides Function GetDisplayProperties() As List(Of String)
            Return New List(Of String)(New String() {"Title"})
        End Function

        ''' <summary>
        ''' Counts by loading the whole list, so the cost grows with the number of blogs, entries or
        ''' categories in the portal.
        ''' </summary>
        Public Overrides Function GetItemsCountG(ByVal moduleID As Integer) As Integer
            Return GetItemsG(moduleID).Count
        End Function

        ''' <summary>
        ''' For blogs and categories, deleting or updating leaves the blog module's data as it is.
        ''' BlogEntriesController overrides both methods.
        ''' </summary>
        Public Overrides Sub DeleteItemG(ByVal item As T)
        End Sub

        Public Overrides Sub UpdateItemG(ByVal item As T)
        End Sub

    End Class

    Public Class BlogsController
        Inherits BlogControllerBase(Of Blog.BlogInfo)

        Public Overrides Function GetQueryString() As String
            Return "BlogID"
        End Function

        Public Overrides Function GetEditControlKey() As String
            Return ""
        End Function

        Public Overrides Function GetEditQueryString() As String
            Return "BlogID"
        End Function

        ''' <summary>
        ''' Returns every blog of the module's portal, not only blogs tied to this module, so blog
        ''' modules in the same portal see the same list.
        ''' </summary>
        Public Overrides Function GetItemsG(ByVal moduleId As Integer) As List(Of Blog.BlogInfo)
            Return New Blog.BlogController().GetBlogs(PortalOf(moduleId))
        End Function

        ''' <summary>
        ''' The blog is picked by Key(pKey) alone, and the -1 from an empty key is passed on to
        ''' GetBlog.
        ''' </summary>
        Public Overrides Function GetItemG(ByVal moduleId As Integer, ByVal ParamArray pKey() As Object) As Blog.BlogInfo
            Return New Blog.BlogController().GetBlog(Key(pKey))
        End Function

        Public Overrides Function AddItemG(ByVal moduleID As Integer, ByVal item As Blog.BlogInfo) As Integer
            ' Writes the portal into the caller's item before adding it, so the object passed in
            ' is changed. The return value is whatever AddBlog returns.
            item.PortalID = PortalOf(moduleID)
            Return New Blog.BlogController().AddBlog(item)
        End Function

        Public Overrides Function GetLastItemG(ByVal moduleID As Integer) As Integer
            ' Takes the last blog in list order, whereas BlogEntriesController takes the first
            ' entry; which one is newest depends on how the blog module orders each list. An empty
            ' list gives -1.
            Dim blogs As List(Of Blog.BlogInfo) = GetItemsG(moduleID)
            Return If(blogs.Count = 0, -1, blogs(blogs.Count - 1).BlogID)
        End Function

    End Class

    Public Class BlogEntriesController
        Inherits BlogControllerBase(Of Blog.EntryInfo)

        Public Overrides Function GetQueryString() As String
            Return "EntryID"
        End Function

        Public Overrides Function GetEditControlKey() As String
            ' Entries open in the Edit_Entry control with EntryID as the query-string key, while
            ' blogs and categories return an empty edit key.
            Return "Edit_Entry"
        End Function

        Public Overrides Function GetEditQueryString() As String
            Return "EntryID"
        End Function

        Public Overrides Function GetItemsG(ByVal moduleId As Integer) As List(Of Blog.EntryInfo)
            ' Returns all entries of the portal, across all its blogs.
            Return New Blog.EntryController().GetEntries(PortalOf(moduleId))
        End Function

        Public Overrides Function GetItemG(ByVal moduleId As Integer, ByVal ParamArray pKey() As Object) As Blog.EntryInfo
            Return New Blog.EntryController().GetEntry(Key(pKey))
        End Function

        Public Overrides Function AddItemG(ByVal moduleID As Integer, ByVal item As Blog.EntryInfo) As Integer
            ' The module is not consulted, so the entry's BlogID must already be set, as Convert
            ' does from a content's ParentID.
            Return New Blog.EntryController().AddEntry(item)
        End Function

        Public Overrides Sub UpdateItemG(ByVal item As Blog.EntryInfo)
            Call New Blog.EntryController().UpdateEntry(item)
        End Sub

        Public Overrides Sub DeleteItemG(ByVal item As Blog.EntryInfo)
            ' Deletes by EntryID alone.
            Call New Blog.EntryController().DeleteEntry(item.EntryID)
        End Sub

        Public Overrides Function GetLastItemG(ByVal moduleID As Integer) As Integer
            Dim entries As List(Of Blog.EntryInfo) = GetItemsG(moduleID)
            ' Takes index 0, not the end of the list, and gives -1 when the portal has no entries.
            Return If(entries.Count = 0, -1, entries(0).EntryID)
        End Function

        ''' <summary>A workflow comment (CommentInfo) on an entry (its ContentId).</summary>
        Public Overrides Sub AddComment(ByVal commentaire As Object)
            ' DirectCast throws InvalidCastException for anything but a Business.CommentInfo.
            ' ContentId is used as the EntryID, which holds because Convert gives an entry's
            ' content the EntryID as its ContentID.
            Dim comment As Business.CommentInfo = DirectCast(commentaire, Business.CommentInfo)
            Dim blogComment As New Blog.CommentInfo
            blogComment.EntryID = comment.ContentId
            blogComment.UserID = comment.UserID
            blogComment.Author = comment.AuthorUserName
            blogComment.Comment = comment.Comment
            Call New Blog.CommentController().AddComment(blogComment)
        End Sub

    End Class

    ''' <summary>The portal's categories, as the workflow's categories.</summary>
    Public Class BlogCategoriesController
        Inherits BlogControllerBase(Of CategoryInfo)

        Public Overrides Function GetQueryString() As String
            Return "CatID"
        End Function

        Public Overrides Function GetEditControlKey() As String
            Return ""
        End Function

        Public Overrides Function GetEditQueryString() As String
            Return "CatID"
        End Function

        Public Overrides Function GetItemsG(ByVal moduleId As Integer) As List(Of CategoryInfo)
            ' Maps each Blog.CategoryInfo to the workflow's CategoryInfo, CatID to CategoryID and
            ' Category to Name. A new list is built on each call.
            Return New Blog.CategoryController().GetCategories(PortalOf(moduleId)).ConvertAll(Function(c) New CategoryInfo With {.CategoryID = c.CatID, .Name = c.Category})
        End Function

        Public Overrides Function GetItemG(ByVal moduleId As Integer, ByVal ParamArray pKey() As Object) As CategoryInfo
            ' Loads the whole category list and returns the first category with the key's ID, or
            ' Nothing when none matches. Key(pKey) is evaluated again for each category compared.
            Return GetItemsG(moduleId).Find(Function(c) c.CategoryID = Key(pKey))
        End Function

        Public Overrides Function AddItemG(ByVal moduleID As Integer, ByVal item As CategoryInfo) As Integer
            ' Only the name and the module's portal are sent, so any CategoryID on the item is not
            ' passed on.
            Return New Blog.CategoryController().AddCategory(New Blog.CategoryInfo With {.PortalID = PortalOf(moduleID), .Category = item.Name})
        End Function

        Public Overrides Function GetLastItemG(ByVal moduleID As Integer) As Integer
            ' Returns the highest ID rather than the list's last element, or -1 when the list is
            ' empty. For example, IDs 3, 7 and 5 give 7.
            Return GetItemsG(moduleID).Select(Function(c) c.CategoryID).DefaultIfEmpty(-1).Max()
        End Function

    End Class

    ''' <summary>Blogs and entries to contents, and contents to entries (a content's parent is the entry's blog).</summary>
    Public Class BlogConverterProvider
        Implements IConverterProvider

        Public ReadOnly Property SourceTypes() As List(Of Type) Implements IConverterProvider.SourceTypes
            Get
                Return New List(Of Type)(New Type() {GetType(Blog.BlogInfo), GetType(Blog.EntryInfo), GetType(ContentInfo)})
            End Get
        End Property

        Public Function GetDestinationTypes(ByVal sourceType As Type) As List(Of Type) Implements IConverterProvider.GetDestinationTypes
            ' A content converts to an entry, and every other type, even one not in SourceTypes,
            ' is given ContentInfo. So BlogInfo maps to ContentInfo but never to EntryInfo.
            Return New List(Of Type)(New Type() {If(sourceType Is GetType(ContentInfo), GetType(Blog.EntryInfo), GetType(ContentInfo))})
        End Function

        Public Function GetConverter(ByVal sourceType As Type, ByVal destType As Type) As TypeConverter Implements IConverterProvider.GetConverter
            ' The pair must match both lists: BlogInfo to ContentInfo yields a BlogConverter,
            ' while BlogInfo to EntryInfo yields Nothing.
            If SourceTypes.Contains(sourceType) AndAlso GetDestinationTypes(sourceType).Contains(destType) Then
                Return New BlogConverter
            End If
            Return Nothing
        End Function

        Public Function GetConverter(Of T As Class, Y As Class)() As Converter(Of T, Y) Implements IConverterProvider.GetConverter
            ' Skips the pair check of the other overload. The result goes through TryCast to Y, so
            ' asking for a Y that Convert does not produce gives Nothing rather than an error.
            Return Function(value As T) TryCast(Convert(value), Y)
        End Function

        ''' <summary>
        ''' Picks the direction by the runtime type of value, trying BlogInfo, then EntryInfo, then
        ''' ContentInfo. Any other type throws InvalidCastException at the DirectCast, and Nothing
        ''' fails at the first field read after it.
        ''' </summary>
        Public Shared Function Convert(ByVal value As Object) As Object
            Dim blogItem As Blog.BlogInfo = TryCast(value, Blog.BlogInfo)
            If blogItem IsNot Nothing Then
                Dim content As New ContentInfo
                content.ContentID = blogItem.BlogID
                content.Title = blogItem.Title
                content.AuthorID = blogItem.UserID
                ' A blog has no draft state here, so its content is always Published.
                content.Status = StatusType.Published
                Return content
            End If
            Dim entry As Blog.EntryInfo = TryCast(value, Blog.EntryInfo)
            If entry IsNot Nothing Then
                Dim content As New ContentInfo
                content.ContentID = entry.EntryID
                ' ParentID carries the blog, and the reverse branch reads it back into BlogID, so
                ' a content keeps its blog through a round trip.
                content.ParentID = entry.BlogID
                content.Title = entry.Title
                content.ContentText = entry.Entry
                content.CreatedDate = entry.AddedDate
                ' Both dates come from AddedDate.
                content.LastUpdate = entry.AddedDate
                content.Status = If(entry.Published, StatusType.Published, StatusType.Draft)
                ' Makes one GetBlog call per entry to take the author from the blog's owner. If
                ' the blog is not found, AuthorID keeps its default.
                Dim owner As Blog.BlogInfo = New Blog.BlogController().GetBlog(entry.BlogID)
                If owner IsNot Nothing Then
                    content.AuthorID = owner.UserID
                End If
                Return content
            End If
            Dim source As ContentInfo = DirectCast(value, ContentInfo)
            Dim result As New Blog.EntryInfo
            ' EntryID is left unset, so the result describes a new entry. Published follows
            ' IsApproved, not Status.
            result.BlogID = source.ParentID
            result.Title = source.Title
            result.Entry = source.ContentText
            result.Published = source.IsApproved
            result.AddedDate = source.CreatedDate
            Return result
        End Function

        Private Class BlogConverter
            Inherits TypeConverter

            ''' <summary>
            ''' Ignores destinationType and culture, so the direction of conversion comes from the
            ''' value's type alone.
            ''' </summary>
            Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
                Return BlogConverterProvider.Convert(value)
            End Function
        End Class

    End Class

End Namespace
