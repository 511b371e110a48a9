' Declares the abstract data-access contract for the publishing module and the one provider object
' that carries it out. A shared constructor builds that object once through the DotNetNuke
' reflection helper, and Instance hands the same object to every caller. All other members are
' MustOverride and grouped by region per entity or link table: tags, issues, images, categories,
' authors, article links, articles, tasks, callouts, settings, content types, video files and
' not-found messages. Most Get calls return an IDataReader, most Add functions return an Integer,
' and updates and deletes are Subs. Lists of IDs travel as single Strings. Localized entities
' carry Locale and SiblingID, have overloads ending in AllLocales, DefaultLocale and
' CurrentLocale, and have ForNewLocales methods.
Namespace DAL

    ''' <summary>
    ''' MustInherit, so only a subclass can be created, and CreateProvider's cast requires that
    ''' subclass to inherit from here. Every MustOverride member below must be overridden by each
    ''' concrete provider. Adding or changing any signature here therefore stops every provider from
    ''' compiling until it matches. Overloads that differ only by argument count are common here, so
    ''' a call resolves by count and type, never by name.
    ''' </summary>
    Public MustInherit Class DataProvider

#Region " Shared/Static Methods "

        ' singleton reference to the instantiated object 
        Private Shared objProvider As DataProvider = Nothing

        ' constructor
        Shared Sub New()
            ' The runtime runs a shared constructor once per application domain, and does so
            ' before the first access to any shared member, so Instance cannot be reached before
            ' CreateProvider has finished. If CreateProvider throws, the type initializer fails.
            ' Every later use of DataProvider then raises TypeInitializationException, and nothing
            ' retries the creation.
            CreateProvider()
        End Sub

        ' dynamically create provider
        Private Shared Sub CreateProvider()
            ' The concrete class is not named in code. DotNetNuke reads the default provider
            ' configured under "data" and appends its name to this namespace. For example, a
            ' default provider named SqlDataProvider yields the type
            ' RalroRio.DNN.Modules.Publishing.DAL.SqlDataProvider. A provider class must therefore
            ' sit in exactly this namespace, and the empty assembly argument means no assembly
            ' name is added to the type name. CType throws InvalidCastException if the created
            ' object does not inherit DataProvider.
            objProvider = CType(DotNetNuke.Framework.Reflection.CreateObject("data", "RalroRio.DNN.Modules.Publishing.DAL", ""), DataProvider)
        End Sub

        ' return the provider
        Public Shared Function Instance() As DataProvider
            ' Returns the object built in the shared constructor and does not create or replace
            ' it, so every caller gets the same instance. Any state a subclass keeps in instance
            ' fields is therefore shared by all callers. If the reflection call produced Nothing,
            ' CType passes Nothing through and this returns Nothing.
            Return objProvider
        End Function

#End Region

#Region " Properties and Methods "

        ''' <summary>
        ''' A read-only value the subclass supplies; no member in this class reads it.
        ''' </summary>
        Public MustOverride ReadOnly Property ConnectionString() As String
        ''' <summary>
        ''' Maps one String to another; the contract leaves the mapping entirely to the subclass and
        ''' nothing here calls it.
        ''' </summary>
        Public MustOverride Function GetFullyQualifiedName(ByVal name As String) As String

#End Region

