' Declares the abstract data layer of the article module. It is a base class whose one shared
' instance is built through DotNetNuke's reflection helper before the class is first used. Its
' must-override members list the reads and writes on articles, categories, comments, ratings,
' files, pages, tags, subscriptions, versions, translations and actions. Callers reach the object
' only through Instance and call the abstract members on it, so the concrete subclass chosen by
' the reflection helper decides how each call reaches storage. Reads hand back an IDataReader, and
' writes are Subs or Functions returning an Integer. The one provider reference is the only state
' kept here.
#Region " Namespaces "

Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
Imports DotNetNuke

#End Region

''' <summary>
''' Being MustInherit, this class is never built directly; the reflection helper has to yield a
''' concrete subclass that overrides every abstract member below, or the cast in CreateProvider
''' cannot succeed.
''' </summary>
Public MustInherit Class DataProvider

#Region "Shared/Static Methods"

    ' singleton reference to the instantiated object
    Private Shared objProvider As DataProvider = Nothing

    ' constructor
    Shared Sub New()
        ' A shared constructor runs once per application domain, before the first access to
        ' Instance, so the provider is in place by the time any caller asks for it; if creation
        ' throws here, the type initializer fails and every later use of the class raises
        ' TypeInitializationException.
        CreateProvider()
    End Sub

    ' dynamically create provider
    Private Shared Sub CreateProvider()
        ' Passes the "data" provider type, the module's namespace and an empty assembly name to
        ' DotNetNuke's reflection helper, which picks and builds the concrete class; CType then
        ' demands that the result derive from DataProvider, otherwise an InvalidCastException is
        ' raised inside the shared constructor.
        objProvider = CType(Framework.Reflection.CreateObject("data", "RALRORA.Modules.DNNArticle", ""), DataProvider)
    End Sub

    ' return the provider
    Public Shared Shadows Function Instance() As DataProvider
        ' Every caller shares this one object for the life of the application domain, so
        ' concurrent requests reach the same instance and any per-call state has to live inside
        ' the overriding method rather than in fields of the provider.
        Return objProvider
    End Function

#End Region

#Region "Abstract methods"

    ''' <summary>
    ''' Article lists for one module, ordered by the ViewOrder text; the two-argument form carries
    ''' no approval choice, while the three-argument form lets the caller pass one.
    ''' </summary>
    Public MustOverride Function GetDNNArticles(ByVal ModuleId As Integer, ByVal ViewOrder As String) As IDataReader
Public MustOverride Function GetDNNArticles(ByVal ModuleId As Integer, ByVal ViewOrder As String, ByVal Approve As Boolean) As IDataReader
    ''' <summary>
    ''' Same pair of forms keyed by category instead of module; the approval parameter is spelled
    ''' Approved here but Approve in the module overload.
    ''' </summary>
    Public MustOverride Function GetDNNArticlesByCategoryID(ByVal Categoryid As Integer, ByVal ViewOrder As String) As IDataReader
    Public MustOverride Function GetDNNArticlesByCategoryID(ByVal Categoryid As Integer, ByVal ViewOrder As String, ByVal Approved As Boolean) As IDataReader
    ''' <summary>
    ''' Portal-wide listing, offered only in the form that takes the approval flag.
    ''' </summary>
    Public MustOverride Function GetDNNArticlesByPortalID(ByVal PortalID As Integer, ByVal ViewOrder As String, ByVal Approved As Boolean) As IDataReader

    ''' <summary>
    ''' The GetAllDNNArticles overloads take exactly the same parameter lists as the GetDNNArticles
    ''' overloads above, pair for pair.
    ''' </summary>
    Public MustOverride Function GetAllDNNArticles(ByVal ModuleId As Integer, ByVal ViewOrder As String) As IDataReader
    Public MustOverride Function GetAllDNNArticles(ByVal ModuleId As Integer, ByVal ViewOrder As String, ByVal Approve As Boolean) As IDataReader
    Public MustOverride Function GetAllDNNArticlesByCategoryID(ByVal Categoryid As Integer, ByVal ViewOrder As String) As IDataReader
    Public MustOverride Function GetAllDNNArticlesByCategoryID(ByVal Categoryid As Integer, ByVal ViewOrder As String, ByVal Approved As Boolean) As IDataReader

    ''' <summary>
    ''' Two single-article lookups: one scoped by module and item, one by item ID alone.
    ''' </summary>
    Public MustOverride Function GetDNNArticle(ByVal ModuleId As Integer, ByVal ItemId As Integer) As IDataReader
    Public MustOverride Function GetDNNArticleByItemID(ByVal ItemId As Integer) As IDataReader
''' <summary>
''' Takes the whole article record as positional arguments and returns an Integer; UpdateDNNArticle
''' repeats the same list with ItemId inserted after ModuleId, so both declarations and every
''' override must change together, and swapping two same-typed arguments such as the Date fields
''' still compiles but stores wrong values.
''' </summary>
Public MustOverride Function AddDNNArticle(ByVal ModuleId As Integer,ByVal Content As String, ByVal UserId As Integer, ByVal createdByDate As Date, ByVal CategoryID As Integer, ByVal URL As String, ByVal Title As String, ByVal Description As String, ByVal ViewOrder As Integer, ByVal ViewRoles As String, ByVal Clicks As Integer, ByVal VoteTotal As Integer, ByVal VoteNumber As Integer, ByVal CommentNumber As Integer, ByVal ApprovedByUser As Integer, ByVal ApprovedDate As Date, ByVal IsApproved As Boolean, ByVal Tags As String, ByVal ExpireDate As Date, ByVal SEOTitle As String, ByVal SEODescription As String, ByVal SEOTags As String, ByVal Featured As Boolean, ByVal ReleatedURL As String, ByVal ExtraFields As String, ByVal PublishDate As Date, ByVal UpdateDate As Date, ByVal Pagenumber As Integer, ByVal RelatedEntryID As Integer) As Integer
Public MustOverride Sub UpdateDNNArticle(ByVal ModuleId As Integer, ByVal ItemId As Integer,ByVal Content As String, ByVal UserId As Integer, ByVal createdByDate As Date, ByVal CategoryID As Integer, ByVal URL As String, ByVal Title As String, ByVal Description As String, ByVal ViewOrder As Integer, ByVal ViewRoles As String, ByVal Clicks As Integer, ByVal VoteTotal As Integer, ByVal VoteNumber As Integer, ByVal CommentNumber As Integer, ByVal ApprovedByUser As Integer, ByVal ApprovedDate As Date, ByVal IsApproved As Boolean, ByVal Tags As String, ByVal ExpireDate As Date, ByVal SEOTitle As String, ByVal SEODescription As String, ByVal SEOTags As String, ByVal Featured As Boolean, ByVal ReleatedURL As String, ByVal ExtraFields As String, ByVal PublishDate As Date, ByVal UpdateDate As Date, ByVal Pagenumber As Integer, ByVal RelatedEntryID As Integer)
    ''' <summary>
    ''' Deletion needs both the module and the item ID.
    ''' </summary>
    Public MustOverride Sub DeleteDNNArticle(ByVal ModuleId As Integer, ByVal ItemId As Integer)

    ''' <summary>
    ''' Title lookup is scoped to one module.
    ''' </summary>
    Public MustOverride Function GetDNNArticlesByTitle(ByVal ModuleId As Integer, ByVal Title As String) As IDataReader
    ''' <summary>
    ''' Argument order here is item first, then module, the reverse of GetDNNArticle; both are
    ''' Integer, so a swapped call compiles without complaint.
    ''' </summary>
    Public MustOverride Function GetCategory(ByVal itemID As Integer, ByVal moduleId As Integer) As IDataReader
    ''' <summary>
    ''' ListCategory takes no filter at all.
    ''' </summary>
    Public MustOverride Function ListCategory() As IDataReader
    Public MustOverride Function GetCategoryByModules(ByVal moduleID As Integer, ByVal ViewOrder As String) As IDataReader
    ''' <summary>
    ''' Children of one parent inside a module, ordered by the ViewORder text.
    ''' </summary>
    Public MustOverride Function GetCategoryByParent(ByVal ModuleID As Integer, ByVal ParentID As Integer, ByVal ViewORder As String) As IDataReader
    ''' <summary>
    ''' Parent and level are passed separately and nothing here derives one from the other, so the
    ''' caller keeps them consistent; unlike articles, the creator is a String here.
    ''' </summary>
    Public MustOverride Function AddCategory(ByVal moduleID As Integer, ByVal imagePath As String, ByVal title As String, ByVal description As String, ByVal viewOrder As Integer, ByVal createdDate As DateTime, ByVal createdByUser As String, ByVal parentid As Integer, ByVal level As Integer, ByVal Moderator As String, ByVal IsAutoApprove As Boolean, ByVal IsEmailNotification As Boolean, ByVal EmailAddress As String, ByVal ViewRoles As String, ByVal AddRoles As String, ByVal categorylink As String) As Integer
    ''' <summary>
    ''' Same list as AddCategory with the category's itemID put first; it is declared as a Sub, so
    ''' it returns nothing.
    ''' </summary>
    Public MustOverride Sub UpdateCategory(ByVal itemID As Integer, ByVal moduleID As Integer, ByVal imagePath As String, ByVal title As String, ByVal description As String, ByVal viewOrder As Integer, ByVal createdDate As DateTime, ByVal createdByUser As String, ByVal parentid As Integer, ByVal level As Integer, ByVal Moderator As String, ByVal IsAutoApprove As Boolean, ByVal IsEmailNotification As Boolean, ByVal EmailAddress As String, ByVal ViewRoles As String, ByVal AddRoles As String, ByVal categorylink As String)
    Public MustOverride Sub DeleteCategory(ByVal itemID As Integer)

    ''' <summary>
    ''' Module lookups by portal and tab, or by portal alone.
    ''' </summary>
    Public MustOverride Function GetModules(ByVal portalid As Integer, ByVal tabid As Integer) As IDataReader
    Public MustOverride Function GetModulesPortal(ByVal portalid As Integer) As IDataReader

    ''' <summary>
    ''' Comment reads by comment ID, by article, by module, or over all comments through
    ''' ListDNNArticleComment.
    ''' </summary>
    Public MustOverride Function GetDNNArticleComment(ByVal commentID As Integer) As IDataReader
    Public MustOverride Function ListDNNArticleComment() As IDataReader
    Public MustOverride Function GetDNNArticleCommentByDNNArticle(ByVal itemID As Integer) As IDataReader
    Public MustOverride Function GetDNNArticleCommentByModuleID(ByVal moduleid As Integer) As IDataReader
    Public MustOverride Function AddDNNArticleComment(ByVal DNNArticleID As Integer, ByVal createdByUser As String, ByVal createdDate As DateTime, ByVal title As String, ByVal comment As String, ByVal rating As Integer, ByVal createdUserIP As String, ByVal hidden As Boolean, ByVal createdbyuserid As Integer, ByVal email As String, ByVal website As String) As Integer
    ''' <summary>
    ''' The second parameter, myCMSID, sits where AddDNNArticleComment takes DNNArticleID; the rest
    ''' of the list matches the add call in the same order.
    ''' </summary>
    Public MustOverride Sub UpdateDNNArticleComment(ByVal commentID As Integer, ByVal myCMSID As Integer, ByVal createdByUser As String, ByVal createdDate As DateTime, ByVal title As String, ByVal comment As String, ByVal rating As Integer, ByVal createdUserIP As String, ByVal hidden As Boolean, ByVal createdbyuserid As Integer, ByVal email As String, ByVal website As String)
    Public MustOverride Sub DeleteDNNArticleComment(ByVal commentID As Integer)
    ''' <summary>
    ''' Two per-module comment filters that differ only in whether the second Integer is a UserID or
    ''' an AuthorID.
    ''' </summary>
    Public MustOverride Function GetDNNArticleCommentByModuleIDUserID(ByVal moduleid As Integer, ByVal UserID As Integer) As IDataReader
    Public MustOverride Function GetDNNArticleCommentByModuleIDAuthorID(ByVal moduleid As Integer, ByVal AuthorID As Integer) As IDataReader

    ''' <summary>
    ''' Rating rows can be read by article, by user, or by the pair of both.
    ''' </summary>
    Public MustOverride Function GetDNNArticleUserRatingByArticle(ByVal articleid As Integer) As IDataReader
    Public MustOverride Function GetDNNArticleUserRatingByUser(ByVal userid As Integer) As IDataReader
    Public MustOverride Function GetDNNArticleUserRating(ByVal articleid As Integer, ByVal userid As Integer) As IDataReader
    Public MustOverride Sub AddDNNArticleUserRating(ByVal ArticleID As Integer, ByVal UserID As Integer, ByVal Rating As Integer)
    ''' <summary>
    ''' The update names the row by ItemID and also repeats ArticleID and UserID, while the delete
    ''' below needs only ItemID.
    ''' </summary>
    Public MustOverride Sub UpdateDNNArticleUserRating(ByVal ArticleID As Integer, ByVal ItemID As Integer, ByVal UserID As Integer, ByVal Rating As Integer)
    Public MustOverride Sub DeleteDNNArticleUserRating(ByVal ItemID As Integer)

    ''' <summary>
    ''' Unlike the page add further down, the file add takes the ItemId from the caller and returns
    ''' nothing.
    ''' </summary>
    Public MustOverride Function GetDNNArticleFileByArticle(ByVal ArticleId As Integer) As IDataReader
    Public MustOverride Function GetDNNArticleFile(ByVal ItemId As Integer) As IDataReader
    Public MustOverride Sub AddDNNArticleFile(ByVal ArticleID As Integer, ByVal ItemId As Integer, ByVal URL As String, ByVal Title As String, ByVal ViewOrder As Integer, ByVal ViewRoles As String)
    Public MustOverride Sub UpdateDNNArticleFile(ByVal ArticleID As Integer, ByVal ItemId As Integer, ByVal URL As String, ByVal Title As String, ByVal ViewOrder As Integer, ByVal ViewRoles As String)
    Public MustOverride Sub DeleteDNNArticleFile(ByVal ItemId As Integer)

    Public MustOverride Function GetDNNArticlePageByArticle(ByVal ArticleId As Integer) As IDataReader
    ''' <summary>
    ''' The page-by-module read also takes a user ID.
    ''' </summary>
    Public MustOverride Function GetDNNArticlePageByModule(ByVal moduleid As Integer, ByVal userid As Integer) As IDataReader
    Public MustOverride Function GetDNNArticlePage(ByVal ItemId As Integer) As IDataReader
    ''' <summary>
    ''' Fetches one page of an article by its page number rather than by row ID.
    ''' </summary>
    Public MustOverride Function GetDNNArticlePageByNumber(ByVal ArticleID As Integer, ByVal Page As Integer) As IDataReader
    ''' <summary>
    ''' Takes ItemId like the update and still returns an Integer; the language page add below omits
    ''' ItemId.
    ''' </summary>
    Public MustOverride Function AddDNNArticlePage(ByVal ArticleID As Integer, ByVal ItemId As Integer, ByVal Content As String, ByVal page As Integer, ByVal title As String) As Integer
    Public MustOverride Sub UpdateDNNArticlePage(ByVal ArticleID As Integer, ByVal ItemId As Integer, ByVal Content As String, ByVal page As Integer, ByVal title As String)
    Public MustOverride Sub DeleteDNNArticlePage(ByVal ItemId As Integer)

    ''' <summary>
    ''' Tag reads per module, optionally with usage counts and a MinNumber threshold that the caller
    ''' supplies.
    ''' </summary>
    Public MustOverride Function GetDNNArticleTags(ByVal ModuleId As Integer) As IDataReader
    Public MustOverride Function GetDNNArticleTagsNumber(ByVal ModuleId As Integer) As IDataReader
    Public MustOverride Function GetDNNArticleTagsNumberMinNumber(ByVal ModuleId As Integer, ByVal MinNumber As Integer) As IDataReader
    Public MustOverride Function GetDNNArticleTag(ByVal ModuleId As Integer, ByVal ItemId As Integer) As IDataReader
    Public MustOverride Function GetDNNArticleTagByName(ByVal ModuleId As Integer, ByVal name As String) As IDataReader
    Public MustOverride Function AddDNNArticleTag(ByVal ModuleID As Integer, ByVal Tag As String) As Integer
    Public MustOverride Sub UpdateDNNArticleTag(ByVal ModuleID As Integer, ByVal ItemId As Integer, ByVal Tag As String)
    ''' <summary>
    ''' Tag deletion is keyed by module and item together.
    ''' </summary>
    Public MustOverride Sub DeleteDNNArticleTag(ByVal ModuleID As Integer, ByVal ItemId As Integer)
    Public MustOverride Function GetDNNArticleTagsByArticleID(ByVal ArticleId As Integer) As IDataReader
    Public MustOverride Function GetDNNArticleTagsNumberByArticle(ByVal ModuleID As Integer, ByVal ArticleId As Integer) As IDataReader
    ''' <summary>
    ''' Articles carrying one tag, with the ordering text and approval flag the caller chooses.
    ''' </summary>
    Public MustOverride Function GetDNNArticleTagInArticleByTagID(ByVal moduleid As Integer, ByVal TagId As Integer, ByVal vieworder As String, ByVal approved As Boolean) As IDataReader
    ''' <summary>
    ''' The tag-to-article link is removed and added by the (TagID, ArticleID) pair, independent of
    ''' the tag row itself.
    ''' </summary>
    Public MustOverride Sub DeleteDNNArticleTagInArticle(ByVal TagID As Integer, ByVal ArticleID As Integer)
    Public MustOverride Sub AddDNNArticleTagInArticle(ByVal TagID As Integer, ByVal ArticleID As Integer)
    ''' <summary>
    ''' Count-with-threshold read scoped to a category instead of a module.
    ''' </summary>
    Public MustOverride Function GetDNNArticleTagsNumberMinNumberByCategory(ByVal CategoryID As Integer, ByVal MinNumber As Integer) As IDataReader

    ''' <summary>
    ''' Category assignments are link rows keyed by the (categoryid, articleid) pair, so an article
    ''' can hold several categories.
    ''' </summary>
    Public MustOverride Sub AddDNNArticleCategories(ByVal categoryid As Integer, ByVal articleid As Integer)
    Public MustOverride Sub DeleteDNNArticleCategories(ByVal categoryid As Integer, ByVal articleid As Integer)
    Public MustOverride Function GetDNNArticleCategoriesByArticleID(ByVal ArticleID As Integer) As IDataReader
    Public MustOverride Function GetArticleAssignedCategories(ByVal CategoryID As Integer, ByVal ArticleID As Integer) As IDataReader
    ''' <summary>
    ''' Moves articles from one category ID to another in a single call.
    ''' </summary>
    Public MustOverride Sub MoveArticles(ByVal fromcategory As Integer, ByVal tocategory As Integer)

    ''' <summary>
    ''' Item-then-module order again, as in GetCategory.
    ''' </summary>
    Public MustOverride Function GetExtraField(ByVal itemID As Integer, ByVal moduleId As Integer) As IDataReader
    Public MustOverride Function ListExtraField() As IDataReader
    Public MustOverride Function GetExtraFieldByModules(ByVal moduleID As Integer) As IDataReader
    Public MustOverride Function AddExtraField(ByVal moduleID As Integer, ByVal content As String, ByVal type As String, ByVal viewOrder As Integer) As Integer
    Public MustOverride Sub UpdateExtraField(ByVal itemID As Integer, ByVal moduleID As Integer, ByVal content As String, ByVal type As String, ByVal viewOrder As Integer)
    Public MustOverride Sub DeleteExtraField(ByVal itemID As Integer)

    ''' <summary>
    ''' The query text is handed to the implementation unchanged; the second overload adds a begin
    ''' and end date.
    ''' </summary>
    Public MustOverride Function GetDNNArticlesBySQL(ByVal SQL As String) As IDataReader
    Public MustOverride Function GetDNNArticlesBySQL(ByVal SQL As String, BeginDate As Date, EndDate As Date) As IDataReader
    Public MustOverride Function GetRelatedArticles(ByVal ArticleID As Integer) As IDataReader
    ''' <summary>
    ''' Related-article links are pairs of article IDs.
    ''' </summary>
    Public MustOverride Sub AddRelatedArticle(ByVal Articleid As Integer, ByVal RArticleid As Integer)
    Public MustOverride Sub DeleteRelatedArticle(ByVal Articleid As Integer, ByVal RArticleid As Integer)

    Public MustOverride Function GetDNNArticleTagCSSs(ByVal ModuleId As Integer) As IDataReader
    Public MustOverride Function GetDNNArticleTagCSS(ByVal ModuleId As Integer, ByVal ItemId As Integer) As IDataReader
    ''' <summary>
    ''' Each tag style row carries a MinNumber and MaxNumber; nothing in these declarations requires
    ''' MinNumber not to exceed MaxNumber or ranges not to overlap.
    ''' </summary>
    Public MustOverride Sub AddDNNArticleTagCSS(ByVal ModuleID As Integer, ByVal MinNumber As Integer, ByVal MaxNumber As Integer, ByVal TagCSS As String)
    Public MustOverride Sub UpdateDNNArticleTagCSS(ByVal ModuleID As Integer, ByVal ItemId As Integer, ByVal MinNumber As Integer, ByVal MaxNumber As Integer, ByVal TagCSS As String)
    Public MustOverride Sub DeleteDNNArticleTagCSS(ByVal ModuleID As Integer, ByVal ItemId As Integer)

    Public MustOverride Function GetDNNArticleSubscribes(ByVal ModuleId As Integer) As IDataReader
    ''' <summary>
    ''' A subscription is identified by the module, user and category triple; add and delete take
    ''' the same triple.
    ''' </summary>
    Public MustOverride Function GetDNNArticleSubscribe(ByVal ModuleId As Integer, ByVal UserID As Integer, ByVal CategoryID As Integer) As IDataReader
    Public MustOverride Function GetDNNArticleSubscribeByUser(ByVal ModuleID As Integer, ByVal UserID As Integer) As IDataReader
    Public MustOverride Sub AddDNNArticleSubscribe(ByVal ModuleId As Integer, ByVal UserID As Integer, ByVal Categoryid As Integer)
    Public MustOverride Sub DeleteDNNArticleSubscribe(ByVal ModuleId As Integer, ByVal UserID As Integer, ByVal Categoryid As Integer)
    ''' <summary>
    ''' Clears subscriptions for a whole module in one call.
    ''' </summary>
    Public MustOverride Sub DeleteDNNArticleSubscribeByModule(ByVal ModuleId As Integer)

    Public MustOverride Function GetDNNArticleVersions(ByVal ArticleID As Integer) As IDataReader
    Public MustOverride Function GetDNNArticleVersion(ByVal ItemID As Integer) As IDataReader
    ''' <summary>
    ''' VersionNumber comes from the caller; no numbering is derived in these declarations.
    ''' </summary>
    Public MustOverride Function AddDNNArticleVersion(ByVal ArticleID As Integer, ByVal ArticleContent As String, ByVal VersionNumber As Integer, ByVal createdByDate As Date) As Integer
    Public MustOverride Sub UpdateDNNArticleVersion(ByVal ArticleID As Integer, ByVal itemid As Integer, ByVal ArticleContent As String, ByVal VersionNumber As Integer, ByVal createdByDate As Date)
    Public MustOverride Sub DeleteDNNArticleVersion(ByVal ArticleID As Integer, ByVal ItemId As Integer)

    Public MustOverride Function GetDNNArticleLanguages(ByVal ArticleID As Integer) As IDataReader
    ''' <summary>
    ''' One translation is picked by article ID plus the language text.
    ''' </summary>
    Public MustOverride Function GetDNNArticleLanguage(ByVal ArticleID As Integer, ByVal language As String) As IDataReader
    ''' <summary>
    ''' CreatedByUser is an Integer here, unlike the String creator on categories and comments.
    ''' </summary>
    Public MustOverride Function AddDNNArticleLanguage(ByVal ArticleID As Integer, ByVal Content As String, ByVal CreatedByUser As Integer, ByVal CreatedDate As DateTime, ByVal Title As String, ByVal Description As String, ByVal Tags As String, ByVal SEOTitle As String, ByVal SEODescription As String, ByVal SEOTags As String, ByVal Language As String, ByVal PageNumber As Integer) As Integer
    Public MustOverride Sub UpdateDNNArticleLanguage(ByVal ArticleID As Integer, ByVal ItemID As Integer, ByVal Content As String, ByVal CreatedByUser As Integer, ByVal CreatedDate As DateTime, ByVal Title As String, ByVal Description As String, ByVal Tags As String, ByVal SEOTitle As String, ByVal SEODescription As String, ByVal SEOTags As String, ByVal Language As String, ByVal PageNumber As Integer)
    Public MustOverride Sub DeleteDNNArticleLanguage(ByVal ItemID As Integer)

    ''' <summary>
    ''' Translated pages hang off the translation row's LanguageArticleID, not the base article ID.
    ''' </summary>
    Public MustOverride Function GetDNNArticleLanguagePageByArticle(ByVal LanguageArticleID As Integer) As IDataReader
    Public MustOverride Function GetDNNArticleLanguagePage(ByVal ItemId As Integer) As IDataReader
    Public MustOverride Function GetDNNArticleLanguagePageByNumber(ByVal LanguageArticleID As Integer, ByVal Page As Integer) As IDataReader
    Public MustOverride Function AddDNNArticleLanguagePage(ByVal LanguageArticleID As Integer, ByVal Content As String, ByVal page As Integer, ByVal title As String) As Integer
    Public MustOverride Sub UpdateDNNArticleLanguagePage(ByVal LanguageArticleID As Integer, ByVal ItemId As Integer, ByVal Content As String, ByVal page As Integer, ByVal title As String)
    Public MustOverride Sub DeleteDNNArticleLanguagePage(ByVal ItemId As Integer)

    Public MustOverride Function GetDNNArticleLanguageVersions(ByVal LanguageArticleID As Integer) As IDataReader
    Public MustOverride Function GetDNNArticleLanguageVersion(ByVal ItemID As Integer) As IDataReader
    ''' <summary>
    ''' Versions of a translation mirror the article version members, keyed by LanguageArticleID.
    ''' </summary>
    Public MustOverride Function AddDNNArticleLanguageVersion(ByVal LanguageArticleID As Integer, ByVal ArticleContent As String, ByVal VersionNumber As Integer, ByVal createdByDate As Date) As Integer
    Public MustOverride Sub UpdateDNNArticleLanguageVersion(ByVal LanguageArticleID As Integer, ByVal itemid As Integer, ByVal ArticleContent As String, ByVal VersionNumber As Integer, ByVal createdByDate As Date)
    Public MustOverride Sub DeleteDNNArticleLanguageVersion(ByVal LanguageArticleID As Integer, ByVal ItemId As Integer)

    ''' <summary>
    ''' Category translation members put the verb last in their names; the add returns an Integer
    ''' and the update takes the itemid first.
    ''' </summary>
    Public MustOverride Function CategoryLanguageAdd(ByVal CategoryID As Integer, ByVal Title As String, ByVal Description As String, ByVal language As String) As Integer
    Public MustOverride Sub CategoryLanguageUpdate(ByVal itemid As Integer, ByVal CategoryID As Integer, ByVal Title As String, ByVal Description As String, ByVal language As String)
    Public MustOverride Function CategoryLanguageGet(ByVal itemid As Integer) As IDataReader
    Public MustOverride Function CategoryLanguageGetByLanguage(ByVal categoryid As Integer, ByVal language As String) As IDataReader
    Public MustOverride Function CategoryLanguageGetByCategory(ByVal categoryid As Integer) As IDataReader
    Public MustOverride Sub CategoryLanguageDelete(ByVal itemid As Integer)

    ''' <summary>
    ''' AddSMAction returns an Integer, and DeleteSMAction removes a row by its itemid.
    ''' </summary>
    Public MustOverride Function AddSMAction(ByVal RelatedId As Integer, ByVal ActionTypID As Integer, ByVal ActionText As String, ByVal ActionDate As Date, ByVal UserID As Integer) As Integer
    Public MustOverride Sub DeleteSMAction(ByVal itemid As Integer)

#End Region

End Class
