' Maps the article module's data operations onto SQL Server stored procedures through SqlHelper,
' as the concrete DataProvider the module's data layer calls. The constructor runs first and fixes
' four settings from the connection configuration and the "data" provider section: the connection
' string, provider path, object qualifier and database owner. All public methods except
' AddSMAction and DeleteSMAction build a procedure name from owner, qualifier, the RALRORA_ prefix
' and a fixed suffix, then make exactly one SqlHelper call. Read methods hand back an open
' IDataReader, add methods return the procedure's first selected value as an Integer, and update
' and delete methods return nothing.
Option Strict On
Option Explicit On

Imports Microsoft.ApplicationBlocks.Data

Imports DotNetNuke.Common.Utilities


''' <summary>
''' Each public method maps to one stored procedure named DatabaseOwner + ObjectQualifier +
''' "RALRORA_" + a fixed suffix. SqlHelper matches the values to the procedure's parameters by
''' position, not by name. The order and count of arguments in every call must therefore match
''' the procedure's parameter list exactly. A count mismatch throws, and a reordered list of
''' values of the same type writes to the wrong columns without error. Every call opens its own
''' connection, so no transaction spans two calls made by the same caller.
''' </summary>
Public Class SqlDataProvider

	Inherits DataProvider

#Region "Private Members"

	''' <summary>
	''' Names the section of the DotNetNuke provider configuration that this class reads. The field
	''' initializer on _providerConfiguration passes it to GetProviderConfiguration.
	''' </summary>
	Private Const ProviderType As String = "data"
	''' <summary>
	''' Inserted between the object qualifier and each procedure suffix, so the module's procedures
	''' share one prefix. The two SM methods at the end build their names without it.
	''' </summary>
	Private Const ModuleQualifier As String = "RALRORA_"

	''' <summary>
	''' A field initializer, which runs before the body of Sub New. The constructor can therefore
	''' already look up the default provider in it.
	''' </summary>
	Private _providerConfiguration As DotNetNuke.Framework.Providers.ProviderConfiguration = DotNetNuke.Framework.Providers.ProviderConfiguration.GetProviderConfiguration(ProviderType)
	''' <summary>
	''' This field and the three below are assigned once in Sub New and are only read after that,
	''' through the read-only properties.
	''' </summary>
	Private _connectionString As String
	Private _providerPath As String
	Private _objectQualifier As String
	Private _databaseOwner As String

#End Region

#Region "Constructors"

	''' <summary>
	''' Only the connection string has a precedence rule: the value from web.config wins, and the
	''' provider attribute is used only when that value is empty. The qualifier and owner are
	''' normalised here once, so the methods below can concatenate them without checking separators.
	''' </summary>
	Sub New()

		' Read the configuration specific information for this provider
		Dim objProvider As DotNetNuke.Framework.Providers.Provider = CType(_providerConfiguration.Providers(_providerConfiguration.DefaultProvider), DotNetNuke.Framework.Providers.Provider)

		' Read the attributes for this provider

		'Get Connection string from web.config
		_connectionString = Config.GetConnectionString()

		' In Visual Basic, a string that is Nothing compares equal to "". A connection string that
		' is missing therefore falls back to the provider attribute in the same way as an empty
		' one.
		If _connectionString = "" Then
			' Use connection string specified in provider
			_connectionString = objProvider.Attributes("connectionString")
		End If

		' Stored exactly as configured. Unlike the qualifier and the owner below, it gets no
		' trailing separator added.
		_providerPath = objProvider.Attributes("providerPath")

		_objectQualifier = objProvider.Attributes("objectQualifier")
		' Makes the qualifier end in "_" so it can sit directly in front of the module prefix.
		' "dnn" becomes "dnn_" and "dnn_" is left alone, giving names such as
		' "dnn_RALRORA_GetDNNArticles". An empty qualifier stays empty, and names then start
		' with "RALRORA_".
		If _objectQualifier <> "" And _objectQualifier.EndsWith("_") = False Then
			_objectQualifier += "_"
		End If

		_databaseOwner = objProvider.Attributes("databaseOwner")
		' Same rule with a "." separator: "dbo" becomes "dbo.", so a full name reads
		' "dbo.dnn_RALRORA_GetDNNArticles". An empty owner leaves the name unqualified, and
		' SQL Server resolves it against the caller's default schema.
		If _databaseOwner <> "" And _databaseOwner.EndsWith(".") = False Then
			_databaseOwner += "."
		End If

	End Sub

#End Region

#Region "Properties"

	''' <summary>
	''' Every data method reads the connection string through this property, so all calls use the
	''' single value resolved in Sub New.
	''' </summary>
	Public ReadOnly Property ConnectionString() As String
		Get
			Return _connectionString
		End Get
	End Property

	''' <summary>
	''' Returns the providerPath attribute exactly as configured.
	''' </summary>
	Public ReadOnly Property ProviderPath() As String
		Get
			Return _providerPath
		End Get
	End Property

	''' <summary>
	''' When not empty, the value already ends in "_". Code that concatenates it must not add
	''' another underscore.
	''' </summary>
	Public ReadOnly Property ObjectQualifier() As String
		Get
			Return _objectQualifier
		End Get
	End Property

	''' <summary>
	''' When not empty, the value already ends in ".". Concatenating it directly in front of the
	''' qualifier gives a two-part name such as "dbo.dnn_RALRORA_...".
	''' </summary>
	Public ReadOnly Property DatabaseOwner() As String
		Get
			Return _databaseOwner
		End Get
	End Property

#End Region