#Region " PfPub_Tag_ "
        ''' <summary>
        ''' Like every IDataReader-returning member here, the reader is IDisposable, so the caller
        ''' should close or dispose it once it has read the rows. Results are scoped by PortalID and
        ''' Locale.
        ''' </summary>
        Public MustOverride Function GetTag_s(ByVal PortalID As Integer, ByVal Locale As String) As IDataReader
        ''' <summary>
        ''' Type is an Integer placed between PortalID and Locale, so PortalID and Type can be
        ''' swapped without a compile error.
        ''' </summary>
        Public MustOverride Function GetTag_sByType(ByVal PortalID As Integer, ByVal Type As Integer, ByVal Locale As String) As IDataReader
        ''' <summary>
        ''' TagID comes before PortalID; both are Integers, so reversing them still compiles and
        ''' silently looks up the wrong row.
        ''' </summary>
        Public MustOverride Function GetTag_(ByVal TagID As Integer, ByVal PortalID As Integer) As IDataReader
        ''' <summary>
        ''' The five-argument overload, with no locale fan-out arguments. The compiler chooses
        ''' between this and the next overload by argument count alone (5 against 8).
        ''' </summary>
        Public MustOverride Function AddTag_(ByVal PortalID As Integer, _
            ByVal Name As String, ByVal Type As Integer, _
            ByVal Locale As String, ByVal SiblingID As Integer) As Integer
        ''' <summary>
        ''' Adds AllLocaleString, DefaultLocale and CurrentLocale, three adjacent Strings whose
        ''' order the compiler cannot check. AddIssue_, AddCategory_, AddAuthor_, AddArticle_ and
        ''' AddContentType_ repeat this pattern of a plain overload plus a locale-trio overload.
        ''' </summary>
        Public MustOverride Function AddTag_(ByVal PortalID As Integer, _
            ByVal Name As String, ByVal Type As Integer, _
            ByVal Locale As String, ByVal SiblingID As Integer, _
            ByVal AllLocaleString As String, ByVal DefaultLocale As String, ByVal CurrentLocale As String) As Integer
        ''' <summary>
        ''' Takes neither Locale nor SiblingID, so a tag's locale and sibling link cannot be changed
        ''' through this call.
        ''' </summary>
        Public MustOverride Sub UpdateTag_(ByVal TagID As Integer, ByVal PortalID As Integer, _
            ByVal Name As String, ByVal Type As Integer)
        ''' <summary>
        ''' Takes only TagID, with no PortalID, unlike GetTag_.
        ''' </summary>
        Public MustOverride Sub DeleteTag_(ByVal TagID As Integer)
#End Region

#Region " PfPub_Issue_ "
        ''' <summary>
        ''' RalroRioModuleIDs is a String holding several IDs, unlike the single Integer
        ''' RalroRioModuleID that AddIssue_ takes.
        ''' </summary>
        Public MustOverride Function GetIssue_s(ByVal Deleted As Boolean, ByVal PortalID As Integer, _
            ByVal RalroRioModuleIDs As String, ByVal Locale As String) As IDataReader
        ''' <summary>
        ''' IssueIDs is a single String list; Deleted comes first here, while in GetIssue_ it sits
        ''' between IssueID and PortalID.
        ''' </summary>
        Public MustOverride Function GetIssue_sByIDList(ByVal Deleted As Boolean, _
            ByVal PortalID As Integer, _
            ByVal IssueIDs As String, ByVal Locale As String) As IDataReader
        ''' <summary>
        ''' Order is IssueID, Deleted, PortalID, whereas GetAuthor_ uses AuthorID, PortalID,
        ''' Deleted, so check each call against its own declaration rather than a neighbour's.
        ''' </summary>
        Public MustOverride Function GetIssue_(ByVal IssueID As Integer, ByVal Deleted As Boolean, ByVal PortalID As Integer) As IDataReader
        ''' <summary>
        ''' PostedBeforeDate is a plain Date, not a nullable one, so each call supplies some date;
        ''' CurrentIssueOnly is a separate Boolean flag that travels with it.
        ''' </summary>
        Public MustOverride Function GetCurrentIssue_(ByVal PortalID As Integer, _
            ByVal CurrentIssueOnly As Boolean, _
            ByVal PostedBeforeDate As Date, _
            ByVal RalroRioModuleIDs As String, ByVal Locale As String) As IDataReader
        ''' <summary>
        ''' Unlike GetIssue_s, this takes no module ID list, so it cannot be narrowed to particular
        ''' modules.
        ''' </summary>
        Public MustOverride Function GetIssuesForNavigation(ByVal Deleted As Boolean, ByVal PortalID As Integer, ByVal Locale As String) As IDataReader

        ''' <summary>
        ''' Seventeen arguments. CreatedByUserID and CurrentOwnerUserID (positions 9 and 10),
        ''' HomepageTabID and RalroRioModuleID (13 and 14), and SiblingID and DisplayOrder (16 and
        ''' 17) are adjacent Integer pairs, so a swap within any pair compiles.
        ''' </summary>
        Public MustOverride Function AddIssue_(ByVal PortalID As Integer, _
                                                    ByVal IssueName As String, _
                                                    ByVal IssueDate As Date, _
                                                    ByVal Approved As Boolean, _
                                                    ByVal Description As String, _
                                                    ByVal ThumbnailImage As String, _
                                                    ByVal FullSizeImage As String, _
                                                    ByVal IsCurrentIssue As Boolean, _
                                                    ByVal CreatedByUserID As Integer, _
                                                    ByVal CurrentOwnerUserID As Integer, _
                                                    ByVal Deleted As Boolean, _
                                                    ByVal Keywords As String, _
                                                    ByVal HomepageTabID As Integer, _
                                                    ByVal RalroRioModuleID As Integer, _
                                                    ByVal Locale As String, _
                                                    ByVal SiblingID As Integer, _
                                                    ByVal DisplayOrder As Integer) As Integer
        ''' <summary>
        ''' Twenty arguments: the first seventeen match the overload above, then AllLocales,
        ''' DefaultLocale and CurrentLocale. The first of these is named AllLocales here but
        ''' AllLocaleString on tags and categories; the role in the trio is the same.
        ''' </summary>
        Public MustOverride Function AddIssue_(ByVal PortalID As Integer, _
                                                            ByVal IssueName As String, _
                                                            ByVal IssueDate As Date, _
                                                            ByVal Approved As Boolean, _
                                                            ByVal Description As String, _
                                                            ByVal ThumbnailImage As String, _
                                                            ByVal FullSizeImage As String, _
                                                            ByVal IsCurrentIssue As Boolean, _
                                                            ByVal CreatedByUserID As Integer, _
                                                            ByVal CurrentOwnerUserID As Integer, _
                                                            ByVal Deleted As Boolean, _
                                                            ByVal Keywords As String, _
                                                            ByVal HomepageTabID As Integer, _
                                                            ByVal RalroRioModuleID As Integer, _
                                                            ByVal Locale As String, _
                                                            ByVal SiblingID As Integer, _
                                                            ByVal DisplayOrder As Integer, _
                                                            ByVal AllLocales As String, _
                                                            ByVal DefaultLocale As String, _
                                                            ByVal CurrentLocale As String) As Integer

        ''' <summary>
        ''' Same order as AddIssue_ with IssueID in front, but there is no RalroRioModuleID, so an
        ''' issue's module cannot be changed through this call.
        ''' </summary>
        Public MustOverride Sub UpdateIssue_(ByVal IssueID As Integer, _
                                             ByVal PortalID As Integer, _
                                             ByVal IssueName As String, _
                                             ByVal IssueDate As Date, _
                                             ByVal Approved As Boolean, _
                                             ByVal Description As String, _
                                             ByVal ThumbnailImage As String, _
                                             ByVal FullSizeImage As String, _
                                             ByVal IsCurrentIssue As Boolean, _
                                             ByVal CreatedByUserID As Integer, _
                                             ByVal CurrentOwnerUserID As Integer, _
                                             ByVal Deleted As Boolean, _
                                             ByVal Keywords As String, _
                                             ByVal HomepageTabID As Integer, _
                                             ByVal Locale As String, _
                                             ByVal SiblingID As Integer, _
                                             ByVal DisplayOrder As Integer)

        ''' <summary>
        ''' Marks an issue as current by ID, with PortalID, a module ID list and Locale as further
        ''' arguments. AddIssue_ and UpdateIssue_ also carry an IsCurrentIssue Boolean, so the flag
        ''' can be written through either route.
        ''' </summary>
        Public MustOverride Sub UpdateIssue_Current(ByVal IssueID As Integer, _
           ByVal PortalID As Integer, _
           ByVal RalroRioModuleIDs As String, ByVal Locale As String)

        ''' <summary>
        ''' IssueID then CoverStoryArticleID, both Integers; a reversed call compiles.
        ''' </summary>
        Public MustOverride Sub UpdateIssue_CoverStory(ByVal IssueID As Integer, _
           ByVal CoverStoryArticleID As Integer)

        ''' <summary>
        ''' IssueID before PortalID, both Integers.
        ''' </summary>
        Public MustOverride Sub DeleteIssue_(ByVal IssueID As Integer, _
            ByVal PortalID As Integer)
        ''' <summary>
        ''' Ten arguments in the order shared by UpdateCategorySeInfo and UpdateAuthorSeInfo.
        ''' Description, Keywords, URLTitle and Title are four adjacent Strings, and DetailTabID
        ''' sits between ListTemplate and DetailTemplate, so most slips in position still compile.
        ''' </summary>
        Public MustOverride Sub UpdateIssueSeInfo( _
                    ByVal IssueID As Integer, _
                    ByVal Description As String, _
                    ByVal Keywords As String, _
                    ByVal URLTitle As String, _
                    ByVal Title As String, _
                    ByVal HomepageTabID As Integer, _
                    ByVal HeaderTemplate As String, _
                    ByVal ListTemplate As String, _
                    ByVal DetailTabID As Integer, _
                    ByVal DetailTemplate As String)
        ''' <summary>
        ''' Same shape as the ForNewLocales methods for categories, authors, locations and content
        ''' types. NewLocaleString and DefaultLocale are adjacent Strings, so their order is the
        ''' caller's responsibility.
        ''' </summary>
        Public MustOverride Sub AddIssuesForNewLocales_(ByVal PortalID As Integer, ByVal NewLocaleString As String, ByVal DefaultLocale As String)
#End Region

#Region " PfPub_Issue_Assigned_Article_s "
        ''' <summary>
        ''' IssueID then PortalID, both Integers.
        ''' </summary>
        Public MustOverride Function GetIssue_Assigned_Article_(ByVal IssueID As Integer, ByVal PortalID As Integer) As IDataReader

#End Region

#Region " PfPub_Article_Images "
        ''' <summary>
        ''' Keyed by ArticleID, whereas the GetImages_ overloads below take an ImageID.
        ''' </summary>
        Public MustOverride Function GetImages_For_Article(ByVal ArticleID As Integer) As IDataReader
        ''' <summary>
        ''' The one-argument overload; the next one adds OrderIndex, and the compiler picks between
        ''' them by count.
        ''' </summary>
        Public MustOverride Function GetImages_(ByVal ImageID As Integer) As IDataReader
        ''' <summary>
        ''' ImageID and OrderIndex are both Integers, so their order is unchecked.
        ''' </summary>
        Public MustOverride Function GetImages_(ByVal ImageID As Integer, ByVal OrderIndex As Integer) As IDataReader
        ''' <summary>
        ''' Takes the same four leading ID list Strings as Get_Article_With_Filter_EXPORT, in the
        ''' same order. It lacks FeaturedOnly, ContentTypeIDs, RalroRioModuleIDs, StartPosition and
        ''' Locale, so an argument list cannot be copied between the two.
        ''' </summary>
        Public MustOverride Function GetImages_WithFilters_EXPORT( _
          ByVal PortalID As Integer, _
          ByVal CommaSeparatedCategoryIDs As String, _
          ByVal CommaSeparatedIssueIDs As String, _
          ByVal CommaSeparatedAuthorIDs As String, _
          ByVal CommaSeparatedArticleIDs As String, _
            ByVal Deleted As Boolean, _
            ByVal ApprovedOnly As Boolean, _
            ByVal PublishedOnly As Boolean, _
            ByVal OrderBy As String, _
          ByVal OrderDirection As String, _
          ByVal TopCount As Integer, _
             ByVal IncludeExpired As Boolean _
          ) As IDataReader
        ''' <summary>
        ''' Takes an InfoImages object rather than loose fields, as UpdateImages_ does; these two
        ''' are the only members here that pass an entity object.
        ''' </summary>
        Public MustOverride Function AddImages_(ByVal anImage As InfoImages) As Integer
        ''' <summary>
        ''' Takes the whole InfoImages object, so every field the implementation reads from it comes
        ''' from that object, not from separate arguments.
        ''' </summary>
        Public MustOverride Sub UpdateImages_(ByVal anImage As InfoImages)
        Public MustOverride Sub DeleteImages_(ByVal ImageID As Integer)
        ''' <summary>
        ''' OldArticleID then NewArticleID, both Integers, followed by Locale; reversing the two IDs
        ''' compiles and points the copy the other way.
        ''' </summary>
        Public MustOverride Sub AddLocaleImages_(ByVal OldArticleID As Integer, ByVal NewArticleID As Integer, ByVal Locale As String)
#End Region

#Region " Comments "
        ''' <summary>
        ''' Returns the count as an Integer directly, so there is no reader to close.
        ''' </summary>
        Public MustOverride Function GetCommentCountForArticle(ByVal ArticleID As Integer) As Integer
#End Region

#Region " PfPub_Category_ "
        ''' <summary>
        ''' Seven arguments. ContentTypeIDs comes before RalroRioModuleIDs, the same order as the
        ''' Get_Article_With_Filter family. The flag is named NotDeletedOnly here, as on every
        ''' category read, while issue and author reads mostly use Deleted.
        ''' </summary>
        Public MustOverride Function GetCategory_s_By_ParentID(ByVal PortalID As Integer, _
         ByVal NotDeletedOnly As Boolean, _
         ByVal ParentID As Integer, _
         ByVal CategoryType As Integer, _
         ByVal ContentTypeIDs As String, _
         ByVal RalroRioModuleIDs As String, _
         ByVal Locale As String) As IDataReader
        ''' <summary>
        ''' PortalID comes first here, whereas GetCategory_ puts CategoryID first; both are
        ''' Integers, so copying a call between them swaps the two IDs silently.
        ''' </summary>
        Public MustOverride Function GetCategory_By_ID(ByVal PortalID As Integer, _
            ByVal CategoryID As Integer, ByVal NotDeletedOnly As Boolean) As IDataReader
        ''' <summary>
        ''' CategoryType is an Integer and sits between NotDeletedOnly and Locale.
        ''' </summary>
        Public MustOverride Function GetCategory_s(ByVal PortalID As Integer, ByVal NotDeletedOnly As Boolean, ByVal CategoryType As Integer, ByVal Locale As String) As IDataReader
        ''' <summary>
        ''' Six arguments and no Locale, unlike GetCategory_s_By_ParentID, which otherwise carries
        ''' the same filters.
        ''' </summary>
        Public MustOverride Function GetCategory_(ByVal CategoryID As Integer, ByVal PortalID As Integer, _
          ByVal NotDeletedOnly As Boolean, _
          ByVal CategoryType As Integer, _
          ByVal ContentTypeIDs As String, _
          ByVal RalroRioModuleIDs As String) As IDataReader
        ''' <summary>
        ''' The ID list String comes before CategoryType, and there is no Locale argument.
        ''' </summary>
        Public MustOverride Function GetCategory_sByIDList(ByVal PortalID As Integer, ByVal NotDeletedOnly As Boolean, ByVal CommaSeparatedCategoryIds As String, ByVal CategoryType As Integer) As IDataReader
        ''' <summary>
        ''' Same filters as GetCategory_s_By_ParentID except ParentID, in the order PortalID,
        ''' NotDeletedOnly, CategoryType, ContentTypeIDs, RalroRioModuleIDs, Locale.
        ''' </summary>
        Public MustOverride Function GetCategoriesForNavigation(ByVal PortalID As Integer, ByVal NotDeletedOnly As Boolean, ByVal CategoryType As Integer, ByVal ContentTypeIDs As String, ByVal RalroRioModuleIDs As String, ByVal Locale As String) As IDataReader
        ''' <summary>
        ''' The category ID list comes second, before NotDeletedOnly; this variant takes no content
        ''' type or module ID lists.
        ''' </summary>
        Public MustOverride Function GetCategoriesForNavigation_WithFilter(ByVal PortalID As Integer, ByVal CateroyIDs As String, ByVal NotDeletedOnly As Boolean, ByVal CategoryType As Integer, ByVal Locale As String) As IDataReader
        ''' <summary>
        ''' Nineteen arguments. Here URLTitle sits between HeaderTemplate and ListTemplate
        ''' (positions 12 to 14) and Title is at 17, while UpdateCategorySeInfo puts URLTitle and
        ''' Title right after Keywords. An argument list copied between the two therefore misplaces
        ''' Strings and still compiles. Level and Order are Integers on either side of IsDeleted.
        ''' </summary>
        Public MustOverride Function AddCategory_(ByVal PortalID As Integer, _
                                                                ByVal CategoryName As String, _
                                                                ByVal ParentID As Integer, _
                                                                ByVal Level As Integer, _
                                                                ByVal IsDeleted As Boolean, _
                                                                ByVal Order As Integer, _
                                                                ByVal CategoryType As Integer, _
                                                                ByVal Description As String, _
                                                                ByVal Keywords As String, _
                                                                ByVal Image As String, _
                                                                ByVal HomepageTabID As Integer, _
                                                                ByVal HeaderTemplate As String, _
                                                                ByVal URLTitle As String, _
                                                                ByVal ListTemplate As String, _
                                                                ByVal DetailTabID As Integer, _
                                                                ByVal DetailTemplate As String, _
                                                                ByVal Title As String, _
                                                                ByVal Locale As String, _
                                                                ByVal SiblingID As Integer) As Integer

        ''' <summary>
        ''' Twenty-two arguments: the nineteen above plus AllLocaleString, DefaultLocale and
        ''' CurrentLocale.
        ''' </summary>
        Public MustOverride Function AddCategory_(ByVal PortalID As Integer, _
                                                         ByVal CategoryName As String, _
                                                         ByVal ParentID As Integer, _
                                                         ByVal Level As Integer, _
                                                         ByVal IsDeleted As Boolean, _
                                                         ByVal Order As Integer, _
                                                         ByVal CategoryType As Integer, _
                                                         ByVal Description As String, _
                                                         ByVal Keywords As String, _
                                                         ByVal Image As String, _
                                                         ByVal HomepageTabID As Integer, _
                                                         ByVal HeaderTemplate As String, _
                                                         ByVal URLTitle As String, _
                                                         ByVal ListTemplate As String, _
                                                         ByVal DetailTabID As Integer, _
                                                         ByVal DetailTemplate As String, _
                                                         ByVal Title As String, _
                                                         ByVal Locale As String, _
                                                         ByVal SiblingID As Integer, _
                                                         ByVal AllLocaleString As String, _
                                                         ByVal DefaultLocale As String, _
                                                         ByVal CurrentLocale As String) As Integer

        ''' <summary>
        ''' CategoryID in front of exactly the nineteen AddCategory_ fields, twenty in all, so
        ''' unlike UpdateIssue_ and UpdateAuthor_ nothing from the add call is left out.
        ''' </summary>
        Public MustOverride Sub UpdateCategory_(ByVal CategoryID As Integer, _
                          ByVal PortalID As Integer, _
                          ByVal CategoryName As String, _
                          ByVal ParentID As Integer, _
                          ByVal Level As Integer, _
                          ByVal IsDeleted As Boolean, _
                          ByVal Order As Integer, _
                          ByVal CategoryType As Integer, _
                          ByVal Description As String, _
                          ByVal Keywords As String, _
                          ByVal Image As String, _
                          ByVal HomepageTabID As Integer, _
                          ByVal HeaderTemplate As String, _
                          ByVal URLTitle As String, _
                          ByVal ListTemplate As String, _
                          ByVal DetailTabID As Integer, _
                          ByVal DetailTemplate As String, _
                          ByVal Title As String, _
                          ByVal Locale As String, _
                          ByVal SiblingID As Integer)
        ''' <summary>
        ''' Same ten-argument order as UpdateIssueSeInfo, which differs from the field order of
        ''' AddCategory_.
        ''' </summary>
        Public MustOverride Sub UpdateCategorySeInfo( _
                    ByVal CategoryID As Integer, _
                    ByVal Description As String, _
                    ByVal Keywords As String, _
                    ByVal URLTitle As String, _
                    ByVal Title As String, _
                    ByVal HomepageTabID As Integer, _
                    ByVal HeaderTemplate As String, _
                    ByVal ListTemplate As String, _
                    ByVal DetailTabID As Integer, _
                    ByVal DetailTemplate As String)
        ''' <summary>
        ''' CategoryID is declared as a String here, while every other category call takes it as an
        ''' Integer.
        ''' </summary>
        Public MustOverride Sub DeleteCategory_(ByVal CategoryID As String)
        ''' <summary>
        ''' CategoryName comes before PortalID, the reverse of most lookups, which put the ID or
        ''' portal first.
        ''' </summary>
        Public MustOverride Function GetCategoryByName(ByVal CategoryName As String, ByVal PortalID As Integer, ByVal NotDeletedOnly As Boolean, ByVal CategoryType As Integer) As IDataReader
        ''' <summary>
        ''' Returns the sibling's ID as an Integer rather than a reader, so there is nothing to
        ''' close.
        ''' </summary>
        Public MustOverride Function GetSiblingCategoryID_(ByVal CategoryID As Integer, ByVal SiblingLocale As String) As Integer
        ''' <summary>
        ''' Same three-argument shape as the other ForNewLocales methods.
        ''' </summary>
        Public MustOverride Sub AddCategoriesForNewLocales_(ByVal PortalID As Integer, ByVal NewLocaleString As String, ByVal DefaultLocale As String)
#End Region

#Region " PfPub_Author_ "
        ''' <summary>
        ''' The module argument is a single RalroRioModuleID declared as a String, while
        ''' neighbouring author reads take a RalroRioModuleIDs list String.
        ''' </summary>
        Public MustOverride Function GetAuthor_s(ByVal PortalID As Integer, ByVal Deleted As Boolean, ByVal RalroRioModuleID As String, ByVal Locale As String) As IDataReader
        ''' <summary>
        ''' Same as GetAuthor_s without any module argument.
        ''' </summary>
        Public MustOverride Function GetAuthorsForAllModules(ByVal PortalID As Integer, ByVal Deleted As Boolean, ByVal Locale As String) As IDataReader
        ''' <summary>
        ''' Uses NotDeletedOnly, where the other author reads use Deleted.
        ''' </summary>
        Public MustOverride Function GetAuthor_sByIDList(ByVal PortalID As Integer, _
            ByVal NotDeletedOnly As Boolean, _
            ByVal CommaSeparatedAuthorIDs As String, _
            ByVal Locale As String) As IDataReader
        ''' <summary>
        ''' Type leads, ahead of PortalID, and both are Integers; reversing them compiles.
        ''' </summary>
        Public MustOverride Function GetAuthor_sByType(ByVal Type As Integer, ByVal PortalID As Integer, ByVal Deleted As Boolean, ByVal RalroRioModuleIDs As String, ByVal Locale As String) As IDataReader
        ''' <summary>
        ''' Identical signature to GetAuthor_sByType, so only the method name decides which query
        ''' runs.
        ''' </summary>
        Public MustOverride Function GetAuthor_sByTypeForDualListControl(ByVal Type As Integer, ByVal PortalID As Integer, ByVal Deleted As Boolean, ByVal RalroRioModuleIDs As String, ByVal Locale As String) As IDataReader
        ''' <summary>
        ''' GetAuthor_sByType's arguments plus SearchText, which follows Locale; the two adjacent
        ''' Strings can be swapped without a compile error.
        ''' </summary>
        Public MustOverride Function GetAuthor_sByType_WithSearchText(ByVal Type As Integer, ByVal PortalID As Integer, ByVal Deleted As Boolean, ByVal RalroRioModuleIDs As String, ByVal Locale As String, ByVal SearchText As String) As IDataReader
        ''' <summary>
        ''' Order is AuthorID, PortalID, Deleted, while GetIssue_ and GetArticle_ put Deleted before
        ''' PortalID.
        ''' </summary>
        Public MustOverride Function GetAuthor_(ByVal AuthorID As Integer, ByVal PortalID As Integer, ByVal Deleted As Boolean) As IDataReader
        ''' <summary>
        ''' ArticleID then PortalID, both Integers.
        ''' </summary>
        Public MustOverride Function GetAuthorsByArticleID(ByVal ArticleID As Integer, ByVal PortalID As Integer, ByVal Deleted As Boolean) As IDataReader
        ''' <summary>
        ''' The order differs from its neighbours. Two list Strings come first, then CategoryID, the
        ''' AuthorIDs String, and PortalID. ContentTypeIDs and RalroRioModuleIDs are adjacent
        ''' Strings, so swapping them compiles.
        ''' </summary>
        Public MustOverride Function GetAuthorsByTypeForNavigation_WithFilter(ByVal ContentTypeIDs As String, ByVal RalroRioModuleIDs As String, ByVal CategoryID As Integer, _
         ByVal AuthorIDs As String, ByVal PortalID As Integer, ByVal Deleted As Boolean, ByVal Locale As String) As IDataReader
        ''' <summary>
        ''' CategoryID sits right after Deleted here, before the two list Strings.
        ''' </summary>
        Public MustOverride Function GetAuthorsByTypeAndCategoryForNavigation(ByVal Type As Integer, _
        ByVal PortalID As Integer, ByVal Deleted As Boolean, _
        ByVal CategoryID As Integer, _
        ByVal ContentTypeIDs As String, _
        ByVal RalroRioModuleIDs As String, _
        ByVal Locale As String) As IDataReader
        ''' <summary>
        ''' CategoryID follows RalroRioModuleIDs here, unlike
        ''' GetAuthorsByTypeAndCategoryForNavigation.
        ''' </summary>
        Public MustOverride Function GetAuthorsByTypeForNavigation(ByVal Type As Integer, ByVal PortalID As Integer, ByVal Deleted As Boolean, _
                                                             ByVal ContentTypeIDs As String, ByVal RalroRioModuleIDs As String, ByVal CategoryID As Integer, ByVal Locale As String) As IDataReader
        ''' <summary>
        ''' GetAuthorsByTypeForNavigation without the leading Type, so its first Integer is
        ''' PortalID.
        ''' </summary>
        Public MustOverride Function GetAuthorsByModuleForNavigation(ByVal PortalID As Integer, ByVal Deleted As Boolean, _
                                                             ByVal ContentTypeIDs As String, ByVal RalroRioModuleIDs As String, ByVal CategoryID As Integer, ByVal Locale As String) As IDataReader

        ''' <summary>
        ''' PortalID comes before AuthorID; both are Integers, so reversing them compiles.
        ''' </summary>
        Public MustOverride Function GetAllSiblingAuthorsByAuthorID(ByVal PortalID As Integer, ByVal AuthorID As Integer) As IDataReader
        ''' <summary>
        ''' Twenty-three arguments. Type leads, ahead of PortalID, unlike AddIssue_ and
        ''' AddCategory_, which start with PortalID. RalroRioModuleID (18), SiblingID (20) and
        ''' DisplayOrder (21) are Integers near the end. UniversalAuthor and IsArchive close the
        ''' list as adjacent Booleans, so a swap between them compiles.
        ''' </summary>
        Public MustOverride Function AddAuthor_(ByVal Type As Integer, _
         ByVal PortalID As Integer, _
         ByVal FirstName As String, _
         ByVal LastName As String, _
         ByVal Image As String, _
         ByVal Label As String, _
         ByVal Deleted As Boolean, _
         ByVal AuthorBio As String, _
         ByVal Keywords As String, _
         ByVal HomepageTabID As Integer, _
         ByVal URLTitle As String, _
         ByVal HeaderTemplate As String, _
         ByVal ListTemplate As String, _
         ByVal DetailTabID As Integer, _
         ByVal DetailTemplate As String, _
         ByVal Title As String, _
         ByVal Blog As String, _
         ByVal RalroRioModuleID As Integer, _
         ByVal Locale As String, _
         ByVal SiblingID As Integer, _
         ByVal DisplayOrder As Integer, _
         ByVal UniversalAuthor As Boolean, _
         ByVal IsArchive As Boolean) As Integer
        ''' <summary>
        ''' Twenty-six arguments: the twenty-three above plus AllLocalesString, DefaultLocale and
        ''' CurrentLocale.
        ''' </summary>
        Public MustOverride Function AddAuthor_(ByVal Type As Integer, _
                                         ByVal PortalID As Integer, _
                                         ByVal FirstName As String, _
                                         ByVal LastName As String, _
                                         ByVal Image As String, _
                                         ByVal Label As String, _
                                         ByVal Deleted As Boolean, _
                                         ByVal AuthorBio As String, _
                                         ByVal Keywords As String, _
                                         ByVal HomepageTabID As Integer, _
                                         ByVal URLTitle As String, _
                                         ByVal HeaderTemplate As String, _
                                         ByVal ListTemplate As String, _
                                         ByVal DetailTabID As Integer, _
                                         ByVal DetailTemplate As String, _
                                         ByVal Title As String, _
                                         ByVal Blog As String, _
                                         ByVal RalroRioModuleID As Integer, _
                                         ByVal Locale As String, _
                                         ByVal SiblingID As Integer, _
                                         ByVal DisplayOrder As Integer, _
                                         ByVal UniversalAuthor As Boolean, _
                                         ByVal IsArchive As Boolean, _
                                         ByVal AllLocalesString As String, _
                                         ByVal DefaultLocale As String, _
                                         ByVal CurrentLocale As String) As Integer


        ''' <summary>
        ''' Same order as AddAuthor_ with AuthorID in front, but RalroRioModuleID is absent, so the
        ''' author's module cannot be changed through this call.
        ''' </summary>
        Public MustOverride Sub UpdateAuthor_(ByVal AuthorID As Integer, _
               ByVal Type As Integer, _
               ByVal PortalID As Integer, _
               ByVal FirstName As String, _
               ByVal LastName As String, _
               ByVal Image As String, _
               ByVal Label As String, _
               ByVal Deleted As Boolean, _
               ByVal AuthorBio As String, _
               ByVal Keywords As String, _
               ByVal HomepageTabID As Integer, _
               ByVal URLTitle As String, _
               ByVal HeaderTemplate As String, _
               ByVal ListTemplate As String, _
               ByVal DetailTabID As Integer, _
               ByVal DetailTemplate As String, _
               ByVal Title As String, _
               ByVal Blog As String, _
               ByVal Locale As String, _
               ByVal SiblingID As Integer, _
               ByVal DisplayOrder As Integer, _
               ByVal UniversalAuthor As Boolean, _
               ByVal IsArchive As Boolean)
        ''' <summary>
        ''' Takes a Description, although AddAuthor_ and UpdateAuthor_ have no Description argument
        ''' and carry AuthorBio instead.
        ''' </summary>
        Public MustOverride Sub UpdateAuthorSeInfo( _
            ByVal AuthorID As Integer, _
            ByVal Description As String, _
            ByVal Keywords As String, _
            ByVal URLTitle As String, _
            ByVal Title As String, _
            ByVal HomepageTabID As Integer, _
            ByVal HeaderTemplate As String, _
            ByVal ListTemplate As String, _
            ByVal DetailTabID As Integer, _
            ByVal DetailTemplate As String)
        ''' <summary>
        ''' Takes only AuthorID, with no PortalID.
        ''' </summary>
        Public MustOverride Sub DeleteAuthor_(ByVal AuthorID As Integer)
        ''' <summary>
        ''' Same three-argument shape as the other ForNewLocales methods.
        ''' </summary>
        Public MustOverride Sub AddAuthorsForNewLocales_(ByVal PortalID As Integer, ByVal NewLocaleString As String, ByVal DefaultLocale As String)
#End Region

#Region " PfPub_Article_Tag_ "
        ''' <summary>
        ''' Keyed by ArticleID, returning every tag link row for that article.
        ''' </summary>
        Public MustOverride Function GetArticle_Tag_sByArticleID(ByVal ArticleID As Integer) As IDataReader
        ''' <summary>
        ''' Keyed by the link row's own ID, not by ArticleID or TagID.
        ''' </summary>
        Public MustOverride Function GetArticle_Tag_(ByVal ID As Integer) As IDataReader
        ''' <summary>
        ''' A String list of article IDs plus PortalID.
        ''' </summary>
        Public MustOverride Function GetArticle_Tag_sByArticleIDs(ByVal ArticleIDs As String, ByVal PortalID As Integer) As IDataReader
        ''' <summary>
        ''' ArticleID then TagID, both Integers; reversing them compiles.
        ''' </summary>
        Public MustOverride Function AddArticle_Tag_(ByVal ArticleID As Integer, _
            ByVal TagID As Integer) As Integer
        ''' <summary>
        ''' The link row ID comes first, then ArticleID and TagID, all three Integers.
        ''' </summary>
        Public MustOverride Sub UpdateArticle_Tag_(ByVal ID As Integer, _
            ByVal ArticleID As Integer, _
            ByVal TagID As Integer)
        ''' <summary>
        ''' Deletes by link row ID and returns nothing, while the next method deletes by ArticleID
        ''' and TagID and returns a Boolean.
        ''' </summary>
        Public MustOverride Sub DeleteArticle_Tag_(ByVal ID As Integer)
        ''' <summary>
        ''' Returns a Boolean, so a caller can branch on the result; DeleteArticle_Tag_ by row ID
        ''' returns nothing.
        ''' </summary>
        Public MustOverride Function DeleteArticle_Tag_ByArticleIDandTagID( _
        ByVal ArticleID As Integer, _
        ByVal TagID As Integer) As Boolean
        ''' <summary>
        ''' The contract keeps tag count changes as separate calls from AddArticle_Tag_ and
        ''' DeleteArticle_Tag_, so a caller that adjusts counts by hand has to pair each add or
        ''' delete with the matching call.
        ''' </summary>
        Public MustOverride Sub DecrementTagCount(ByVal TagID As Integer)
        ''' <summary>
        ''' The counterpart of DecrementTagCount, keyed only by TagID.
        ''' </summary>
        Public MustOverride Sub IncrementTagCount(ByVal TagID As Integer)
        ''' <summary>
        ''' The reverse lookup of GetArticle_Tag_sByArticleID.
        ''' </summary>
        Public MustOverride Function GetArticleIDsByTagID(ByVal TagID As Integer) As IDataReader

#End Region

#Region " PfPub_Article_Roles_ "
        ''' <summary>
        ''' Keyed by ArticleID; GetArticle_Roles_ below is keyed by the link row ID.
        ''' </summary>
        Public MustOverride Function GetAllRolesForArticle(ByVal ArticleID As Integer) As IDataReader
        ''' <summary>
        ''' Keyed by the link row's own ID.
        ''' </summary>
        Public MustOverride Function GetArticle_Roles_(ByVal ID As Integer) As IDataReader
        ''' <summary>
        ''' ArticleID then RoleID, both Integers.
        ''' </summary>
        Public MustOverride Function AddArticle_Roles_(ByVal ArticleID As Integer, _
            ByVal RoleID As Integer) As Integer
        ''' <summary>
        ''' Same signature as AddArticle_Roles_, so only the method name decides which variant runs.
        ''' </summary>
        Public MustOverride Function AddArticle_Roles_ForPublicationTab_(ByVal ArticleID As Integer, _
            ByVal RoleID As Integer) As Integer
        ''' <summary>
        ''' Link row ID, ArticleID, RoleID: three Integers whose order the compiler cannot check.
        ''' </summary>
        Public MustOverride Sub UpdateArticle_Roles_(ByVal ID As Integer, _
            ByVal ArticleID As Integer, _
            ByVal RoleID As Integer)
        ''' <summary>
        ''' Deletes by the link row ID.
        ''' </summary>
        Public MustOverride Sub DeleteArticle_Roles_(ByVal ID As Integer)
        ''' <summary>
        ''' Deletes by the ArticleID and RoleID pair and, unlike the tag, issue, category and author
        ''' pair deletes, returns no Boolean.
        ''' </summary>
        Public MustOverride Sub DeleteArticelRoleForArticleIDAndRoleID( _
            ByVal ArticleID As Integer, _
            ByVal RoleID As Integer)
#End Region

#Region " PfPub_Article_Issue_s "

        ''' <summary>
        ''' Takes ArticleID, whereas GetArticle_Tag_ and GetArticle_Category_ take the link row ID.
        ''' </summary>
        Public MustOverride Function GetArticle_Issue_(ByVal ArticleID As Integer) As IDataReader
        ''' <summary>
        ''' The module ID list String comes before PortalID.
        ''' </summary>
        Public MustOverride Function GetArticle_Issue_s(ByVal RalroRioModuleIDs As String, ByVal PortalID As Integer) As IDataReader
        ''' <summary>
        ''' An article ID list String then PortalID.
        ''' </summary>
        Public MustOverride Function GetArticle_Issue_sByArticleIDs(ByVal ArticleIDs As String, ByVal PortalID As Integer) As IDataReader
        ''' <summary>
        ''' ArticleID then IssueID, both Integers.
        ''' </summary>
        Public MustOverride Function AddArticle_Issue_(ByVal ArticleID As Integer, _
            ByVal IssueID As Integer) As Integer
        ''' <summary>
        ''' Link row ID, ArticleID, IssueID: three Integers.
        ''' </summary>
        Public MustOverride Sub UpdateArticle_Issue_(ByVal ID As Integer, _
            ByVal ArticleID As Integer, _
            ByVal IssueID As Integer)
        ''' <summary>
        ''' Deletes a single link by its row ID.
        ''' </summary>
        Public MustOverride Sub DeleteArticle_Issue_(ByVal ID As Integer)
        ''' <summary>
        ''' Returns a Boolean, like the other pair-keyed deletes.
        ''' </summary>
        Public MustOverride Function DeleteArticle_Issue_ByArticleIDANDIssueID( _
        ByVal ArticleID As Integer, _
        ByVal IssueID As Integer) As Boolean
        ''' <summary>
        ''' Keyed by ArticleID alone, so it covers every issue link of that article, unlike the
        ''' single-row deletes above.
        ''' </summary>
        Public MustOverride Sub DeleteArticle_Issue_s(ByVal ArticleID As Integer)
#End Region

#Region " Article Table Of Contents "

        ''' <summary>
        ''' An article ID list String plus a CategoryType Integer.
        ''' </summary>
        Public MustOverride Function GetAllForArticleTableOfContents( _
            ByVal ArticleIDs As String, ByVal CategoryType As Integer) As IDataReader

#End Region

#Region " PfPub_Article_Category_s "
        ''' <summary>
        ''' Keyed by ArticleID, despite the plural name sitting beside the singular
        ''' GetArticle_Category_, which is keyed by the link row ID.
        ''' </summary>
        Public MustOverride Function GetArticle_Category_s(ByVal ArticleID As Integer) As IDataReader
        ''' <summary>
        ''' Keyed by the link row's own ID.
        ''' </summary>
        Public MustOverride Function GetArticle_Category_(ByVal ID As Integer) As IDataReader
        ''' <summary>
        ''' Takes no arguments, so nothing in the signature scopes it by portal or article.
        ''' </summary>
        Public MustOverride Function GetArticle_Categories_Assigned() As IDataReader

        ''' <summary>
        ''' An article ID list String then PortalID.
        ''' </summary>
        Public MustOverride Function GetArticle_Category_sByArticleIDs(ByVal ArticleIDs As String, ByVal PortalID As Integer) As IDataReader
        ''' <summary>
        ''' PortalID before CategoryID, both Integers.
        ''' </summary>
        Public MustOverride Function GetAllSiblingCategoriesByCategoryID(ByVal PortalID As Integer, ByVal CategoryID As Integer) As IDataReader
        ''' <summary>
        ''' AssignUpDownTree travels with the add, and
        ''' DeleteArticle_Category_ByArticleAndCategoryIDs takes the same flag, so an add and its
        ''' matching delete should pass the same value.
        ''' </summary>
        Public MustOverride Function AddArticle_Category_(ByVal ArticleID As Integer, _
            ByVal CategoryID As Integer, ByVal AssignUpDownTree As Boolean) As Integer
        ''' <summary>
        ''' Takes no AssignUpDownTree flag, unlike the add and delete calls for the same table.
        ''' </summary>
        Public MustOverride Sub UpdateArticle_Category_(ByVal ID As Integer, _
            ByVal ArticleID As Integer, _
            ByVal CategoryID As Integer)
        ''' <summary>
        ''' Returns a Boolean and takes the same AssignUpDownTree flag as AddArticle_Category_.
        ''' </summary>
        Public MustOverride Function DeleteArticle_Category_ByArticleAndCategoryIDs( _
        ByVal ArticleID As Integer, _
        ByVal CategoryID As Integer, _
    ByVal AssignUpDownTree As Boolean) As Boolean


#End Region

#Region " PfPub_Article_Authors_s "
        ''' <summary>
        ''' Keyed by ArticleID.
        ''' </summary>
        Public MustOverride Function GetArticle_Author_sByArticleID(ByVal ArticleID As Integer) As IDataReader
        ''' <summary>
        ''' ArticleID, Type, PortalID: three Integers whose order the compiler cannot check.
        ''' </summary>
        Public MustOverride Function GetArticle_Author_sByArticleIDandType(ByVal ArticleID As Integer, _
            ByVal Type As Integer, _
            ByVal PortalID As Integer) As IDataReader
        ''' <summary>
        ''' Keyed by the link row's own ID.
        ''' </summary>
        Public MustOverride Function GetArticle_Author_(ByVal ID As Integer) As IDataReader
        ''' <summary>
        ''' Same as the single-article version, with the ArticleID replaced by a list String.
        ''' </summary>
        Public MustOverride Function GetArticle_Author_sByArticleIDsandType(ByVal ArticleIDs As String, _
            ByVal Type As Integer, _
            ByVal PortalID As Integer) As IDataReader
        ''' <summary>
        ''' ArticleID, AuthorID, Type: three Integers, so reordering them compiles.
        ''' </summary>
        Public MustOverride Function AddArticle_Author_(ByVal ArticleID As Integer, _
            ByVal AuthorID As Integer, _
            ByVal Type As Integer) As Integer
        ''' <summary>
        ''' Link row ID in front of the three Integers used by AddArticle_Author_.
        ''' </summary>
        Public MustOverride Sub UpdateArticle_Author_(ByVal ID As Integer, _
            ByVal ArticleID As Integer, _
            ByVal AuthorID As Integer, _
            ByVal Type As Integer)
        ''' <summary>
        ''' RalroRioModuleID then PortalID, both Integers, so reversing them compiles.
        ''' </summary>
        Public MustOverride Sub Upgrade_RalroRioModuleID(ByVal RalroRioModuleID As Integer, ByVal PortalID As Integer)
        ''' <summary>
        ''' Deletes by the link row ID.
        ''' </summary>
        Public MustOverride Sub DeleteArticle_Author_(ByVal ID As Integer)
        ''' <summary>
        ''' Keyed by AuthorID alone.
        ''' </summary>
        Public MustOverride Sub DeleteArticlesofUniversalAuthor_(ByVal AuthorID As Integer)
        ''' <summary>
        ''' Unlike the other pair-keyed deletes, this one also takes Type, so an author linked under
        ''' several types needs one call per type.
        ''' </summary>
        Public MustOverride Function DeleteArticle_Author_ByArticleIDandAuthorID(ByVal ArticleID As Integer, ByVal AuthorID As Integer, ByVal Type As Integer) As Boolean

#End Region

#Region " PfPub_Article_ "

        ''' <summary>
        ''' Eight arguments with no TopCount, no ID lists and no Locale. PendingSocialPostingOnly is
        ''' the last of four Booleans (Deleted, ApprovedOnly, PublishedOnly, then IncludeExpired and
        ''' this one after the two order Strings).
        ''' </summary>
        Public MustOverride Function GetArticle_s( _
            ByVal Deleted As Boolean, _
            ByVal PortalID As Integer, _
            ByVal ApprovedOnly As Boolean, _
            ByVal PublishedOnly As Boolean, _
            ByVal OrderBy As String, _
            ByVal OrderDirection As String, _
            ByVal IncludeExpired As Boolean, _
            ByVal PendingSocialPostingOnly As Boolean _
            ) As IDataReader

        ''' <summary>
        ''' ArticleID, Deleted, PortalID: the same order as GetIssue_.
        ''' </summary>
        Public MustOverride Function GetArticle_( _
            ByVal ArticleID As Integer, _
            ByVal Deleted As Boolean, _
            ByVal PortalID As Integer _
            ) As IDataReader


        ''' <summary>
        ''' Twenty-eight arguments. Positions 2 to 11 are ten consecutive Strings (title keywords,
        ''' then included and excluded lists for authors, categories, content types and issues, then
        ''' module IDs), so a misplaced list compiles. IncludeExpired sits before DateType here, not
        ''' after TopCount as in the filter family. The five Search Booleans (22 to 26) come after
        ''' OrderDirection, and TopCount and Locale close the list.
        ''' </summary>
        Public MustOverride Function GetArticlesSearch( _
            ByVal PortalID As Integer, _
            ByVal CommaSeparatedTitleKeywords As String, _
            ByVal CommaSeparatedAuthorIDs As String, _
            ByVal CommaSeparatedExcludedAuthorIDs As String, _
            ByVal CommaSeparatedCategoryIDs As String, _
            ByVal CommaSeparatedExcludedCategoryIDs As String, _
            ByVal CommaSeparatedContentTypeIDs As String, _
            ByVal CommaSeparatedExcludedContentTypeIDs As String, _
            ByVal CommaSeparatedIssueIDs As String, _
            ByVal CommaSeparatedExcludedIssueIDs As String, _
            ByVal CommaSeparatedRalroRioModuleIDs As String, _
            ByVal Deleted As Boolean, _
            ByVal ApprovedOnly As Boolean, _
            ByVal PublishedOnly As Boolean, _
            ByVal FeaturedOnly As Boolean, _
            ByVal IncludeExpired As Boolean, _
            ByVal DateType As String, _
            ByVal StartDate As Date, _
            ByVal EndDate As Date, _
                ByVal OrderBy As String, _
            ByVal OrderDirection As String, _
            ByVal SearchTitle As Boolean, _
            ByVal SearchKeywords As Boolean, _
            ByVal SearchSubtitle As Boolean, _
            ByVal SearchDescription As Boolean, _
            ByVal SearchDetails As Boolean, _
            ByVal TopCount As Integer, _
            ByVal Locale As String _
            ) As IDataReader

        ''' <summary>
        ''' Module IDs come before content type IDs here, the reverse of the Get_Article_With_Filter
        ''' family; both are Strings, so copying a call across swaps the lists silently.
        ''' </summary>
        Public MustOverride Function GetArticlesSearchEvents(ByVal PortalID As Integer, _
            ByVal CommaSeparatedRalroRioModuleIDs As String, _
            ByVal CommaSeparatedContentTypeIDs As String, _
            ByVal Deleted As Boolean, _
            ByVal ApprovedOnly As Boolean, _
            ByVal PublishedOnly As Boolean, _
            ByVal FeaturedOnly As Boolean, _
            ByVal IncludeExpired As Boolean, _
            ByVal DateType As String, _
            ByVal StartDate As Date, _
            ByVal EndDate As Date, _
            ByVal Locale As String _
            ) As IDataReader

        ''' <summary>
        ''' The Get_Article_With_Filter_* family shares one trailing block: Deleted, ApprovedOnly,
        ''' PublishedOnly, FeaturedOnly, OrderBy, OrderDirection, TopCount, IncludeExpired,
        ''' ContentTypeIDs, RalroRioModuleIDs, StartPosition, Locale. The suffix names the leading
        ''' ID lists each variant takes: ART for article IDs, CAT for categories, ISS for issues,
        ''' AUT for authors.
        ''' </summary>
        Public MustOverride Function Get_Article_With_Filter_ART( _
            ByVal PortalID As Integer, _
            ByVal CommaSeparatedArticleIDs As String, _
            ByVal Deleted As Boolean, _
            ByVal ApprovedOnly As Boolean, _
            ByVal PublishedOnly As Boolean, _
            ByVal FeaturedOnly As Boolean, _
            ByVal OrderBy As String, _
            ByVal OrderDirection As String, _
            ByVal TopCount As Integer, _
            ByVal IncludeExpired As Boolean, _
            ByVal ContentTypeIDs As String, _
            ByVal RalroRioModuleIDs As String, _
            ByVal StartPosition As Integer, _
            ByVal Locale As String _
            ) As IDataReader

        ''' <summary>
        ''' Sixteen arguments: three leading ID lists for categories, issues and authors, then the
        ''' twelve-argument shared block.
        ''' </summary>
        Public MustOverride Function Get_Article_With_Filter_CAT_ISS_AUT( _
            ByVal PortalID As Integer, _
            ByVal CommaSeparatedCategoryIDs As String, _
            ByVal CommaSeparatedIssueIDs As String, _
            ByVal CommaSeparatedAuthorIDs As String, _
            ByVal Deleted As Boolean, _
            ByVal ApprovedOnly As Boolean, _
            ByVal PublishedOnly As Boolean, _
            ByVal FeaturedOnly As Boolean, _
            ByVal OrderBy As String, _
            ByVal OrderDirection As String, _
            ByVal TopCount As Integer, _
            ByVal IncludeExpired As Boolean, _
            ByVal ContentTypeIDs As String, _
            ByVal RalroRioModuleIDs As String, _
            ByVal StartPosition As Integer, _
            ByVal Locale As String _
            ) As IDataReader

        ''' <summary>
        ''' Fifteen arguments, with the same signature as Get_Article_With_Filter_CAT_AUT, so only
        ''' the method name decides whether the second list String is read as issue IDs or author
        ''' IDs.
        ''' </summary>
        Public MustOverride Function Get_Article_With_Filter_CAT_ISS( _
            ByVal PortalID As Integer, _
            ByVal CommaSeparatedCategoryIDs As String, _
            ByVal CommaSeparatedIssueIDs As String, _
            ByVal Deleted As Boolean, _
            ByVal ApprovedOnly As Boolean, _
            ByVal PublishedOnly As Boolean, _
            ByVal FeaturedOnly As Boolean, _
            ByVal OrderBy As String, _
            ByVal OrderDirection As String, _
            ByVal TopCount As Integer, _
            ByVal IncludeExpired As Boolean, _
            ByVal ContentTypeIDs As String, _
            ByVal RalroRioModuleIDs As String, _
            ByVal StartPosition As Integer, _
            ByVal Locale As String _
            ) As IDataReader

        ''' <summary>
        ''' Same signature as Get_Article_With_Filter_CAT_ISS; the second list String is the author
        ''' list here.
        ''' </summary>
        Public MustOverride Function Get_Article_With_Filter_CAT_AUT( _
            ByVal PortalID As Integer, _
            ByVal CommaSeparatedCategoryIDs As String, _
            ByVal CommaSeparatedAuthorIDs As String, _
            ByVal Deleted As Boolean, _
            ByVal ApprovedOnly As Boolean, _
            ByVal PublishedOnly As Boolean, _
            ByVal FeaturedOnly As Boolean, _
            ByVal OrderBy As String, _
            ByVal OrderDirection As String, _
            ByVal TopCount As Integer, _
            ByVal IncludeExpired As Boolean, _
            ByVal ContentTypeIDs As String, _
            ByVal RalroRioModuleIDs As String, _
            ByVal StartPosition As Integer, _
            ByVal Locale As String _
            ) As IDataReader

        ''' <summary>
        ''' Does not end with the shared block. After IncludeExpired it takes RalroRioModuleIDs and
        ''' then three settingPF Strings for content type, category and author, with no
        ''' ContentTypeIDs and no StartPosition. DateYear and DateMonth are Strings, not Integers.
        ''' It has sixteen arguments, the same count as Get_Article_With_Filter_CAT_DATE, but the
        ''' types and order differ.
        ''' </summary>
        Public MustOverride Function Get_Article_With_Filter_Article_Date( _
            ByVal PortalID As Integer, _
            ByVal DateYear As String, _
            ByVal DateMonth As String, _
            ByVal Deleted As Boolean, _
            ByVal ApprovedOnly As Boolean, _
            ByVal PublishedOnly As Boolean, _
            ByVal FeaturedOnly As Boolean, _
            ByVal OrderBy As String, _
            ByVal OrderDirection As String, _
            ByVal TopCount As Integer, _
            ByVal IncludeExpired As Boolean, _
            ByVal RalroRioModuleIDs As String, _
            ByVal settingPFContentTypeID As String, _
            ByVal settingPFCategoryID As String, _
            ByVal settingPFAuthorID As String, _
            ByVal Locale As String _
            ) As IDataReader

        ''' <summary>
        ''' Fifteen arguments, issue list before author list, with the same shape as the CAT_ISS and
        ''' CAT_AUT variants.
        ''' </summary>
        Public MustOverride Function Get_Article_With_Filter_ISS_AUT( _
            ByVal PortalID As Integer, _
           ByVal CommaSeparatedIssueIDs As String, _
           ByVal CommaSeparatedAuthorIDs As String, _
           ByVal Deleted As Boolean, _
           ByVal ApprovedOnly As Boolean, _
           ByVal PublishedOnly As Boolean, _
           ByVal FeaturedOnly As Boolean, _
           ByVal OrderBy As String, _
           ByVal OrderDirection As String, _
           ByVal TopCount As Integer, _
            ByVal IncludeExpired As Boolean, _
           ByVal ContentTypeIDs As String, _
           ByVal RalroRioModuleIDs As String, _
           ByVal StartPosition As Integer, _
           ByVal Locale As String _
            ) As IDataReader

        ''' <summary>
        ''' Fourteen arguments, one list then the shared block, with the same signature as the ISS
        ''' and AUT variants.
        ''' </summary>
        Public MustOverride Function Get_Article_With_Filter_CAT( _
            ByVal PortalID As Integer, _
            ByVal CommaSeparatedCategoryIDs As String, _
            ByVal Deleted As Boolean, _
            ByVal ApprovedOnly As Boolean, _
            ByVal PublishedOnly As Boolean, _
            ByVal FeaturedOnly As Boolean, _
            ByVal OrderBy As String, _
            ByVal OrderDirection As String, _
            ByVal TopCount As Integer, _
            ByVal IncludeExpired As Boolean, _
            ByVal ContentTypeIDs As String, _
            ByVal RalroRioModuleIDs As String, _
            ByVal StartPosition As Integer, _
            ByVal Locale As String _
            ) As IDataReader

        ''' <summary>
        ''' DateYear and DateMonth Strings come before the category list, followed by the shared
        ''' block: sixteen arguments.
        ''' </summary>
        Public MustOverride Function Get_Article_With_Filter_CAT_DATE( _
            ByVal PortalID As Integer, _
            ByVal DateYear As String, _
            ByVal DateMonth As String, _
            ByVal CommaSeparatedCategoryIDs As String, _
            ByVal Deleted As Boolean, _
            ByVal ApprovedOnly As Boolean, _
            ByVal PublishedOnly As Boolean, _
            ByVal FeaturedOnly As Boolean, _
            ByVal OrderBy As String, _
            ByVal OrderDirection As String, _
            ByVal TopCount As Integer, _
            ByVal IncludeExpired As Boolean, _
            ByVal ContentTypeIDs As String, _
            ByVal RalroRioModuleIDs As String, _
            ByVal StartPosition As Integer, _
            ByVal Locale As String _
            ) As IDataReader

        ''' <summary>
        ''' Date Strings followed directly by the shared block, fifteen arguments; the content type
        ''' filter is the block's own ContentTypeIDs.
        ''' </summary>
        Public MustOverride Function Get_Article_With_Filter_ContType_DATE( _
            ByVal PortalID As Integer, _
            ByVal DateYear As String, _
            ByVal DateMonth As String, _
            ByVal Deleted As Boolean, _
            ByVal ApprovedOnly As Boolean, _
            ByVal PublishedOnly As Boolean, _
            ByVal FeaturedOnly As Boolean, _
            ByVal OrderBy As String, _
            ByVal OrderDirection As String, _
            ByVal TopCount As Integer, _
            ByVal IncludeExpired As Boolean, _
            ByVal ContentTypeIDs As String, _
            ByVal RalroRioModuleIDs As String, _
                    ByVal StartPosition As Integer, _
            ByVal Locale As String _
            ) As IDataReader

        ''' <summary>
        ''' Same signature as Get_Article_With_Filter_CAT and Get_Article_With_Filter_AUT; only the
        ''' name says the list holds issue IDs.
        ''' </summary>
        Public MustOverride Function Get_Article_With_Filter_ISS( _
            ByVal PortalID As Integer, _
            ByVal CommaSeparatedIssueIDs As String, _
            ByVal Deleted As Boolean, _
            ByVal ApprovedOnly As Boolean, _
            ByVal PublishedOnly As Boolean, _
            ByVal FeaturedOnly As Boolean, _
            ByVal OrderBy As String, _
            ByVal OrderDirection As String, _
            ByVal TopCount As Integer, _
            ByVal IncludeExpired As Boolean, _
            ByVal ContentTypeIDs As String, _
            ByVal RalroRioModuleIDs As String, _
            ByVal StartPosition As Integer, _
            ByVal Locale As String _
            ) As IDataReader

        ''' <summary>
        ''' Same signature as the CAT and ISS variants; the list String holds author IDs here.
        ''' </summary>
        Public MustOverride Function Get_Article_With_Filter_AUT( _
            ByVal PortalID As Integer, _
            ByVal CommaSeparatedAuthorIDs As String, _
            ByVal Deleted As Boolean, _
            ByVal ApprovedOnly As Boolean, _
            ByVal PublishedOnly As Boolean, _
            ByVal FeaturedOnly As Boolean, _
            ByVal OrderBy As String, _
            ByVal OrderDirection As String, _
            ByVal TopCount As Integer, _
            ByVal IncludeExpired As Boolean, _
            ByVal ContentTypeIDs As String, _
            ByVal RalroRioModuleIDs As String, _
            ByVal StartPosition As Integer, _
            ByVal Locale As String _
            ) As IDataReader

        ''' <summary>
        ''' The shared block alone after PortalID, thirteen arguments.
        ''' </summary>
        Public MustOverride Function Get_Article_With_Filter_NONE( _
            ByVal PortalID As Integer, _
            ByVal Deleted As Boolean, _
            ByVal ApprovedOnly As Boolean, _
            ByVal PublishedOnly As Boolean, _
            ByVal FeaturedOnly As Boolean, _
            ByVal OrderBy As String, _
            ByVal OrderDirection As String, _
            ByVal TopCount As Integer, _
            ByVal IncludeExpired As Boolean, _
            ByVal ContentTypeIDs As String, _
            ByVal RalroRioModuleIDs As String, _
            ByVal StartPosition As Integer, _
            ByVal Locale As String _
            ) As IDataReader

        ''' <summary>
        ''' Two overloads, told apart by argument count (10 against 8). This one adds Locale and
        ''' RalroRioModuleIDs at the end.
        ''' </summary>
        Public MustOverride Function Get_Article_With_Filter_DNN_SEARCH( _
            ByVal PortalID As Integer, _
            ByVal Deleted As Boolean, _
            ByVal ApprovedOnly As Boolean, _
            ByVal PublishedOnly As Boolean, _
            ByVal OrderBy As String, _
            ByVal OrderDirection As String, _
            ByVal TopCount As Integer, _
            ByVal IncludeExpired As Boolean, _
            ByVal Locale As String, _
            ByVal RalroRioModuleIDs As String _
            ) As IDataReader

        ''' <summary>
        ''' The eight-argument overload, ending at IncludeExpired. It has no FeaturedOnly,
        ''' ContentTypeIDs, StartPosition or Locale, so it cannot be narrowed by locale or module.
        ''' </summary>
        Public MustOverride Function Get_Article_With_Filter_DNN_SEARCH( _
            ByVal PortalID As Integer, _
            ByVal Deleted As Boolean, _
            ByVal ApprovedOnly As Boolean, _
            ByVal PublishedOnly As Boolean, _
            ByVal OrderBy As String, _
            ByVal OrderDirection As String, _
            ByVal TopCount As Integer, _
            ByVal IncludeExpired As Boolean _
            ) As IDataReader

        ''' <summary>
        ''' Seventeen arguments: four leading lists for categories, issues, authors and articles,
        ''' then the shared block.
        ''' </summary>
        Public MustOverride Function Get_Article_With_Filter_EXPORT( _
    ByVal PortalID As Integer, _
    ByVal CommaSeparatedCategoryIDs As String, _
    ByVal CommaSeparatedIssueIDs As String, _
    ByVal CommaSeparatedAuthorIDs As String, _
    ByVal CommaSeparatedArticleIDs As String, _
    ByVal Deleted As Boolean, _
    ByVal ApprovedOnly As Boolean, _
    ByVal PublishedOnly As Boolean, _
    ByVal FeaturedOnly As Boolean, _
    ByVal OrderBy As String, _
    ByVal OrderDirection As String, _
    ByVal TopCount As Integer, _
     ByVal IncludeExpired As Boolean, _
    ByVal ContentTypeIDs As String, _
    ByVal RalroRioModuleIDs As String, _
    ByVal StartPosition As Integer, _
    ByVal Locale As String _
     ) As IDataReader

        ''' <summary>
        ''' Returns the article ID as an Integer rather than a reader, so there is nothing to close.
        ''' </summary>
        Public MustOverride Function Get_ArticleID_BySiblingID( _
            ByVal SiblingID As Integer, _
            ByVal Locale As String) As Integer

        ''' <summary>
        ''' PortalID before ArticleID, both Integers.
        ''' </summary>
        Public MustOverride Function GetAllSiblingArticlesByArticleID(ByVal PortalID As Integer, ByVal ArticleID As Integer) As IDataReader

        ''' <summary>
        ''' Ninety-five positional arguments. They run: core fields, then Locale at position 64,
        ''' then thirty extension slots, then SiblingID last. The extension slots are ten Strings,
        ''' five Dates, five Booleans, five big Strings and five Integers, always in that order.
        ''' PublishDate, ExpireDate and LastModifiedDate are adjacent Dates, and ModuleID and
        ''' RalroRioModuleID are both Integers, so swaps compile. Every Date here receives
        ''' DateTime.MinValue when passed Nothing.
        ''' </summary>
        Public MustOverride Function AddArticle_(ByVal PortalID As Integer, _
            ByVal CreatedByUserID As Integer, _
            ByVal CurrentOwnerUserID As Integer, _
            ByVal CreatedDate As Date, _
            ByVal Title As String, _
            ByVal SubTitle As String, _
            ByVal Description As String, _
            ByVal Approved As Boolean, _
            ByVal Featured As Boolean, _
            ByVal ArticleText As String, _
            ByVal ArticleTextOptions As String, _
            ByVal PostedArticleText As String, _
            ByVal NonHtmlContent As String, _
             ByVal NonHtmlContentOption As String, _
            ByVal ImageFile As String, _
            ByVal NumberOfViews As Integer, _
            ByVal ModuleID As Integer, _
            ByVal PublishedByUserID As Integer, _
            ByVal PublishDate As Date, _
            ByVal ExpireDate As Date, _
            ByVal LastModifiedDate As Date, _
            ByVal SearchKeyWords As String, _
            ByVal DirectToPDF As Boolean, _
            ByVal PdfFileName As String, _
            ByVal CustomAuthorship As Boolean, _
            ByVal Authorship As String, _
            ByVal ContributorLabel As String, _
            ByVal IssueToPublishUnder As Integer, _
            ByVal IssueIsActive As Boolean, _
            ByVal MediaType As Integer, _
            ByVal ActiveIssueRequired As Boolean, _
            ByVal AverageRating As Decimal, _
            ByVal SEOModified As Boolean, _
            ByVal SEOTitle As String, _
            ByVal URLTitle As String, _
            ByVal SEODescription As String, _
            ByVal SEOKeywords As String, _
            ByVal CalloutEnabled As Boolean, _
            ByVal LeadGenerationEnabled As Boolean, _
            ByVal AuthorizedUserTemplate As String, _
            ByVal UnauthorizedUserTemplate As String, _
            ByVal Deleted As Boolean, _
            ByVal NumberOfEmails As Integer, _
            ByVal NumberOfComments As Integer, _
            ByVal DisplayRelatedArticlesType1 As Boolean, _
                                                                 ByVal DisplayRelatedArticlesType2 As Boolean, _
                                                                 ByVal DisplayRelatedArticlesType3 As Boolean, _
            ByVal LastCalloutInjectDate As Date, _
            ByVal NumberOfRecommendations As Integer, _
            ByVal LegacyArticleID As String, _
            ByVal DetailTabID As Integer, _
            ByVal SNHost As String, _
            ByVal SNFacebookText As String, _
            ByVal SNFacebookSubmitted As Boolean, _
            ByVal SNFacebookSubmitPending As Boolean, _
            ByVal SNFacebookSubmittedTo As String, _
            ByVal SNFacebookSubmitByProfile As Boolean, _
            ByVal SNTwitterText As String, _
            ByVal SNTwitterSubmitted As Boolean, _
            ByVal SNTwitterSubmitPending As Boolean, _
            ByVal ContentTypeID As Integer, _
            ByVal RalroRioModuleID As Integer, _
            ByVal MainCategoryID As Integer, _
            ByVal Locale As String, _
                                    ByVal _ExtensionString1 As String, _
                                    ByVal _ExtensionString2 As String, _
                                    ByVal _ExtensionString3 As String, _
                                    ByVal _ExtensionString4 As String, _
                                    ByVal _ExtensionString5 As String, _
                                    ByVal _ExtensionString6 As String, _
                                    ByVal _ExtensionString7 As String, _
                                    ByVal _ExtensionString8 As String, _
                                    ByVal _ExtensionString9 As String, _
                                    ByVal _ExtensionString10 As String, _
                                    ByVal _ExtensionDate1 As Date, _
                                    ByVal _ExtensionDate2 As Date, _
                                    ByVal _ExtensionDate3 As Date, _
                                    ByVal _ExtensionDate4 As Date, _
                                    ByVal _ExtensionDate5 As Date, _
                                    ByVal _ExtensionBool1 As Boolean, _
                                    ByVal _ExtensionBool2 As Boolean, _
                                    ByVal _ExtensionBool3 As Boolean, _
                                    ByVal _ExtensionBool4 As Boolean, _
                                    ByVal _ExtensionBool5 As Boolean, _
                                    ByVal _ExtensionBigString1 As String, _
                                    ByVal _ExtensionBigString2 As String, _
                                    ByVal _ExtensionBigString3 As String, _
                                    ByVal _ExtensionBigString4 As String, _
                                    ByVal _ExtensionBigString5 As String, _
                                    ByVal _ExtensionInteger1 As Integer, _
                                    ByVal _ExtensionInteger2 As Integer, _
                                    ByVal _ExtensionInteger3 As Integer, _
                                    ByVal _ExtensionInteger4 As Integer, _
                                    ByVal _ExtensionInteger5 As Integer, _
                                    ByVal SiblingID As Integer) As Integer

        ''' <summary>
        ''' The same ninety-five arguments as the overload above, plus AllLocales, DefaultLocale and
        ''' CurrentLocale at positions 96 to 98. The compiler picks between the two overloads by
        ''' count alone (95 against 98).
        ''' </summary>
        Public MustOverride Function AddArticle_(ByVal PortalID As Integer, _
            ByVal CreatedByUserID As Integer, _
            ByVal CurrentOwnerUserID As Integer, _
            ByVal CreatedDate As Date, _
            ByVal Title As String, _
            ByVal SubTitle As String, _
            ByVal Description As String, _
            ByVal Approved As Boolean, _
            ByVal Featured As Boolean, _
            ByVal ArticleText As String, _
            ByVal ArticleTextOptions As String, _
            ByVal PostedArticleText As String, _
            ByVal NonHtmlContent As String, _
             ByVal NonHtmlContentOption As String, _
            ByVal ImageFile As String, _
            ByVal NumberOfViews As Integer, _
            ByVal ModuleID As Integer, _
            ByVal PublishedByUserID As Integer, _
            ByVal PublishDate As Date, _
            ByVal ExpireDate As Date, _
            ByVal LastModifiedDate As Date, _
            ByVal SearchKeyWords As String, _
            ByVal DirectToPDF As Boolean, _
            ByVal PdfFileName As String, _
            ByVal CustomAuthorship As Boolean, _
            ByVal Authorship As String, _
            ByVal ContributorLabel As String, _
            ByVal IssueToPublishUnder As Integer, _
            ByVal IssueIsActive As Boolean, _
            ByVal MediaType As Integer, _
            ByVal ActiveIssueRequired As Boolean, _
            ByVal AverageRating As Decimal, _
            ByVal SEOModified As Boolean, _
            ByVal SEOTitle As String, _
            ByVal URLTitle As String, _
            ByVal SEODescription As String, _
            ByVal SEOKeywords As String, _
            ByVal CalloutEnabled As Boolean, _
            ByVal LeadGenerationEnabled As Boolean, _
            ByVal AuthorizedUserTemplate As String, _
            ByVal UnauthorizedUserTemplate As String, _
            ByVal Deleted As Boolean, _
            ByVal NumberOfEmails As Integer, _
            ByVal NumberOfComments As Integer, _
            ByVal DisplayRelatedArticlesType1 As Boolean, _
                                                                 ByVal DisplayRelatedArticlesType2 As Boolean, _
                                                                 ByVal DisplayRelatedArticlesType3 As Boolean, _
            ByVal LastCalloutInjectDate As Date, _
            ByVal NumberOfRecommendations As Integer, _
            ByVal LegacyArticleID As String, _
            ByVal DetailTabID As Integer, _
            ByVal SNHost As String, _
            ByVal SNFacebookText As String, _
            ByVal SNFacebookSubmitted As Boolean, _
            ByVal SNFacebookSubmitPending As Boolean, _
            ByVal SNFacebookSubmittedTo As String, _
            ByVal SNFacebookSubmitByProfile As Boolean, _
            ByVal SNTwitterText As String, _
            ByVal SNTwitterSubmitted As Boolean, _
            ByVal SNTwitterSubmitPending As Boolean, _
            ByVal ContentTypeID As Integer, _
            ByVal RalroRioModuleID As Integer, _
            ByVal MainCategoryID As Integer, _
            ByVal Locale As String, _
                                    ByVal _ExtensionString1 As String, _
                                    ByVal _ExtensionString2 As String, _
                                    ByVal _ExtensionString3 As String, _
                                    ByVal _ExtensionString4 As String, _
                                    ByVal _ExtensionString5 As String, _
                                    ByVal _ExtensionString6 As String, _
                                    ByVal _ExtensionString7 As String, _
                                    ByVal _ExtensionString8 As String, _
                                    ByVal _ExtensionString9 As String, _
                                    ByVal _ExtensionString10 As String, _
                                    ByVal _ExtensionDate1 As Date, _
                                    ByVal _ExtensionDate2 As Date, _
                                    ByVal _ExtensionDate3 As Date, _
                                    ByVal _ExtensionDate4 As Date, _
                                    ByVal _ExtensionDate5 As Date, _
                                    ByVal _ExtensionBool1 As Boolean, _
                                    ByVal _ExtensionBool2 As Boolean, _
                                    ByVal _ExtensionBool3 As Boolean, _
                                    ByVal _ExtensionBool4 As Boolean, _
                                    ByVal _ExtensionBool5 As Boolean, _
                                    ByVal _ExtensionBigString1 As String, _
                                    ByVal _ExtensionBigString2 As String, _
                                    ByVal _ExtensionBigString3 As String, _
                                    ByVal _ExtensionBigString4 As String, _
                                    ByVal _ExtensionBigString5 As String, _
                                    ByVal _ExtensionInteger1 As Integer, _
                                    ByVal _ExtensionInteger2 As Integer, _
                                    ByVal _ExtensionInteger3 As Integer, _
                                    ByVal _ExtensionInteger4 As Integer, _
                                    ByVal _ExtensionInteger5 As Integer, _
                                    ByVal SiblingID As Integer, _
                                    ByVal AllLocales As String, _
                                    ByVal DefaultLocale As String, _
                                    ByVal CurrentLocale As String) As Integer

        ''' <summary>
        ''' Eighty-six arguments, and the list is not AddArticle_'s with ArticleID in front.
        ''' ArticleTextOptions has no counterpart here, so from PostedArticleText onward the
        ''' positions no longer line up. Also absent are IssueIsActive, NumberOfEmails,
        ''' NumberOfComments, the three DisplayRelatedArticles flags, NumberOfRecommendations,
        ''' LegacyArticleID, RalroRioModuleID and MainCategoryID. RequiredAuthorizationForList is
        ''' added before Locale. The contract offers separate calls for several of those:
        ''' UpdateArticleIssueInfo, UpdateArticle_RelatedTypeDisplay, UpdateArticleMainCategoryID_
        ''' and the Increment methods.
        ''' </summary>
        Public MustOverride Sub UpdateArticle_(ByVal ArticleID As Integer, _
              ByVal PortalID As Integer, _
              ByVal CreatedByUserID As Integer, _
              ByVal CurrentOwnerUserID As Integer, _
              ByVal CreatedDate As Date, _
              ByVal Title As String, _
              ByVal SubTitle As String, _
              ByVal Desciption As String, _
              ByVal Approved As Boolean, _
              ByVal Featured As Boolean, _
              ByVal ArticleText As String, _
              ByVal PostedArticleText As String, _
              ByVal NonHtmlContent As String, _
               ByVal NonHtmlContentOption As String, _
              ByVal ImageFile As String, _
              ByVal NumberOfViews As Integer, _
              ByVal ModuleID As Integer, _
              ByVal PublishedByUserID As Integer, _
              ByVal PublishDate As Date, _
              ByVal ExpireDate As Date, _
              ByVal LastModifiedDate As Date, _
              ByVal SearchKeyWords As String, _
              ByVal DirectToPDF As Boolean, _
              ByVal PdfFileName As String, _
              ByVal CustomAuthorship As Boolean, _
              ByVal Authorship As String, _
              ByVal ContributorLabel As String, _
              ByVal IssueToPublishUnder As Integer, _
              ByVal MediaType As Integer, _
              ByVal ActiveIssueRequired As Boolean, _
              ByVal AverageRating As Decimal, _
              ByVal SEOModified As Boolean, _
              ByVal SEOTitle As String, _
              ByVal URLTitle As String, _
              ByVal SEODescription As String, _
              ByVal SEOKeywords As String, _
              ByVal CalloutEnabled As Boolean, _
              ByVal LeadGenerationEnabled As Boolean, _
              ByVal AuthorizedUserTemplate As String, _
              ByVal UnauthorizedUserTemplate As String, _
              ByVal Deleted As Boolean, _
              ByVal LastCalloutInjectDate As Date, _
            ByVal DetailTabID As Integer, _
            ByVal SNHost As String, _
            ByVal SNFacebookText As String, _
            ByVal SNFacebookSubmitted As Boolean, _
            ByVal SNFacebookSubmitPending As Boolean, _
            ByVal SNFacebookSubmittedTo As String, _
            ByVal SNFacebookSubmitByProfile As Boolean, _
            ByVal SNTwitterText As String, _
            ByVal SNTwitterSubmitted As Boolean, _
            ByVal SNTwitterSubmitPending As Boolean, _
            ByVal ContentTypeID As Integer, _
            ByVal RequiredAuthorizationForList As Boolean, _
            ByVal Locale As String, _
                                    ByVal _ExtensionString1 As String, _
                                    ByVal _ExtensionString2 As String, _
                                    ByVal _ExtensionString3 As String, _
                                    ByVal _ExtensionString4 As String, _
                                    ByVal _ExtensionString5 As String, _
                                    ByVal _ExtensionString6 As String, _
                                    ByVal _ExtensionString7 As String, _
                                    ByVal _ExtensionString8 As String, _
                                    ByVal _ExtensionString9 As String, _
                                    ByVal _ExtensionString10 As String, _
                                    ByVal _ExtensionDate1 As Date, _
                                    ByVal _ExtensionDate2 As Date, _
                                    ByVal _ExtensionDate3 As Date, _
                                    ByVal _ExtensionDate4 As Date, _
                                    ByVal _ExtensionDate5 As Date, _
                                    ByVal _ExtensionBool1 As Boolean, _
                                    ByVal _ExtensionBool2 As Boolean, _
                                    ByVal _ExtensionBool3 As Boolean, _
                                    ByVal _ExtensionBool4 As Boolean, _
                                    ByVal _ExtensionBool5 As Boolean, _
                                    ByVal _ExtensionBigString1 As String, _
                                    ByVal _ExtensionBigString2 As String, _
                                    ByVal _ExtensionBigString3 As String, _
                                    ByVal _ExtensionBigString4 As String, _
                                    ByVal _ExtensionBigString5 As String, _
                                    ByVal _ExtensionInteger1 As Integer, _
                                    ByVal _ExtensionInteger2 As Integer, _
                                    ByVal _ExtensionInteger3 As Integer, _
                                    ByVal _ExtensionInteger4 As Integer, _
                                    ByVal _ExtensionInteger5 As Integer, _
                                    ByVal SiblingID As Integer _
                                     ) '_End extension fields

        ''' <summary>
        ''' Six arguments, a small subset of UpdateArticle_'s fields. Compared with that call,
        ''' Locale sits at 55 there against 64 in AddArticle_, and SiblingID at 86 against 95. The
        ''' two template Strings are adjacent, so their order is unchecked.
        ''' </summary>
        Public MustOverride Sub UpdateArticleForPublication_( _
    ByVal ArticleID As Integer, _
    ByVal AuthorizedUserTemplate As String, _
    ByVal UnauthorizedUserTemplate As String, _
    ByVal DetailTabID As Integer, _
    ByVal RequiredAuthorizationForList As Boolean, _
    ByVal SiblingID As Integer _
    )

        ''' <summary>
        ''' ArticleID, PortalID, MainCategoryID: three Integers. ArticleID leads here but follows
        ''' PortalID in UpdateArticle_RelatedTypeDisplay, so the two orders must not be mixed.
        ''' </summary>
        Public MustOverride Sub UpdateArticleMainCategoryID_(ByVal ArticleID As Integer, _
                                            ByVal PortalID As Integer, _
                                            ByVal MainCategoryID As Integer)

        ''' <summary>
        ''' Takes an ID list String and no flag, so it can only approve; UpdateArticle_Feature below
        ''' carries a Boolean instead.
        ''' </summary>
        Public MustOverride Sub UpdateArticle_Approve(ByVal PortalID As Integer, ByVal ArticleIDs As String)
        ''' <summary>
        ''' One Featured value is applied to every ID in the list.
        ''' </summary>
        Public MustOverride Sub UpdateArticle_Feature(ByVal PortalID As Integer, _
                                                          ByVal ArticleIDs As String, _
                                                          ByVal Featured As Boolean)

        ''' <summary>
        ''' PortalID before ArticleID, unlike UpdateArticleMainCategoryID_; the three flags are
        ''' adjacent Booleans.
        ''' </summary>
        Public MustOverride Sub UpdateArticle_RelatedTypeDisplay(ByVal PortalID As Integer, _
                                                          ByVal ArticleID As Integer, _
                                                          ByVal DisplayRelatedArticlesType1 As Boolean, _
                                                          ByVal DisplayRelatedArticlesType2 As Boolean, _
                                                          ByVal DisplayRelatedArticlesType3 As Boolean)
        ''' <summary>
        ''' One ReceiverUserID for every ID in the ArticleIDs list.
        ''' </summary>
        Public MustOverride Sub UpdateArticle_Receiver(ByVal PortalID As Integer, _
                                                          ByVal ArticleIDs As String, _
                                                          ByVal ReceiverUserID As Integer)
        ''' <summary>
        ''' ArticleID before PortalID, both Integers.
        ''' </summary>
        Public MustOverride Sub DeleteArticle_(ByVal ArticleID As Integer, _
              ByVal PortalID As Integer)
        ''' <summary>
        ''' ArticleID then PortalID; the same shape as the other two increment calls below.
        ''' </summary>
        Public MustOverride Sub UpdateArticle_IncrementNumberOfViews(ByVal ArticleID As Integer, _
                                                          ByVal PortalID As Integer)
        ''' <summary>
        ''' Same two-Integer shape as the views increment.
        ''' </summary>
        Public MustOverride Sub UpdateArticle_IncrementNumberOfEmails(ByVal ArticleID As Integer, _
                                                          ByVal PortalID As Integer)
        ''' <summary>
        ''' Same two-Integer shape as the other increments.
        ''' </summary>
        Public MustOverride Sub UpdateArticle_IncrementNumberOfRecommendations(ByVal ArticleID As Integer, _
                                                  ByVal PortalID As Integer)
        ''' <summary>
        ''' Same types and order as UpdateArticlesIssueInfo except that the second Integer is an
        ''' ArticleID, so calling the wrong one of the two compiles and passes an ID of the wrong
        ''' kind.
        ''' </summary>
        Public MustOverride Sub UpdateArticleIssueInfo(ByVal PortalID As Integer, _
                                                  ByVal ArticleID As Integer, _
                                                  ByVal IssueDate As Date, _
                                                  ByVal IssueIsActive As Boolean)
        ''' <summary>
        ''' The second Integer is an IssueID here, against an ArticleID in the singular method
        ''' above.
        ''' </summary>
        Public MustOverride Sub UpdateArticlesIssueInfo(ByVal PortalID As Integer, _
                                                 ByVal IssueID As Integer, _
                                                 ByVal IssueDate As Date, _
                                                 ByVal IssueIsActive As Boolean)
        ''' <summary>
        ''' PortalID before ArticleID, and the file name is passed as a single full String.
        ''' </summary>
        Public MustOverride Sub UpdateArticleImageFile(ByVal PortalID As Integer, _
                                                 ByVal ArticleID As Integer, _
                                                 ByVal FullFilename As String)
        ''' <summary>
        ''' SEOModified comes first, then four adjacent Strings whose order the compiler cannot
        ''' check.
        ''' </summary>
        Public MustOverride Sub UpdateArticleSeInfo( _
                    ByVal ArticleId As Integer, _
                    ByVal SEOModified As Boolean, _
                    ByVal SEOTitle As String, _
                    ByVal URLTitle As String, _
                    ByVal SEODescription As String, _
                     ByVal SEOKeywords As String)
#End Region

#Region " PfPub Archive Selection Support "
        ''' <summary>
        ''' StartDate and EndDate are plain Dates, so each call supplies both bounds.
        ''' </summary>
        Public MustOverride Function GetDateRange( _
            ByVal StartDate As Date, ByVal EndDate As Date, _
            ByVal PortalID As Integer, ByVal Locale As String) As IDataReader

        ''' <summary>
        ''' PortalID, CategoryID and AuthorID are three adjacent Integers after the two Dates, so a
        ''' reordering compiles.
        ''' </summary>
        Public MustOverride Function GetDateRangeForCategory(ByVal StartDate As Date, _
            ByVal EndDate As Date, ByVal PortalID As Integer, ByVal CategoryID As Integer, _
            ByVal AuthorID As Integer, _
            ByVal ContentTypeIDs As String, ByVal RalroRioModuleIDs As String, ByVal Locale As String) As IDataReader
#End Region

#Region " Clean Database Support "
        ''' <summary>
        ''' The only scoping argument is PortalID, and the signature asks for nothing else, so any
        ''' confirmation has to happen in the caller.
        ''' </summary>
        Public MustOverride Sub DELETE_ALL_DATA_HARD_NO_UNDO(ByVal PortalID As Integer)
#End Region

#Region " Added for Multiple Locale Support "
        ''' <summary>
        ''' Takes a portal and a single DefaultLocale String, with no entity type, so it is not
        ''' limited to one kind of entity.
        ''' </summary>
        Public MustOverride Sub UpdateAllEntitiesLocale_(ByVal PortalID As Integer, _
             ByVal DefaultLocale As String)
#End Region

#Region "Locations Support "
        ''' <summary>
        ''' Same three-argument shape as the other ForNewLocales methods.
        ''' </summary>
        Public MustOverride Sub AddLocationsForNewLocales_(ByVal PortalID As Integer, ByVal NewLocaleString As String, ByVal DefaultLocale As String)