#Region "Private Methods"

	Private Function GetFullyQualifiedName(ByVal name As String) As String
		' Builds the same name as the inline concatenations below, for example "dbo." + "dnn_"
		' + "RALRORA_" + "GetDNNArticles".
		Return DatabaseOwner + ObjectQualifier + ModuleQualifier + name
	End Function

	''' <summary>
	''' Converts DotNetNuke's per-type null markers into SQL NULL. If Field equals the marker for
	''' its type, for example Null.NullInteger for an Integer or Null.NullDate for a Date, the
	''' result is DBNull.Value. Any other value is returned unchanged. An argument sent without this
	''' wrapper keeps the marker as an ordinary value, so the choice of which arguments to wrap
	''' decides which columns can receive NULL.
	''' </summary>
	Private Function GetNull(ByVal Field As Object) As Object
		Return DotNetNuke.Common.Utilities.Null.GetNull(Field, DBNull.Value)
	End Function

#End Region

#Region "Public Methods"

	''' <summary>
	''' Returns the procedure's result set as a forward-only reader. The reader keeps open the
	''' connection that SqlHelper opened for it, and closing the reader releases that connection.
	''' Callers should close or dispose each reader returned by this class once they have read it.
	''' </summary>
	Public Overrides Function GetDNNArticles(ByVal ModuleId As Integer, ByVal ViewOrder As String) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetDNNArticles", ModuleId, ViewOrder), IDataReader)

	End Function

	''' <summary>
	''' The Approve flag chooses a different procedure, GetApprovedDNNArticles, and is sent as its
	''' third value. The two-argument overload above calls a procedure that takes only ModuleId and
	''' ViewOrder.
	''' </summary>
	Public Overrides Function GetDNNArticles(ByVal ModuleId As Integer, ByVal ViewOrder As String, ByVal Approve As Boolean) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetApprovedDNNArticles", ModuleId, ViewOrder, Approve), IDataReader)

	End Function

	''' <summary>
	''' Same shape as GetDNNArticles, but the first value is a category id instead of a module id.
	''' ViewOrder is passed through as text, and the procedure decides how to apply it.
	''' </summary>
	Public Overrides Function GetDNNArticlesByCategoryID(ByVal CategoryID As Integer, ByVal ViewOrder As String) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetDNNArticlesByCategoryID", CategoryID, ViewOrder), IDataReader)

	End Function


	''' <summary>
	''' The three-argument overload switches to the "Approved" variant of the procedure and sends
	''' the flag third, after CategoryID and ViewOrder.
	''' </summary>
	Public Overrides Function GetDNNArticlesByCategoryID(ByVal CategoryID As Integer, ByVal ViewOrder As String, ByVal Approved As Boolean) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetApprovedDNNArticlesByCategoryID", CategoryID, ViewOrder, Approved), IDataReader)

	End Function

	''' <summary>
	''' Only an approved-filter form exists for portal scope. The procedure receives PortalID,
	''' ViewOrder and Approved, in that order.
	''' </summary>
	Public Overrides Function GetDNNArticlesByPortalID(ByVal PortalID As Integer, ByVal ViewOrder As String, ByVal Approved As Boolean) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetApprovedDNNArticlesByPortalID", PortalID, ViewOrder, Approved), IDataReader)

	End Function

	''' <summary>
	''' Calls the "All" procedure with ModuleId and ViewOrder. GetDNNArticles is a separate
	''' procedure that takes the same two values.
	''' </summary>
	Public Overrides Function GetAllDNNArticles(ByVal ModuleId As Integer, ByVal ViewOrder As String) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetAllDNNArticles", ModuleId, ViewOrder), IDataReader)

	End Function

	''' <summary>
	''' Adds the Approve flag as the third value and switches the suffix to
	''' GetAllApprovedDNNArticles.
	''' </summary>
	Public Overrides Function GetAllDNNArticles(ByVal ModuleId As Integer, ByVal ViewOrder As String, ByVal Approve As Boolean) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetAllApprovedDNNArticles", ModuleId, ViewOrder, Approve), IDataReader)

	End Function

	''' <summary>
	''' Category-scoped counterpart of GetAllDNNArticles. CategoryID takes the place of the module
	''' id in the first position.
	''' </summary>
	Public Overrides Function GetAllDNNArticlesByCategoryID(ByVal CategoryID As Integer, ByVal ViewOrder As String) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetAllDNNArticlesByCategoryID", CategoryID, ViewOrder), IDataReader)

	End Function

	''' <summary>
	''' Category-scoped approved variant. The values are CategoryID, ViewOrder and Approved, in that
	''' order.
	''' </summary>
	Public Overrides Function GetAllDNNArticlesByCategoryID(ByVal CategoryID As Integer, ByVal ViewOrder As String, ByVal Approved As Boolean) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetAllApprovedDNNArticlesByCategoryID", CategoryID, ViewOrder, Approved), IDataReader)

	End Function

	''' <summary>
	''' ModuleId is sent before ItemId. GetCategory and GetExtraField take the item id first
	''' instead, so copying a call between these methods needs the order checked.
	''' </summary>
	Public Overrides Function GetDNNArticle(ByVal ModuleId As Integer, ByVal ItemId As Integer) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetDNNArticle", ModuleId, ItemId), IDataReader)

	End Function


	''' <summary>
	''' Looks up one article by ItemId alone, with no module id sent.
	''' </summary>
	Public Overrides Function GetDNNArticleByItemID(ByVal ItemId As Integer) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetDNNArticleByItemID", ItemId), IDataReader)

	End Function


	''' <summary>
	''' Sends 29 values in the order of the parameter list. ModuleId goes in raw, and each of the
	''' other 28 passes through GetNull, so a caller marks a field as absent by passing DotNetNuke's
	''' null marker for its type. The Boolean marker is False, so IsApproved = False and Featured =
	''' False also reach the procedure as NULL. The first column of the first row the procedure
	''' selects becomes the result. CType turns a Nothing scalar into 0 and throws on DBNull.
	''' </summary>
	Public Overrides Function AddDNNArticle(ByVal ModuleId As Integer, ByVal Content As String, ByVal UserId As Integer, ByVal createdByDate As Date, ByVal CategoryID As Integer, ByVal URL As String, ByVal Title As String, ByVal Description As String, ByVal ViewOrder As Integer, ByVal ViewRoles As String, ByVal Clicks As Integer, ByVal VoteTotal As Integer, ByVal VoteNumber As Integer, ByVal CommentNumber As Integer, ByVal ApprovedByUser As Integer, ByVal ApprovedDate As Date, ByVal IsApproved As Boolean, ByVal Tags As String, ByVal ExpireDate As Date, ByVal SEOTitle As String, ByVal SEODescription As String, ByVal SEOTags As String, ByVal Featured As Boolean, ByVal ReleatedURL As String, ByVal ExtraFields As String, ByVal PublishDate As Date, ByVal UpdateDate As Date, ByVal Pagenumber As Integer, ByVal RelatedEntryID As Integer) As Integer

		Return CType(SqlHelper.ExecuteScalar(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "AddDNNArticle", ModuleId, GetNull(Content), GetNull(UserId), GetNull(createdByDate), GetNull(CategoryID), GetNull(URL), GetNull(Title), GetNull(Description), GetNull(ViewOrder), GetNull(ViewRoles), GetNull(Clicks), GetNull(VoteTotal), GetNull(VoteNumber), GetNull(CommentNumber), GetNull(ApprovedByUser), GetNull(ApprovedDate), GetNull(IsApproved), GetNull(Tags), GetNull(ExpireDate), GetNull(SEOTitle), GetNull(SEODescription), GetNull(SEOTags), GetNull(Featured), GetNull(ReleatedURL), GetNull(ExtraFields), GetNull(PublishDate), GetNull(UpdateDate), GetNull(Pagenumber), GetNull(RelatedEntryID)), Integer)

	End Function


	''' <summary>
	''' Sends 30 values: ModuleId and ItemId raw, then the same 28 GetNull-wrapped fields in the
	''' same order as AddDNNArticle. A new article field has to be added to both methods, both
	''' procedures and the base class signatures at the same position.
	''' </summary>
	Public Overrides Sub UpdateDNNArticle(ByVal ModuleId As Integer, ByVal ItemId As Integer, ByVal Content As String, ByVal UserId As Integer, ByVal createdByDate As Date, ByVal CategoryID As Integer, ByVal URL As String, ByVal Title As String, ByVal Description As String, ByVal ViewOrder As Integer, ByVal ViewRoles As String, ByVal Clicks As Integer, ByVal VoteTotal As Integer, ByVal VoteNumber As Integer, ByVal CommentNumber As Integer, ByVal ApprovedByUser As Integer, ByVal ApprovedDate As Date, ByVal IsApproved As Boolean, ByVal Tags As String, ByVal ExpireDate As Date, ByVal SEOTitle As String, ByVal SEODescription As String, ByVal SEOTags As String, ByVal Featured As Boolean, ByVal ReleatedURL As String, ByVal ExtraFields As String, ByVal PublishDate As Date, ByVal UpdateDate As Date, ByVal Pagenumber As Integer, ByVal RelatedEntryID As Integer)

		SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "UpdateDNNArticle", ModuleId, ItemId, GetNull(Content), GetNull(UserId), GetNull(createdByDate), GetNull(CategoryID), GetNull(URL), GetNull(Title), GetNull(Description), GetNull(ViewOrder), GetNull(ViewRoles), GetNull(Clicks), GetNull(VoteTotal), GetNull(VoteNumber), GetNull(CommentNumber), GetNull(ApprovedByUser), GetNull(ApprovedDate), GetNull(IsApproved), GetNull(Tags), GetNull(ExpireDate), GetNull(SEOTitle), GetNull(SEODescription), GetNull(SEOTags), GetNull(Featured), GetNull(ReleatedURL), GetNull(ExtraFields), GetNull(PublishDate), GetNull(UpdateDate), GetNull(Pagenumber), GetNull(RelatedEntryID))

	End Sub

	''' <summary>
	''' Sends ModuleId and then ItemId.
	''' </summary>
	Public Overrides Sub DeleteDNNArticle(ByVal ModuleId As Integer, ByVal ItemId As Integer)

		SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "DeleteDNNArticle", ModuleId, ItemId)

	End Sub

	''' <summary>
	''' The procedure suffix is the singular "GetDNNArticleByTitle" even though the method name is
	''' plural. Title is sent as given, not through GetNull.
	''' </summary>
	Public Overrides Function GetDNNArticlesByTitle(ByVal ModuleId As Integer, ByVal Title As String) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetDNNArticleByTitle", ModuleId, Title), IDataReader)

	End Function

	''' <summary>
	''' itemID is sent first and moduleId second, the reverse of GetDNNArticle. The procedure name
	''' follows the DNNArticleCategory&lt;Verb&gt; pattern rather than Get&lt;Entity&gt;.
	''' </summary>
	Public Overrides Function GetCategory(ByVal itemID As Integer, ByVal moduleId As Integer) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "DNNArticleCategoryGet", itemID, moduleId), IDataReader)

	End Function

	''' <summary>
	''' No values are sent, so nothing here limits the rows to a module or a portal.
	''' </summary>
	Public Overrides Function ListCategory() As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "DNNArticleCategoryList"), IDataReader)

	End Function

	''' <summary>
	''' Sends moduleID and then the ViewOrder text.
	''' </summary>
	Public Overrides Function GetCategoryByModules(ByVal moduleID As Integer, ByVal ViewOrder As String) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "DNNArticleCategoryGetByModules", moduleID, ViewOrder), IDataReader)

	End Function

	''' <summary>
	''' Three values: ModuleID, ParentID and ViewOrder. The procedure receives the parent id as
	''' given, including any marker value.
	''' </summary>
	Public Overrides Function GetCategoryByParent(ByVal ModuleID As Integer, ByVal ParentID As Integer, ByVal ViewOrder As String) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "DNNArticleCategoryGetByParent", ModuleID, ParentID, ViewOrder), IDataReader)

	End Function

	''' <summary>
	''' Sends 16 values. moduleID and imagePath are sent as given, so an imagePath equal to the
	''' string null marker reaches the procedure as that string. The following 14 values pass
	''' through GetNull and may arrive as NULL. The first selected value is converted to Integer as
	''' in AddDNNArticle.
	''' </summary>
	Public Overrides Function AddCategory(ByVal moduleID As Integer, ByVal imagePath As String, ByVal title As String, ByVal description As String, ByVal viewOrder As Integer, ByVal createdDate As Date, ByVal createdByUser As String, ByVal parentid As Integer, ByVal level As Integer, ByVal Moderator As String, ByVal IsAutoApprove As Boolean, ByVal IsEmailNotification As Boolean, ByVal EmailAddress As String, ByVal ViewRoles As String, ByVal AddRoles As String, ByVal categorylink As String) As Integer

		Return CType(SqlHelper.ExecuteScalar(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "DNNArticleCategoryAdd", moduleID, imagePath, GetNull(title), GetNull(description), GetNull(viewOrder), GetNull(createdDate), GetNull(createdByUser), GetNull(parentid), GetNull(level), GetNull(Moderator), GetNull(IsAutoApprove), GetNull(IsEmailNotification), GetNull(EmailAddress), GetNull(ViewRoles), GetNull(AddRoles), GetNull(categorylink)), Integer)

	End Function

	''' <summary>
	''' Sends 17 values: itemID, moduleID and imagePath raw, then the same 14 wrapped fields in the
	''' same order as AddCategory.
	''' </summary>
	Public Overrides Sub UpdateCategory(ByVal itemID As Integer, ByVal moduleID As Integer, ByVal imagePath As String, ByVal title As String, ByVal description As String, ByVal viewOrder As Integer, ByVal createdDate As Date, ByVal createdByUser As String, ByVal parentid As Integer, ByVal level As Integer, ByVal Moderator As String, ByVal IsAutoApprove As Boolean, ByVal IsEmailNotification As Boolean, ByVal EmailAddress As String, ByVal ViewRoles As String, ByVal AddRoles As String, ByVal categorylink As String)

		SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "DNNArticleCategoryUpdate", itemID, moduleID, imagePath, GetNull(title), GetNull(description), GetNull(viewOrder), GetNull(createdDate), GetNull(createdByUser), GetNull(parentid), GetNull(level), GetNull(Moderator), GetNull(IsAutoApprove), GetNull(IsEmailNotification), GetNull(EmailAddress), GetNull(ViewRoles), GetNull(AddRoles), GetNull(categorylink))

	End Sub

	''' <summary>
	''' Only itemID is sent, so the procedure alone decides what happens to articles or child
	''' categories under it.
	''' </summary>
	Public Overrides Sub DeleteCategory(ByVal itemID As Integer)

		SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "DNNArticleCategoryDelete", itemID)

	End Sub

	''' <summary>
	''' The first value is the fixed string "DNNArticle", so callers supply only the portal and tab
	''' ids. The name is joined with &amp; between qualifier and prefix. For strings, &amp; and +
	''' give the same text, so the resolved name follows the same pattern as the others.
	''' </summary>
	Public Overrides Function GetModules(ByVal portalid As Integer, ByVal tabid As Integer) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier & ModuleQualifier & "GetModulesByFriendlyNamePortalIDTabID", "DNNArticle", portalid, tabid), IDataReader)

	End Function

	''' <summary>
	''' Portal-wide form of GetModules. It sends the same fixed "DNNArticle" string first, then
	''' portalid.
	''' </summary>
	Public Overrides Function GetModulesPortal(ByVal portalid As Integer) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetModulesByFriendlyNamePortalID", "DNNArticle", portalid), IDataReader)

	End Function

	''' <summary>
	''' Returns a single comment selected by its id.
	''' </summary>
	Public Overrides Function GetDNNArticleComment(ByVal commentID As Integer) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "DNNArticleCommentGet", commentID), IDataReader)

	End Function

	''' <summary>
	''' No values are sent, so the procedure returns rows without any filter from this side.
	''' </summary>
	Public Overrides Function ListDNNArticleComment() As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "DNNArticleCommentList"), IDataReader)

	End Function

	''' <summary>
	''' itemID here is the article's id, which the procedure name confirms by its DNNArticle suffix.
	''' </summary>
	Public Overrides Function GetDNNArticleCommentByDNNArticle(ByVal itemID As Integer) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "DNNArticleCommentGetByDNNArticle", itemID), IDataReader)

	End Function

	''' <summary>
	''' All 11 values pass through GetNull, including myCMSID, so an article id equal to
	''' Null.NullInteger is sent as NULL. hidden = False is also sent as NULL, because False is the
	''' Boolean marker. The Integer result comes from the first selected value.
	''' </summary>
	Public Overrides Function AddDNNArticleComment(ByVal myCMSID As Integer, ByVal createdByUser As String, ByVal createdDate As Date, ByVal title As String, ByVal comment As String, ByVal rating As Integer, ByVal createdUserIP As String, ByVal hidden As Boolean, ByVal createdbyuserid As Integer, ByVal email As String, ByVal website As String) As Integer

		Return CType(SqlHelper.ExecuteScalar(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "DNNArticleCommentAdd", GetNull(myCMSID), GetNull(createdByUser), GetNull(createdDate), GetNull(title), GetNull(comment), GetNull(rating), GetNull(createdUserIP), GetNull(hidden), GetNull(createdbyuserid), GetNull(email), GetNull(website)), Integer)

	End Function

	''' <summary>
	''' Sends 12 values: commentID raw, then the same 11 wrapped values in the same order as
	''' AddDNNArticleComment.
	''' </summary>
	Public Overrides Sub UpdateDNNArticleComment(ByVal commentID As Integer, ByVal myCMSID As Integer, ByVal createdByUser As String, ByVal createdDate As Date, ByVal title As String, ByVal comment As String, ByVal rating As Integer, ByVal createdUserIP As String, ByVal hidden As Boolean, ByVal createdbyuserid As Integer, ByVal email As String, ByVal website As String)

		SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "DNNArticleCommentUpdate", commentID, GetNull(myCMSID), GetNull(createdByUser), GetNull(createdDate), GetNull(title), GetNull(comment), GetNull(rating), GetNull(createdUserIP), GetNull(hidden), GetNull(createdbyuserid), GetNull(email), GetNull(website))

	End Sub

	''' <summary>
	''' Deletes by commentID only.
	''' </summary>
	Public Overrides Sub DeleteDNNArticleComment(ByVal commentID As Integer)

		SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "DNNArticleCommentDelete", commentID)

	End Sub

	''' <summary>
	''' Returns comments for the module id given.
	''' </summary>
	Public Overrides Function GetDNNArticleCommentByModuleID(ByVal moduleid As Integer) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "DNNArticleCommentGetByModuleID", moduleid), IDataReader)

	End Function

	''' <summary>
	''' Sends moduleid first and AuthorID second.
	''' </summary>
	Public Overrides Function GetDNNArticleCommentByModuleIDAuthorID(ByVal moduleid As Integer, ByVal AuthorID As Integer) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "DNNArticleCommentGetByModuleIDAuthorID", moduleid, AuthorID), IDataReader)

	End Function

	''' <summary>
	''' Same shape as the author variant, with UserID in the second position.
	''' </summary>
	Public Overrides Function GetDNNArticleCommentByModuleIDUserID(ByVal moduleid As Integer, ByVal UserID As Integer) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "DNNArticleCommentGetByModuleIDUserID", moduleid, UserID), IDataReader)

	End Function

	''' <summary>
	''' All three values pass through GetNull, so an unset id or rating given as Null.NullInteger
	''' becomes NULL.
	''' </summary>
	Public Overrides Sub AddDNNArticleUserRating(ByVal ArticleID As Integer, ByVal UserID As Integer, ByVal Rating As Integer)

		SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "AddDNNArticleUserRating", GetNull(ArticleID), GetNull(UserID), GetNull(Rating))

	End Sub

	''' <summary>
	''' ItemID is wrapped in GetNull, unlike the raw ids used by most other delete methods here.
	''' </summary>
	Public Overrides Sub DeleteDNNArticleUserRating(ByVal ItemID As Integer)

		SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "DeleteDNNArticleUserRating", GetNull(ItemID))

	End Sub

	''' <summary>
	''' Sends articleid then userid, both raw.
	''' </summary>
	Public Overrides Function GetDNNArticleUserRating(ByVal articleid As Integer, ByVal userid As Integer) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetDNNArticleUserRating", articleid, userid), IDataReader)

	End Function

	''' <summary>
	''' Procedure suffix ends in ByArticleID, while the method name ends in ByArticle.
	''' </summary>
	Public Overrides Function GetDNNArticleUserRatingByArticle(ByVal articleid As Integer) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetDNNArticleUserRatingByArticleID", articleid), IDataReader)

	End Function

	''' <summary>
	''' Procedure suffix ends in ByUserID, while the method name ends in ByUser.
	''' </summary>
	Public Overrides Function GetDNNArticleUserRatingByUser(ByVal userid As Integer) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetDNNArticleUserRatingByUserID", userid), IDataReader)

	End Function

	''' <summary>
	''' Four values in the order ArticleID, ItemID, UserID, Rating. ItemID alone is sent raw; the
	''' other three pass through GetNull.
	''' </summary>
	Public Overrides Sub UpdateDNNArticleUserRating(ByVal ArticleID As Integer, ByVal ItemID As Integer, ByVal UserID As Integer, ByVal Rating As Integer)

		SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "UpdateDNNArticleUserRating", GetNull(ArticleID), ItemID, GetNull(UserID), GetNull(Rating))

	End Sub

	''' <summary>
	''' Five values are sent, in the order ArticleID, URL, Title, ViewOrder, ViewRoles. ArticleID
	''' goes in raw and the rest through GetNull.
	''' </summary>
	Public Overrides Sub AddDNNArticleFile(ByVal ArticleID As Integer, ByVal ItemId As Integer, ByVal URL As String, ByVal Title As String, ByVal ViewOrder As Integer, ByVal ViewRoles As String)

		SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "AddDNNArticleFile", ArticleID, GetNull(URL), GetNull(Title), GetNull(ViewOrder), GetNull(ViewRoles))

	End Sub

	''' <summary>
	''' Deletes by ItemId only.
	''' </summary>
	Public Overrides Sub DeleteDNNArticleFile(ByVal ItemId As Integer)

		SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "DeleteDNNArticleFile", ItemId)

	End Sub

	''' <summary>
	''' Returns one file row by ItemId.
	''' </summary>
	Public Overrides Function GetDNNArticleFile(ByVal ItemId As Integer) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetDNNArticleFile", ItemId), IDataReader)

	End Function


	''' <summary>
	''' Returns the files attached to ArticleId.
	''' </summary>
	Public Overrides Function GetDNNArticleFileByArticle(ByVal ArticleId As Integer) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetDNNArticleFileByArticle", ArticleId), IDataReader)

	End Function


	''' <summary>
	''' Six values: ArticleID and ItemId raw, then URL, Title, ViewOrder and ViewRoles through
	''' GetNull. This is the same order as the add call with ItemId inserted second.
	''' </summary>
	Public Overrides Sub UpdateDNNArticleFile(ByVal ArticleID As Integer, ByVal ItemId As Integer, ByVal URL As String, ByVal Title As String, ByVal ViewOrder As Integer, ByVal ViewRoles As String)

		SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "UpdateDNNArticleFile", ArticleID, ItemId, GetNull(URL), GetNull(Title), GetNull(ViewOrder), GetNull(ViewRoles))

	End Sub

	''' <summary>
	''' Tag is sent as given, not through GetNull. The Integer result is the first value the
	''' procedure selects, converted by CType.
	''' </summary>
	Public Overrides Function AddDNNArticleTag(ByVal ModuleID As Integer, ByVal Tag As String) As Integer

		Return CType(SqlHelper.ExecuteScalar(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "AddDNNArticleTag", ModuleID, Tag), Integer)

	End Function

	''' <summary>
	''' Links a tag to an article. TagID is sent first and ArticleID second.
	''' </summary>
	Public Overrides Sub AddDNNArticleTagInArticle(ByVal TagID As Integer, ByVal ArticleID As Integer)

		SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "AddDNNArticleTagInArticle", TagID, ArticleID)

	End Sub

	''' <summary>
	''' Sends ModuleID then ItemId.
	''' </summary>
	Public Overrides Sub DeleteDNNArticleTag(ByVal ModuleID As Integer, ByVal ItemId As Integer)

		SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "DeleteDNNArticleTag", ModuleID, ItemId)

	End Sub

	''' <summary>
	''' Undoes AddDNNArticleTagInArticle with the same two values in the same order.
	''' </summary>
	Public Overrides Sub DeleteDNNArticleTagInArticle(ByVal TagID As Integer, ByVal ArticleID As Integer)

		SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "DeleteDNNArticleTagInArticle", TagID, ArticleID)

	End Sub

	''' <summary>
	''' Sends ModuleId then ItemId.
	''' </summary>
	Public Overrides Function GetDNNArticleTag(ByVal ModuleId As Integer, ByVal ItemId As Integer) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetDNNArticleTag", ModuleId, ItemId), IDataReader)

	End Function

	''' <summary>
	''' Looks up a tag by its text within a module. The name is sent as given.
	''' </summary>
	Public Overrides Function GetDNNArticleTagByName(ByVal ModuleId As Integer, ByVal name As String) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetDNNArticleTagByName", ModuleId, name), IDataReader)

	End Function

	''' <summary>
	''' Four values in the order moduleid, TagId, vieworder, approved. The approved flag is sent
	''' raw, so False reaches the procedure as a bit value rather than NULL.
	''' </summary>
	Public Overrides Function GetDNNArticleTagInArticleByTagID(ByVal moduleid As Integer, ByVal TagId As Integer, ByVal vieworder As String, ByVal approved As Boolean) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetDNNArticleTagInArticleByTagID", moduleid, TagId, vieworder, approved), IDataReader)

	End Function

	''' <summary>
	''' Returns all tags of the module.
	''' </summary>
	Public Overrides Function GetDNNArticleTags(ByVal ModuleId As Integer) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetDNNArticleTags", ModuleId), IDataReader)

	End Function

	''' <summary>
	''' Returns the procedure's rows as a reader rather than a single scalar.
	''' </summary>
	Public Overrides Function GetDNNArticleTagsNumber(ByVal ModuleId As Integer) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetDNNArticleTagsNumber", ModuleId), IDataReader)

	End Function

	''' <summary>
	''' MinNumber is sent as the second value. Any threshold comparison happens inside the
	''' procedure.
	''' </summary>
	Public Overrides Function GetDNNArticleTagsNumberMinNumber(ByVal ModuleId As Integer, ByVal MinNumber As Integer) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetDNNArticleTagsNumberMinNumber", ModuleId, MinNumber), IDataReader)

	End Function

	''' <summary>
	''' Returns the tags linked to one article.
	''' </summary>
	Public Overrides Function GetDNNArticleTagsByArticleID(ByVal ArticleId As Integer) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetDNNArticleTagsByArticleID", ArticleId), IDataReader)

	End Function

	''' <summary>
	''' Three values: ModuleID, ItemId and the new Tag text, all raw.
	''' </summary>
	Public Overrides Sub UpdateDNNArticleTag(ByVal ModuleID As Integer, ByVal ItemId As Integer, ByVal Tag As String)

		SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "UpdateDNNArticleTag", ModuleID, ItemId, Tag)

	End Sub

	''' <summary>
	''' Sends ModuleID then ArticleId.
	''' </summary>
	Public Overrides Function GetDNNArticleTagsNumberByArticle(ByVal ModuleID As Integer, ByVal ArticleId As Integer) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetDNNArticleTagsNumberByArticle", ModuleID, ArticleId), IDataReader)

	End Function

	''' <summary>
	''' Category-scoped form of GetDNNArticleTagsNumberMinNumber, with CategoryID in the first
	''' position.
	''' </summary>
	Public Overrides Function GetDNNArticleTagsNumberMinNumberByCategory(ByVal CategoryID As Integer, ByVal MinNumber As Integer) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetDNNArticleTagsNumberMinNumberByCategory", CategoryID, MinNumber), IDataReader)

	End Function

	''' <summary>
	''' Links an article to an extra category. categoryid is sent first and articleid second.
	''' </summary>
	Public Overrides Sub AddDNNArticleCategories(ByVal categoryid As Integer, ByVal articleid As Integer)

		SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "AddDNNArticleCategories", categoryid, articleid)

	End Sub

	''' <summary>
	''' Same two values in the same order as the add call.
	''' </summary>
	Public Overrides Sub DeleteDNNArticleCategories(ByVal categoryid As Integer, ByVal articleid As Integer)

		SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "DeleteDNNArticleCategories", categoryid, articleid)

	End Sub

	''' <summary>
	''' Returns the category links of one article.
	''' </summary>
	Public Overrides Function GetDNNArticleCategoriesByArticleID(ByVal ArticleID As Integer) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetDNNArticleCategoriesByArticleID", ArticleID), IDataReader)

	End Function

	''' <summary>
	''' Sends CategoryID first and ArticleID second, the same order as the add and delete calls
	''' above.
	''' </summary>
	Public Overrides Function GetArticleAssignedCategories(ByVal CategoryID As Integer, ByVal ArticleID As Integer) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetArticleAssignedCategories", CategoryID, ArticleID), IDataReader)

	End Function

	''' <summary>
	''' fromcategory is sent first and tocategory second, so this order alone decides which
	''' category's articles move.
	''' </summary>
	Public Overrides Sub MoveArticles(ByVal fromcategory As Integer, ByVal tocategory As Integer)

		SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "DNNArticleMoveCategory", fromcategory, tocategory)

	End Sub

	''' <summary>
	''' itemID is sent first and moduleId second, matching GetCategory.
	''' </summary>
	Public Overrides Function GetExtraField(ByVal itemID As Integer, ByVal moduleId As Integer) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "ExtraFieldGet", itemID, moduleId), IDataReader)

	End Function

	''' <summary>
	''' No values are sent, so no module filter is applied from here.
	''' </summary>
	Public Overrides Function ListExtraField() As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "ExtraFieldList"), IDataReader)

	End Function

	''' <summary>
	''' Returns the extra fields of one module.
	''' </summary>
	Public Overrides Function GetExtraFieldByModules(ByVal moduleID As Integer) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "ExtraFieldGetByModules", moduleID), IDataReader)

	End Function

	''' <summary>
	''' Four values: moduleID raw, then content, type and viewOrder through GetNull. The Integer
	''' result comes from the first selected value.
	''' </summary>
	Public Overrides Function AddExtraField(ByVal moduleID As Integer, ByVal content As String, ByVal type As String, ByVal viewOrder As Integer) As Integer

		Return CType(SqlHelper.ExecuteScalar(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "ExtraFieldAdd", moduleID, GetNull(content), GetNull(type), GetNull(viewOrder)), Integer)

	End Function

	''' <summary>
	''' Five values: itemID and moduleID raw, then the same three wrapped fields as AddExtraField.
	''' </summary>
	Public Overrides Sub UpdateExtraField(ByVal itemID As Integer, ByVal moduleID As Integer, ByVal content As String, ByVal type As String, ByVal viewOrder As Integer)

		SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "ExtraFieldUpdate", itemID, moduleID, GetNull(content), GetNull(type), GetNull(viewOrder))

	End Sub

	''' <summary>
	''' Deletes by itemID only.
	''' </summary>
	Public Overrides Sub DeleteExtraField(ByVal itemID As Integer)

		SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "ExtraFieldDelete", itemID)

	End Sub

	Public Overrides Function GetDNNArticlesBySQL(ByVal SQL As String) As IDataReader

		' Only the {databaseOwner} and {objectQualifier} tokens are replaced, and
		' String.Replace matches them case-sensitively, so "{DatabaseOwner}" is left as it
		' stands. The module prefix is not a token. With owner "dbo." and qualifier "dnn_",
		' "{databaseOwner}{objectQualifier}RALRORA_Tags" becomes "dbo.dnn_RALRORA_Tags". The
		' resulting text goes to the procedure as a single parameter value, and the procedure
		' decides how it is used.
		SQL = SQL.Replace("{databaseOwner}", DatabaseOwner).Replace("{objectQualifier}", ObjectQualifier)


		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetDNNArticleBySQL", SQL), IDataReader)

	End Function

	''' <summary>
	''' Applies the same token replacement as the one-argument overload. It then sends the text with
	''' BeginDate and EndDate as the second and third values. The dates are raw, so Null.NullDate
	''' reaches the procedure as that date rather than NULL.
	''' </summary>
	Public Overrides Function GetDNNArticlesBySQL(ByVal SQL As String, ByVal BeginDate As Date, ByVal EndDate As Date) As IDataReader

		SQL = SQL.Replace("{databaseOwner}", DatabaseOwner).Replace("{objectQualifier}", ObjectQualifier)


		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetDNNArticleBySQLDate", SQL, BeginDate, EndDate), IDataReader)

	End Function

	''' <summary>
	''' Articleid is sent first and the related article id second. The call stores only the one
	''' direction that is sent.
	''' </summary>
	Public Overrides Sub AddRelatedArticle(ByVal Articleid As Integer, ByVal RArticleid As Integer)

		SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "AddRelatedDNNArticle", Articleid, RArticleid)

	End Sub

	''' <summary>
	''' Same two values in the same order as AddRelatedArticle.
	''' </summary>
	Public Overrides Sub DeleteRelatedArticle(ByVal Articleid As Integer, ByVal RArticleid As Integer)

		SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "DeleteRelatedDNNArticle", Articleid, RArticleid)

	End Sub

	''' <summary>
	''' Returns the related articles of one article.
	''' </summary>
	Public Overrides Function GetRelatedArticles(ByVal ArticleID As Integer) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetRelatedDNNArticleByArticleID", ArticleID), IDataReader)

	End Function


	''' <summary>
	''' Four values in the order ArticleID, Content, page, title. ArticleID goes in raw and the
	''' other three through GetNull. The result is the first selected value as an Integer.
	''' </summary>
	Public Overrides Function AddDNNArticlePage(ByVal ArticleID As Integer, ByVal ItemId As Integer, ByVal Content As String, ByVal page As Integer, ByVal title As String) As Integer

		Return CType(SqlHelper.ExecuteScalar(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "AddDNNArticlePage", ArticleID, GetNull(Content), GetNull(page), GetNull(title)), Integer)

	End Function


	''' <summary>
	''' Deletes one page by ItemId.
	''' </summary>
	Public Overrides Sub DeleteDNNArticlePage(ByVal ItemId As Integer)

		SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "DeleteDNNArticlePage", ItemId)

	End Sub

	''' <summary>
	''' Returns one page by ItemId.
	''' </summary>
	Public Overrides Function GetDNNArticlePage(ByVal ItemId As Integer) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetDNNArticlePage", ItemId), IDataReader)

	End Function

	''' <summary>
	''' Returns all pages of one article.
	''' </summary>
	Public Overrides Function GetDNNArticlePageByArticle(ByVal ArticleId As Integer) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetDNNArticlePageByArticle", ArticleId), IDataReader)

	End Function


	''' <summary>
	''' Sends moduleId then userid.
	''' </summary>
	Public Overrides Function GetDNNArticlePageByModule(ByVal moduleId As Integer, ByVal userid As Integer) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetDNNArticlePageByModule", moduleId, userid), IDataReader)

	End Function

	''' <summary>
	''' Looks up a page of an article by its page number. Page is sent raw.
	''' </summary>
	Public Overrides Function GetDNNArticlePageByNumber(ByVal ArticleID As Integer, ByVal Page As Integer) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetDNNArticlePageByNumber", ArticleID, Page), IDataReader)

	End Function

	''' <summary>
	''' Five values: ArticleID and ItemId raw, then Content, page and title through GetNull.
	''' </summary>
	Public Overrides Sub UpdateDNNArticlePage(ByVal ArticleID As Integer, ByVal ItemId As Integer, ByVal Content As String, ByVal page As Integer, ByVal title As String)

		SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "UpdateDNNArticlePage", ArticleID, ItemId, GetNull(Content), GetNull(page), GetNull(title))

	End Sub

	''' <summary>
	''' All four values are sent raw, in the order ModuleID, MinNumber, MaxNumber, Tagcss. A
	''' Null.NullInteger bound is therefore stored as that number and not as NULL.
	''' </summary>
	Public Overrides Sub AddDNNArticleTagCSS(ByVal ModuleID As Integer, ByVal MinNumber As Integer, ByVal MaxNumber As Integer, ByVal Tagcss As String)

		SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "AddDNNArticleTagCSS", ModuleID, MinNumber, MaxNumber, Tagcss)

	End Sub

	''' <summary>
	''' Sends ModuleID then ItemId.
	''' </summary>
	Public Overrides Sub DeleteDNNArticleTagCSS(ByVal ModuleID As Integer, ByVal ItemId As Integer)

		SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "DeleteDNNArticleTagCSS", ModuleID, ItemId)

	End Sub

	''' <summary>
	''' Sends ModuleId then ItemId.
	''' </summary>
	Public Overrides Function GetDNNArticleTagCSS(ByVal ModuleId As Integer, ByVal ItemId As Integer) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetDNNArticleTagCSS", ModuleId, ItemId), IDataReader)

	End Function

	''' <summary>
	''' Returns all tag CSS rows of the module.
	''' </summary>
	Public Overrides Function GetDNNArticleTagCSSs(ByVal ModuleId As Integer) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetDNNArticleTagCSSs", ModuleId), IDataReader)

	End Function


	''' <summary>
	''' Five raw values. ItemId is inserted second, and the rest follow the order of
	''' AddDNNArticleTagCSS.
	''' </summary>
	Public Overrides Sub UpdateDNNArticleTagCSS(ByVal ModuleID As Integer, ByVal ItemId As Integer, ByVal MinNumber As Integer, ByVal MaxNumber As Integer, ByVal TagCSS As String)

		SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "UpdateDNNArticleTagCSS", ModuleID, ItemId, MinNumber, MaxNumber, TagCSS)

	End Sub

	''' <summary>
	''' Returns the module's subscription rows.
	''' </summary>
	Public Overrides Function GetDNNArticleSubscribes(ByVal ModuleId As Integer) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetDNNArticleSubscribes", ModuleId), IDataReader)

	End Function

	''' <summary>
	''' Three values: Moduleid, UserID, CategoryID. The procedure receives a marker category id as
	''' an ordinary number.
	''' </summary>
	Public Overrides Function GetDNNArticleSubscribe(ByVal Moduleid As Integer, ByVal UserID As Integer, ByVal CategoryID As Integer) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetDNNArticleSubscribe", Moduleid, UserID, CategoryID), IDataReader)

	End Function

	''' <summary>
	''' Uses the same three values in the same order as GetDNNArticleSubscribe, so a lookup before
	''' adding uses matching keys.
	''' </summary>
	Public Overrides Sub AddDNNArticleSubscribe(ByVal ModuleId As Integer, ByVal UserID As Integer, ByVal Categoryid As Integer)

		SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "AddDNNArticleSubscribe", ModuleId, UserID, Categoryid)

	End Sub

	''' <summary>
	''' Removes the subscription that matches all three values.
	''' </summary>
	Public Overrides Sub DeleteDNNArticleSubscribe(ByVal ModuleId As Integer, ByVal UserID As Integer, ByVal Categoryid As Integer)

		SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "DeleteDNNArticleSubscribe", ModuleId, UserID, Categoryid)

	End Sub

	''' <summary>
	''' Removes every subscription the procedure finds for ModuleId.
	''' </summary>
	Public Overrides Sub DeleteDNNArticleSubscribeByModule(ByVal ModuleId As Integer)

		SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "DeleteDNNArticleSubscribeByModule", ModuleId)

	End Sub

	''' <summary>
	''' Sends ModuleID then UserID.
	''' </summary>
	Public Overrides Function GetDNNArticleSubscribeByUser(ByVal ModuleID As Integer, ByVal UserID As Integer) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetDNNArticleSubscribeByUser", ModuleID, UserID), IDataReader)


	End Function

	''' <summary>
	''' Four values: ArticleID raw, then ArticleContent, VersionNumber and createdByDate through
	''' GetNull. The result is the first selected value as an Integer.
	''' </summary>
	Public Overrides Function AddDNNArticleVersion(ByVal ArticleID As Integer, ByVal ArticleContent As String, ByVal VersionNumber As Integer, ByVal createdByDate As Date) As Integer

		Return CType(SqlHelper.ExecuteScalar(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "AddDNNArticleVersion", ArticleID, GetNull(ArticleContent), GetNull(VersionNumber), GetNull(createdByDate)), Integer)

	End Function

	''' <summary>
	''' Both ids pass through GetNull, so a Null.NullInteger ItemId reaches the procedure as NULL.
	''' How NULL is handled is left to the procedure.
	''' </summary>
	Public Overrides Sub DeleteDNNArticleVersion(ByVal ArticleID As Integer, ByVal ItemId As Integer)

		SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "DeleteDNNArticleVersion", GetNull(ArticleID), GetNull(ItemId))

	End Sub

	''' <summary>
	''' Returns one version row by ItemID.
	''' </summary>
	Public Overrides Function GetDNNArticleVersion(ByVal ItemID As Integer) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetDNNArticleVersion", ItemID), IDataReader)

	End Function

	''' <summary>
	''' Returns all version rows of one article.
	''' </summary>
	Public Overrides Function GetDNNArticleVersions(ByVal ArticleID As Integer) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetDNNArticleVersions", ArticleID), IDataReader)

	End Function

	''' <summary>
	''' Five values: ArticleID through GetNull, itemid raw, then the same three wrapped fields as
	''' AddDNNArticleVersion.
	''' </summary>
	Public Overrides Sub UpdateDNNArticleVersion(ByVal ArticleID As Integer, ByVal itemid As Integer, ByVal ArticleContent As String, ByVal VersionNumber As Integer, ByVal createdByDate As Date)

		SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "UpdateDNNArticleVersion", GetNull(ArticleID), itemid, GetNull(ArticleContent), GetNull(VersionNumber), GetNull(createdByDate))

	End Sub

	''' <summary>
	''' Sends 12 values: ArticleID raw, then 11 fields through GetNull, ending with Language and
	''' PageNumber. The returned Integer is the id that later language page and version calls take
	''' as LanguageArticleID.
	''' </summary>
	Public Overrides Function AddDNNArticleLanguage(ByVal ArticleID As Integer, ByVal Content As String, ByVal CreatedByUser As Integer, ByVal CreatedDate As Date, ByVal Title As String, ByVal Description As String, ByVal Tags As String, ByVal SEOTitle As String, ByVal SEODescription As String, ByVal SEOTags As String, ByVal Language As String, ByVal PageNumber As Integer) As Integer

		Return CType(SqlHelper.ExecuteScalar(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "AddDNNArticleLanguage", ArticleID, GetNull(Content), GetNull(CreatedByUser), GetNull(CreatedDate), GetNull(Title), GetNull(Description), GetNull(Tags), GetNull(SEOTitle), GetNull(SEODescription), GetNull(SEOTags), GetNull(Language), GetNull(PageNumber)), Integer)

	End Function

	''' <summary>
	''' Four values: LanguageArticleID raw, then Content, page and title through GetNull. The shape
	''' matches AddDNNArticlePage.
	''' </summary>
	Public Overrides Function AddDNNArticleLanguagePage(ByVal LanguageArticleID As Integer, ByVal Content As String, ByVal page As Integer, ByVal title As String) As Integer

		Return CType(SqlHelper.ExecuteScalar(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "AddDNNArticleLanguagePage", LanguageArticleID, GetNull(Content), GetNull(page), GetNull(title)), Integer)

	End Function


	''' <summary>
	''' Four values: LanguageArticleID raw, then ArticleContent, VersionNumber and createdDate
	''' through GetNull.
	''' </summary>
	Public Overrides Function AddDNNArticleLanguageVersion(ByVal LanguageArticleID As Integer, ByVal ArticleContent As String, ByVal VersionNumber As Integer, ByVal createdDate As Date) As Integer

		Return CType(SqlHelper.ExecuteScalar(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "AddDNNArticleLanguageVersion", LanguageArticleID, GetNull(ArticleContent), GetNull(VersionNumber), GetNull(createdDate)), Integer)

	End Function


	''' <summary>
	''' Deletes one language page by ItemId.
	''' </summary>
	Public Overrides Sub DeleteDNNArticleLanguagePage(ByVal ItemId As Integer)

		SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "DeleteDNNArticleLanguagePage", ItemId)

	End Sub

	''' <summary>
	''' Deletes one language row by ItemID.
	''' </summary>
	Public Overrides Sub DeleteDNNArticleLanguage(ByVal ItemID As Integer)

		SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "DeleteDNNArticleLanguage", ItemID)

	End Sub


	''' <summary>
	''' Sends LanguageArticleID then ItemId, both raw.
	''' </summary>
	Public Overrides Sub DeleteDNNArticleLanguageVersion(ByVal LanguageArticleID As Integer, ByVal ItemId As Integer)

		SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "DeleteDNNArticleLanguageVersion", LanguageArticleID, ItemId)

	End Sub

	''' <summary>
	''' The language text is sent as given, so the procedure alone decides how it matches.
	''' </summary>
	Public Overrides Function GetDNNArticleLanguage(ByVal ArticleID As Integer, ByVal language As String) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetDNNArticleLanguage", ArticleID, language), IDataReader)

	End Function

	''' <summary>
	''' Returns one language page by ItemId.
	''' </summary>
	Public Overrides Function GetDNNArticleLanguagePage(ByVal ItemId As Integer) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetDNNArticleLanguagePage", ItemId), IDataReader)

	End Function

	''' <summary>
	''' Returns all pages of one language row.
	''' </summary>
	Public Overrides Function GetDNNArticleLanguagePageByArticle(ByVal LanguageArticleID As Integer) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetDNNArticleLanguagePageByArticle", LanguageArticleID), IDataReader)

	End Function

	''' <summary>
	''' Sends LanguageArticleID then Page.
	''' </summary>
	Public Overrides Function GetDNNArticleLanguagePageByNumber(ByVal LanguageArticleID As Integer, ByVal Page As Integer) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetDNNArticleLanguagePageByNumber", LanguageArticleID, Page), IDataReader)

	End Function

	''' <summary>
	''' Returns all language rows of one article.
	''' </summary>
	Public Overrides Function GetDNNArticleLanguages(ByVal ArticleID As Integer) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetDNNArticleLanguages", ArticleID), IDataReader)

	End Function

	''' <summary>
	''' Returns one language version by ItemID.
	''' </summary>
	Public Overrides Function GetDNNArticleLanguageVersion(ByVal ItemID As Integer) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetDNNArticleLanguageVersion", ItemID), IDataReader)

	End Function

	''' <summary>
	''' Returns all versions of one language row.
	''' </summary>
	Public Overrides Function GetDNNArticleLanguageVersions(ByVal LanguageArticleID As Integer) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "GetDNNArticleLanguageVersions", LanguageArticleID), IDataReader)

	End Function

	''' <summary>
	''' Five values: LanguageArticleID and ItemId raw, then Content, page and title through GetNull.
	''' </summary>
	Public Overrides Sub UpdateDNNArticleLanguagePage(ByVal LanguageArticleID As Integer, ByVal ItemId As Integer, ByVal Content As String, ByVal page As Integer, ByVal title As String)

		SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "UpdateDNNArticleLanguagePage", LanguageArticleID, ItemId, GetNull(Content), GetNull(page), GetNull(title))

	End Sub


	''' <summary>
	''' Five values: LanguageArticleID and itemid raw, then ArticleContent, VersionNumber and
	''' createdDate through GetNull.
	''' </summary>
	Public Overrides Sub UpdateDNNArticleLanguageVersion(ByVal LanguageArticleID As Integer, ByVal itemid As Integer, ByVal ArticleContent As String, ByVal VersionNumber As Integer, ByVal createdDate As Date)

		SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "UpdateDNNArticleLanguageVersion", LanguageArticleID, itemid, GetNull(ArticleContent), GetNull(VersionNumber), GetNull(createdDate))

	End Sub

	''' <summary>
	''' Sends 13 values: ArticleID and ItemID raw, then the same 11 wrapped fields in the same order
	''' as AddDNNArticleLanguage.
	''' </summary>
	Public Overrides Sub UpdateDNNArticleLanguage(ByVal ArticleID As Integer, ByVal ItemID As Integer, ByVal Content As String, ByVal CreatedByUser As Integer, ByVal CreatedDate As Date, ByVal Title As String, ByVal Description As String, ByVal Tags As String, ByVal SEOTitle As String, ByVal SEODescription As String, ByVal SEOTags As String, ByVal Language As String, ByVal PageNumber As Integer)

		SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "UpdateDNNArticleLanguage", ArticleID, ItemID, GetNull(Content), GetNull(CreatedByUser), GetNull(CreatedDate), GetNull(Title), GetNull(Description), GetNull(Tags), GetNull(SEOTitle), GetNull(SEODescription), GetNull(SEOTags), GetNull(Language), GetNull(PageNumber))

	End Sub

	''' <summary>
	''' Four values: CategoryID raw, then Title, Description and language through GetNull. The
	''' Integer result is the first selected value.
	''' </summary>
	Public Overrides Function CategoryLanguageAdd(ByVal CategoryID As Integer, ByVal Title As String, ByVal Description As String, ByVal language As String) As Integer

		Return CType(SqlHelper.ExecuteScalar(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "DNNArticleCategoryLanguageAdd", CategoryID, GetNull(Title), GetNull(Description), GetNull(language)), Integer)

	End Function

	''' <summary>
	''' Returns one translation row by itemid.
	''' </summary>
	Public Overrides Function CategoryLanguageGet(ByVal itemid As Integer) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "DNNArticleCategoryLanguageGet", itemid), IDataReader)

	End Function

	''' <summary>
	''' Returns all translations of one category.
	''' </summary>
	Public Overrides Function CategoryLanguageGetByCategory(ByVal categoryid As Integer) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "DNNArticleCategoryLanguageGetByCategory", categoryid), IDataReader)

	End Function

	''' <summary>
	''' Sends categoryid then language, both raw.
	''' </summary>
	Public Overrides Function CategoryLanguageGetByLanguage(ByVal categoryid As Integer, ByVal language As String) As IDataReader

		Return CType(SqlHelper.ExecuteReader(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "DNNArticleCategoryLanguageGetByLanguage", categoryid, language), IDataReader)

	End Function

	''' <summary>
	''' Five values: itemid and CategoryID raw, then the same three wrapped fields as
	''' CategoryLanguageAdd.
	''' </summary>
	Public Overrides Sub CategoryLanguageUpdate(ByVal itemid As Integer, ByVal CategoryID As Integer, ByVal Title As String, ByVal Description As String, ByVal language As String)

		SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "DNNArticleCategoryLanguageUpdate", itemid, CategoryID, GetNull(Title), GetNull(Description), GetNull(language))

	End Sub

	''' <summary>
	''' Deletes one translation by itemid.
	''' </summary>
	Public Overrides Sub CategoryLanguageDelete(ByVal itemid As Integer)

		SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner + ObjectQualifier + ModuleQualifier & "DNNArticleCategoryLanguageDelete", itemid)

	End Sub

	Public Overrides Function AddSMAction(ByVal RelatedId As Integer, ByVal ActionTypID As Integer, ByVal ActionText As String, ByVal ActionDate As Date, ByVal UserID As Integer) As Integer

		' This procedure name has no RALRORA_ segment, only owner and object qualifier. It
		' therefore resolves outside this module's own procedure names. ActionDate is sent
		' three times and UserID twice, each filling a separate positional parameter.
		' Null.NullInteger and False are sent as literal values, and none of the arguments
		' pass through GetNull. The procedure therefore receives the marker value itself
		' rather than NULL.
		Return CType(SqlHelper.ExecuteScalar(ConnectionString, DatabaseOwner + ObjectQualifier + "SmartThinker_StoryFeed_ActionAdd_C", RelatedId, ActionTypID, ActionText, ActionDate, ActionDate, ActionDate, UserID, UserID, Null.NullInteger, False), Integer)

	End Function

	Public Overrides Sub DeleteSMAction(ByVal ItemId As Integer)

		' Same naming as AddSMAction: owner and qualifier only, with no RALRORA_ segment.
		SqlHelper.ExecuteNonQuery(ConnectionString, DatabaseOwner + ObjectQualifier + "SmartThinker_StoryFeed_ActionDelete", ItemId)

	End Sub

#End Region

End Class