#End Region

#Region " Added for Module Clean Uninstall Support "
        ''' <summary>
        ''' TabID and PortalID are Integers around a String list of desktop module IDs.
        ''' </summary>
        Public MustOverride Sub DeleteTabsAndModulesForUninstall_(ByVal TabID As Integer, ByVal DesktopModuleIDs As String, ByVal PortalID As Integer)

        ''' <summary>
        ''' ModuleType is a String, not an ID, followed by PortalID.
        ''' </summary>
        Public MustOverride Sub DeleteLicenseByModuleType_(ByVal ModuleType As String, ByVal PortalID As Integer)
#End Region

#Region " Added for Updgrading Video Replacements for Flash "
        ''' <summary>
        ''' Though named as an update, it returns an IDataReader, which the caller must close like
        ''' any other reader here.
        ''' </summary>
        Public MustOverride Function UpdateAllEntitiesForVideoUpgrade() As System.Data.IDataReader
#End Region

#Region " Added for Creating a Hosted Site - adding Permissions To New Portals for the Publishing Modules "
        ''' <summary>
        ''' Source then destination desktop module ID, both Integers, so a reversed call compiles
        ''' and copies permissions the other way.
        ''' </summary>
        Public MustOverride Sub AddPermissiontoRalrorioModules(ByVal SrcPortalDesktopModuleID As Integer, ByVal DestPortalDesktopModuleID As Integer)
#End Region

#Region " PfPub_Article_RelatedArticle_s "
        ''' <summary>
        ''' RelationshipType narrows the links returned for the article.
        ''' </summary>
        Public MustOverride Function GetArticle_RelatedArticle_sByArticleID(ByVal ArticleID As Integer, ByVal RelationshipType As Integer) As IDataReader
        ''' <summary>
        ''' Adds a RalroRioModuleID Integer after RelationshipType, so the last two arguments are
        ''' adjacent Integers.
        ''' </summary>
        Public MustOverride Function GetArticle_RelatedArticle_sByArticleIDForRalroRioModule(ByVal ArticleID As Integer, ByVal RelationshipType As Integer, ByVal RalroRioModuleID As Integer) As IDataReader
        ''' <summary>
        ''' The list form of the method above, with ArticleIDs as a String.
        ''' </summary>
        Public MustOverride Function GetArticle_RelatedArticle_sByArticleIDsForRalroRioModule(ByVal ArticleIDs As String, ByVal RelationshipType As Integer, ByVal RalroRioModuleID As Integer) As IDataReader

        ''' <summary>
        ''' Takes no RelationshipType, so it is not filtered by type.
        ''' </summary>
        Public MustOverride Function GetArticle_RelatedArticle_sByArticleIDs(ByVal ArticleIDs As String) As IDataReader
        ''' <summary>
        ''' ArticleID, RelatedArticleID, RelationshipType: three Integers. Swapping the first two
        ''' compiles and reverses the direction of the link.
        ''' </summary>
        Public MustOverride Function AddArticle_RelatedArticle(ByVal ArticleID As Integer, ByVal RelatedArticleID As Integer, ByVal RelationshipType As Integer) As Integer
        ''' <summary>
        ''' Deletes by the link row ID.
        ''' </summary>
        Public MustOverride Sub DeleteArticle_RelatedArticle(ByVal ID As Integer)
        ''' <summary>
        ''' Needs all three values used by AddArticle_RelatedArticle, in the same order, and returns
        ''' a Boolean.
        ''' </summary>
        Public MustOverride Function DeleteArticle_RelatedArticle_ByArticleIDandRelatedArticleID(ByVal ArticleID As Integer, ByVal RelatedArticleID As Integer, ByVal RelationshipType As Integer) As Boolean

#End Region

#Region " Content Type Icon/Resource Files - PfPub_ArticleFile_ "

        ''' <summary>
        ''' Keyed by ArticleID.
        ''' </summary>
        Public MustOverride Function GetArticleFilesByArticleID(ByVal ArticleID As Integer) As IDataReader
        ''' <summary>
        ''' Keyed by FileID.
        ''' </summary>
        Public MustOverride Function GetArticleFile(ByVal FileID As Integer) As IDataReader
        ''' <summary>
        ''' Narrows GetArticleFilesByArticleID by a Type Integer.
        ''' </summary>
        Public MustOverride Function GetArticleFilesByArticleIDAndType(ByVal ArticleID As Integer, ByVal Type As Integer) As IDataReader
        ''' <summary>
        ''' ContentType is an Integer, and DNNFileID is a String, unlike the Integer IDs elsewhere.
        ''' Path, Filename and FullFilename are three adjacent Strings.
        ''' </summary>
        Public MustOverride Function AddArticleFile( _
          ByVal ArticleID As Integer, _
          ByVal ContentTitle As String, _
          ByVal ContentType As Integer, _
          ByVal Path As String, _
          ByVal Filename As String, _
          ByVal FullFilename As String, _
          ByVal DNNFileID As String _
          ) As Integer

        ''' <summary>
        ''' Returns a Boolean.
        ''' </summary>
        Public MustOverride Function DeleteArticleFile(ByVal FileID As Integer) As Boolean
        ''' <summary>
        ''' Takes no arguments, so nothing in the signature scopes it by portal or article.
        ''' </summary>
        Public MustOverride Function GetRelatedArticleFiles() As IDataReader
#End Region

#Region " PfPub_InfoTasks_ "
        ''' <summary>
        ''' ReceiverUserID, PortalID, NotCompleteOnly, Locale.
        ''' </summary>
        Public MustOverride Function GetInfoTasksByReceiverUserID(ByVal ReceiverUserID As Integer, ByVal PortalID As Integer, ByVal NotCompleteOnly As Boolean, ByVal Locale As String) As IDataReader
        ''' <summary>
        ''' ReceiverUserID, ArticleID and PortalID are three adjacent Integers, and no Locale is
        ''' taken.
        ''' </summary>
        Public MustOverride Function GetInfoTasksByReceiverUserIDandArticleID(ByVal ReceiverUserID As Integer, _
                                                                                      ByVal ArticleID As Integer, _
                                                                                      ByVal PortalID As Integer, ByVal NotCompleteOnly As Boolean) As IDataReader
        ''' <summary>
        ''' Takes OrderBy and OrderDirection Strings, which no other task read accepts.
        ''' </summary>
        Public MustOverride Function GetInfoTasksByArticleID(ByVal ArticleID As Integer, ByVal PortalID As Integer, ByVal NotCompleteOnly As Boolean, ByVal OrderBy As String, ByVal OrderDirection As String) As IDataReader
        ''' <summary>
        ''' Type follows PortalID here, and no Locale is taken.
        ''' </summary>
        Public MustOverride Function GetInfoTasksByReceiverUserIDandType(ByVal ReceiverUserID As Integer, _
                                                                                 ByVal PortalID As Integer, _
                                                                                 ByVal Type As Integer, ByVal NotCompleteOnly As Boolean) As IDataReader
        ''' <summary>
        ''' PortalID comes first, unlike the receiver-based reads, which put ReceiverUserID first.
        ''' </summary>
        Public MustOverride Function GetInfoTasksByType(ByVal PortalID As Integer, ByVal Type As Integer, ByVal NotCompleteOnly As Boolean, ByVal Locale As String) As IDataReader
        ''' <summary>
        ''' TaskID, PortalID, then NotCompleteOnly.
        ''' </summary>
        Public MustOverride Function GetInfoTask_(ByVal TaskID As Integer, ByVal PortalID As Integer, ByVal NotCompleteOnly As Boolean) As IDataReader
        ''' <summary>
        ''' Twelve arguments. ArticleID through ReceiverUserID are five adjacent Integers, so their
        ''' order is unchecked. CompleteExisting is the last argument, and UpdateInfoTask_ has no
        ''' such argument.
        ''' </summary>
        Public MustOverride Function AddInfoTask_( _
        ByVal ArticleID As Integer, _
        ByVal PortalID As Integer, _
        ByVal IssueID As Integer, _
        ByVal SenderUserID As Integer, _
        ByVal ReceiverUserID As Integer, _
        ByVal CreatedDate As Date, _
        ByVal IsHighPriority As Boolean, _
        ByVal Title As String, _
        ByVal Notes As String, _
        ByVal Type As Integer, _
        ByVal Complete As Boolean, _
        ByVal CompleteExisting As Boolean _
        ) As Integer
        ''' <summary>
        ''' TaskID in front of the first eleven AddInfoTask_ fields, without CompleteExisting.
        ''' </summary>
        Public MustOverride Sub UpdateInfoTask_( _
        ByVal TaskID As Integer, _
        ByVal ArticleID As Integer, _
        ByVal PortalID As Integer, _
        ByVal IssueID As Integer, _
        ByVal SenderUserID As Integer, _
        ByVal ReceiverUserID As Integer, _
        ByVal CreatedDate As Date, _
        ByVal IsHighPriority As Boolean, _
        ByVal Title As String, _
        ByVal Notes As String, _
        ByVal Type As Integer, _
        ByVal Complete As Boolean _
        )
        ''' <summary>
        ''' Marks a list of tasks complete in one call; TaskIDs is a String list.
        ''' </summary>
        Public MustOverride Sub UpdateInfoTask_CompleteListOfTasks( _
        ByVal PortalID As Integer, _
            ByVal TaskIDs As String)

        ''' <summary>
        ''' TaskID before PortalID, both Integers.
        ''' </summary>
        Public MustOverride Sub DeleteInfoTask_(ByVal TaskID As Integer, ByVal PortalID As Integer)
        ''' <summary>
        ''' Keyed by TaskID.
        ''' </summary>
        Public MustOverride Function GetTaskAttachmentsByTaskID(ByVal TaskID As Integer) As IDataReader
        ''' <summary>
        ''' A Sub, so unlike most Add methods it returns no ID. Path, Name, Extension, Icon and
        ''' Description are five adjacent Strings.
        ''' </summary>
        Public MustOverride Sub AddInfoTaskAttachment_( _
            ByVal TaskID As Integer, _
            ByVal Path As String, _
            ByVal Name As String, _
            ByVal Extension As String, _
            ByVal Icon As String, _
            ByVal Description As String _
            )
#End Region

#Region " PfPub_Callout_ "
        ''' <summary>
        ''' Keyed by ArticleID.
        ''' </summary>
        Public MustOverride Function GetCallout_sByArticleID(ByVal ArticleID As Integer) As IDataReader
        ''' <summary>
        ''' Keyed by CalloutID.
        ''' </summary>
        Public MustOverride Function GetCallout_(ByVal CalloutID As Integer) As IDataReader
        ''' <summary>
        ''' Headline, CalloutText, Param1 and Param2 are four adjacent Strings, so their order is
        ''' the caller's responsibility.
        ''' </summary>
        Public MustOverride Function AddCallout_( _
        ByVal ArticleID As Integer, _
        ByVal CalloutType As Integer, _
        ByVal Enabled As Boolean, _
        ByVal Headline As String, _
        ByVal CalloutText As String, _
        ByVal Param1 As String, _
        ByVal Param2 As String _
        ) As Integer

        ''' <summary>
        ''' CalloutID in front of the seven AddCallout_ arguments, in the same order.
        ''' </summary>
        Public MustOverride Sub UpdateCallout_( _
            ByVal CalloutID As Integer, _
            ByVal ArticleID As Integer, _
        ByVal CalloutType As Integer, _
        ByVal Enabled As Boolean, _
        ByVal Headline As String, _
        ByVal CalloutText As String, _
        ByVal Param1 As String, _
        ByVal Param2 As String _
        )
        ''' <summary>
        ''' Deletes by CalloutID only.
        ''' </summary>
        Public MustOverride Sub DeleteCallout_(ByVal CalloutID As Integer)

#End Region

#Region " PfPub_General_Settings_ "
        ''' <summary>
        ''' All global settings for a portal in one reader.
        ''' </summary>
        Public MustOverride Function GetGlobalSettings(ByVal PortalID As Integer) As IDataReader
        ''' <summary>
        ''' PortalID then the setting name String.
        ''' </summary>
        Public MustOverride Function GetGlobalSettingByName(ByVal PortalID As Integer, ByVal SettingName As String) As IDataReader
        ''' <summary>
        ''' Takes the name and value as adjacent Strings after PortalID, so reversing them compiles.
        ''' </summary>
        Public MustOverride Sub UpdateGlobalSettingByName(ByVal PortalID As Integer, ByVal SettingName As String, ByVal SettingValue As String)
        ''' <summary>
        ''' Keyed by portal and name.
        ''' </summary>
        Public MustOverride Sub DeleteGlobalSettingByName(ByVal PortalID As Integer, ByVal SettingName As String)
#End Region

#Region " PfPub_Info_Global_Settings_ "
        ''' <summary>
        ''' Keyed by PortalID and a numeric SettingID, unlike the name-keyed calls in the region
        ''' above.
        ''' </summary>
        Public MustOverride Function GetInfoGlobalSettings_(ByVal PortalID As Integer, ByVal SettingID As Integer) As IDataReader
        ''' <summary>
        ''' A Sub, so no ID comes back; SettingName and SettingValue are adjacent Strings.
        ''' </summary>
        Public MustOverride Sub AddInfoGlobalSettings_( _
        ByVal PortalID As Integer, _
        ByVal SettingName As String, _
        ByVal SettingValue As String _
        )
        ''' <summary>
        ''' SettingID comes after PortalID, followed by the name and value Strings.
        ''' </summary>
        Public MustOverride Sub UpdateInfoGlobalSettings_( _
        ByVal PortalID As Integer, _
        ByVal SettingID As Integer, _
        ByVal SettingName As String, _
        ByVal SettingValue As String _
        )
        ''' <summary>
        ''' PortalID then SettingID, both Integers.
        ''' </summary>
        Public MustOverride Sub DeleteInfoGlobalSettings_( _
        ByVal PortalID As Integer, _
        ByVal SettingID As Integer _
        )
#End Region

#Region " PfPub_Tracking_ "
        ''' <summary>
        ''' Keyword, CategoryIDs and IPAddress are three adjacent Strings, and ModuleID, PortalID
        ''' and ResultsCount are three adjacent Integers, so either group can be reordered without a
        ''' compile error.
        ''' </summary>
        Public MustOverride Sub AddTrackingRecord( _
        ByVal Keyword As String, _
        ByVal CategoryIDs As String, _
        ByVal IPAddress As String, _
        ByVal ModuleID As Integer, _
        ByVal PortalID As Integer, _
        ByVal ResultsCount As Integer _
        )
#End Region

#Region " PfPub_ContentType_ "

        ''' <summary>
        ''' Eighteen arguments, written with implicit line continuation (no underscores), which
        ''' needs a compiler that supports that syntax. VideoModuleID is last.
        ''' </summary>
        Public MustOverride Function AddContentType_(
        ByVal Name As String,
        ByVal IconFile As String,
        ByVal ParentID As Integer,
        ByVal IsSystemGenerated As Boolean,
        ByVal PortalID As Integer,
        ByVal RalroRioModuleID As Integer,
        ByVal Locale As String,
        ByVal SiblingID As Integer,
        ByVal URLTitle As String,
        ByVal Title As String,
        ByVal Description As String,
        ByVal Keywords As String,
        ByVal HomepageTabID As Integer,
        ByVal HeaderTemplate As String,
        ByVal ListTemplate As String,
        ByVal DetailTabId As Integer,
        ByVal DetailTemplate As String,
        ByVal VideoModuleID As Integer
        ) As Integer

        ''' <summary>
        ''' Twenty-one arguments. The locale trio comes before VideoModuleID here, not at the very
        ''' end as in the other locale overloads, so VideoModuleID moves from position 18 to 21.
        ''' </summary>
        Public MustOverride Function AddContentType_(
        ByVal Name As String,
        ByVal IconFile As String,
        ByVal ParentID As Integer,
        ByVal IsSystemGenerated As Boolean,
        ByVal PortalID As Integer,
        ByVal RalroRioModuleID As Integer,
        ByVal Locale As String,
        ByVal SiblingID As Integer,
        ByVal URLTitle As String,
        ByVal Title As String,
        ByVal Description As String,
        ByVal Keywords As String,
        ByVal HomepageTabID As Integer,
        ByVal HeaderTemplate As String,
        ByVal ListTemplate As String,
        ByVal DetailTabId As Integer,
        ByVal DetailTemplate As String,
        ByVal AllLocaleString As String,
        ByVal DefaultLocale As String,
        ByVal CurrentLocale As String,
        ByVal VideoModuleID As Integer
        ) As Integer

        ''' <summary>
        ''' Same eighteen-argument signature as the first AddContentType_, so only the name decides
        ''' whether the add-or-update variant runs.
        ''' </summary>
        Public MustOverride Function AddUpdateContentType_(
        ByVal Name As String,
        ByVal IconFile As String,
        ByVal ParentID As Integer,
        ByVal IsSystemGenerated As Boolean,
        ByVal PortalID As Integer,
        ByVal RalroRioModuleID As Integer,
        ByVal Locale As String,
        ByVal SiblingID As Integer,
        ByVal URLTitle As String,
        ByVal Title As String,
        ByVal Description As String,
        ByVal Keywords As String,
        ByVal HomepageTabID As Integer,
        ByVal HeaderTemplate As String,
        ByVal ListTemplate As String,
        ByVal DetailTabId As Integer,
        ByVal DetailTemplate As String,
        ByVal VideoModuleID As Integer
        ) As Integer

        ''' <summary>
        ''' ContentID in front of the eighteen AddContentType_ fields, nineteen in all.
        ''' </summary>
        Public MustOverride Sub UpdateContentType_(
        ByVal ContentID As Integer,
        ByVal Name As String,
        ByVal IconFile As String,
        ByVal ParentID As Integer,
        ByVal IsSystemGenerated As Boolean,
        ByVal PortalID As Integer,
        ByVal RalroRioModuleID As Integer,
        ByVal Locale As String,
        ByVal SiblingID As Integer,
        ByVal URLTitle As String,
        ByVal Title As String,
        ByVal Description As String,
        ByVal Keywords As String,
        ByVal HomepageTabID As Integer,
        ByVal HeaderTemplate As String,
        ByVal ListTemplate As String,
        ByVal DetailTabId As Integer,
        ByVal DetailTemplate As String,
        ByVal VideoModuleID As Integer
        )

        ''' <summary>
        ''' The shared SeInfo order, with VideoModuleID added at the end as the eleventh argument.
        ''' </summary>
        Public MustOverride Sub UpdateContentTypeSeInfo_( _
            ByVal ContentID As Integer, _
            ByVal Description As String, _
            ByVal Keywords As String, _
            ByVal URLTitle As String, _
            ByVal Title As String, _
            ByVal HomepageTabID As Integer, _
            ByVal HeaderTemplate As String, _
            ByVal ListTemplate As String, _
            ByVal DetailTabId As Integer, _
            ByVal DetailTemplate As String, _
            ByVal VideoModuleID As Integer _
            )

        ''' <summary>
        ''' Keyed by ContentID.
        ''' </summary>
        Public MustOverride Function GetContentType_(ByVal ContentID As Integer) As IDataReader
        ''' <summary>
        ''' The name String, then PortalID, then Locale.
        ''' </summary>
        Public MustOverride Function GetContentType_ByName(ByVal Name As String, ByVal PortalID As Integer, ByVal Locale As String) As IDataReader
        ''' <summary>
        ''' Every content type for the portal, with no locale argument.
        ''' </summary>
        Public MustOverride Function GetContentTypes_(ByVal PortalID As Integer) As IDataReader
        ''' <summary>
        ''' PortalID, a module ID list, then Locale.
        ''' </summary>
        Public MustOverride Function GetContentTypesToModule_(ByVal PortalID As Integer, ByVal RalroRioModuleIDs As String, ByVal Locale As String) As IDataReader

        ''' <summary>
        ''' Deletes by ContentID only.
        ''' </summary>
        Public MustOverride Sub DeleteContentType_(ByVal ContentID As Integer)

        ''' <summary>
        ''' Same three-argument shape as the other ForNewLocales methods.
        ''' </summary>
        Public MustOverride Sub AddContentTypesForNewLocales_(ByVal PortalID As Integer, ByVal NewLocaleString As String, ByVal DefaultLocale As String)

        ''' <summary>
        ''' PortalID before ContentID, both Integers.
        ''' </summary>
        Public MustOverride Function GetAllSiblingContentTypesByContentID(ByVal PortalID As Integer, ByVal ContentID As Integer) As IDataReader

#End Region

#Region " Pf_Pub Video File Table - "

        ''' <summary>
        ''' Thirteen arguments. The hosting flags HostedLocally, HostedElsewhere, HostedAmazon and
        ''' HostedOtherServer are Booleans scattered among the Strings. The last two are adjacent,
        ''' so a swap between them compiles.
        ''' </summary>
        Public MustOverride Function AddVideoFile( _
         ByVal VideoID As Integer, _
         ByVal Path As String, _
         ByVal Filename As String, _
         ByVal FullFilename As String, _
         ByVal HostedLocally As Boolean, _
         ByVal EmbedCode As String, _
         ByVal HostedElsewhere As Boolean, _
         ByVal ExternalUrl As String, _
         ByVal AmazonBucket As String, _
         ByVal AmazonFileName As String, _
         ByVal HostedAmazon As Boolean, _
         ByVal HostedOtherServer As Boolean, _
         ByVal QualityType As Integer _
         ) As Integer

        ''' <summary>
        ''' The singular form; GetAllVideoFilesByVideoID below is the one named for every file of
        ''' the video.
        ''' </summary>
        Public MustOverride Function GetVideoFileByVideoID(ByVal VideoID As Integer) As IDataReader
        ''' <summary>
        ''' Keyed by the same VideoID as GetVideoFileByVideoID.
        ''' </summary>
        Public MustOverride Function GetAllVideoFilesByVideoID(ByVal VideoID As Integer) As IDataReader

        ''' <summary>
        ''' FileID in front of the thirteen AddVideoFile arguments, in the same order.
        ''' </summary>
        Public MustOverride Sub UpdateVideoFile( _
            ByVal FileID As Integer, _
            ByVal VideoID As Integer, _
            ByVal Path As String, _
            ByVal Filename As String, _
            ByVal FullFilename As String, _
            ByVal HostedLocally As Boolean, _
            ByVal EmbedCode As String, _
            ByVal HostedElsewhere As Boolean, _
            ByVal ExternalUrl As String, _
            ByVal AmazonBucket As String, _
            ByVal AmazonFileName As String, _
            ByVal HostedAmazon As Boolean, _
            ByVal HostedOtherServer As Boolean, _
            ByVal QualityType As Integer _
            )

        ''' <summary>
        ''' Deletes by VideoID, not by FileID.
        ''' </summary>
        Public MustOverride Sub DeleteVideoFilesByVideoID(ByVal VideoID As Integer)

#End Region


#Region " Not Found Messages (Localized Alert Messages) "

        ''' <summary>
        ''' Locale and DefaultLocale are adjacent Strings, so their order is unchecked.
        ''' </summary>
        Public MustOverride Function GetNotFoundMessage_s(ByVal PortalID As Integer, ByVal Locale As String, ByVal DefaultLocale As String) As IDataReader
        ''' <summary>
        ''' MessageID, PortalID, Title, Description, then Locale; the last three are adjacent
        ''' Strings.
        ''' </summary>
        Public MustOverride Sub UpdateNotFoundMessage_(ByVal MessageID As Integer, ByVal PortalID As Integer, ByVal Title As String, ByVal Description As String, ByVal Locale As String)
#End Region

    End Class

End Namespace
