' Maps each data-access call of the publishing module onto one SQL Server stored procedure, using
' the Microsoft Data Application Block's SqlHelper and the connection string read once in the
' constructor. Every call builds its procedure name through GetFullyQualifiedName, so the
' configured database owner and object qualifier prefix each name. SqlHelper discovers the
' procedure's parameters and binds the passed values to them by position, which makes the argument
' order of each call the contract with the database. Methods that return an IDataReader hand the
' open reader to the caller, who must close it. Insert methods that return an ID read either a
' scalar or the first column of the first row, and each falls back to -1 or 0 in the way its own
' code shows. Apart from the configuration fields set at construction, calls share no state.
#Region " Namespaces "

Imports System.Data.SqlTypes
Imports System.Data.SqlClient

Imports DotNetNuke
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Framework.Providers

Imports Microsoft.ApplicationBlocks.Data

Imports RalroRioInfo = RalroRio.DNN.Modules.Publishing.Base.BusinessObjects
#End Region

Namespace DAL

    ''' ----------------------------------------------------------------------------- 
    ''' <summary> 
    ''' The SqlDataProvider class 
    ''' </summary> 
    ''' ----------------------------------------------------------------------------- 
    Public Class SqlDataProvider
        Inherits DataProvider

        ''' <summary>
        ''' Selects the DotNetNuke provider configuration section that the _providerConfiguration
        ''' initializer loads; the default provider of that section supplies every attribute read in
        ''' New.
        ''' </summary>
        Private Const ProviderType As String = "data"
        ''' <summary>
        ''' GetFullyQualifiedName places this between ObjectQualifier and the procedure name, so
        ''' changing it renames every procedure this class calls.
        ''' </summary>
        Private Const ModuleQualifier As String = ""

        ''' <summary>
        ''' Field initializers run before the body of New, so this configuration is already loaded
        ''' when New indexes Providers with DefaultProvider.
        ''' </summary>
        Private _providerConfiguration As Framework.Providers.ProviderConfiguration = Framework.Providers.ProviderConfiguration.GetProviderConfiguration(ProviderType)
        ''' <summary>
        ''' Connection string handed to every SqlHelper call; it is set once in New and nothing in
        ''' the class changes it afterwards.
        ''' </summary>
        Private _connectionString As String
        ''' <summary>
        ''' Only stored and exposed through ProviderPath; no procedure name is built from it.
        ''' </summary>
        Private _providerPath As String
        ''' <summary>
        ''' Prefix that New normalises to end with an underscore; it goes into every procedure name
        ''' after the owner.
        ''' </summary>
        Private _objectQualifier As String
        ''' <summary>
        ''' Owner prefix that New normalises to end with a dot; it goes first in every procedure
        ''' name.
        ''' </summary>
        Private _databaseOwner As String

        ''' <summary>
        ''' Reads the connection string and naming prefixes once per instance, so a configuration
        ''' change reaches this class only through a new instance.
        ''' </summary>
        Public Sub New()

            ' get provider configuration based on configuration element 
            Dim objProvider As Framework.Providers.Provider = CType(_providerConfiguration.Providers(_providerConfiguration.DefaultProvider), Framework.Providers.Provider)

            ' Read the configuration specific information for this provider 
            _connectionString = DotNetNuke.Common.Utilities.Config.GetConnectionString
            ' The platform-wide connection string from Config.GetConnectionString takes
            ' precedence; the provider's own connectionString attribute is used only when that
            ' value has zero length.
            If _connectionString.Length = 0 Then
                _connectionString = objProvider.Attributes("connectionString")
            End If
            _providerPath = objProvider.Attributes("providerPath")
            ' The raw objectQualifier attribute may or may not carry its trailing underscore; the
            ' next check adds it when missing.
            _objectQualifier = objProvider.Attributes("objectQualifier")
            ' Normalises the qualifier: "dnn" becomes "dnn_", "dnn_" is kept as is, and an empty
            ' qualifier stays empty so no lone underscore is prefixed to names.
            If (_objectQualifier <> "" And _objectQualifier.EndsWith("_") = False) Then
                _objectQualifier += "_"
            End If
            ' The raw databaseOwner attribute may or may not carry its trailing dot; the next
            ' check adds it when missing.
            _databaseOwner = objProvider.Attributes("databaseOwner")
            ' Normalises the owner the same way with a dot: "dbo" becomes "dbo.", "dbo." is kept,
            ' and an empty owner leaves names without an owner part.
            If (_databaseOwner <> "" And _databaseOwner.EndsWith(".") = False) Then
                _databaseOwner += "."
            End If

        End Sub

#Region "Properties"

        ''' <summary>
        ''' Overrides the base DataProvider property; every method below passes it to SqlHelper,
        ''' which opens a new connection per call from this string.
        ''' </summary>
        Public Overrides ReadOnly Property ConnectionString() As String
            Get
                Return _connectionString
            End Get
        End Property

        ''' <summary>
        ''' Exposes the providerPath attribute as read in New, without any normalisation.
        ''' </summary>
        Public ReadOnly Property ProviderPath() As String
            Get
                Return _providerPath
            End Get
        End Property

        ''' <summary>
        ''' Returns the qualifier after New's normalisation, so a non-empty value ends with an
        ''' underscore.
        ''' </summary>
        Public ReadOnly Property ObjectQualifier() As String
            Get
                Return _objectQualifier
            End Get
        End Property

        ''' <summary>
        ''' Returns the owner after New's normalisation, so a non-empty value ends with a dot.
        ''' </summary>
        Public ReadOnly Property DatabaseOwner() As String
            Get
                Return _databaseOwner
            End Get
        End Property

#End Region

#Region "Private Members"

        ''' <summary>
        ''' Builds the procedure name used by every call in this class. With owner "dbo." and
        ''' qualifier "dnn_", the name "PF_Publish_Tag_Select" becomes "dbo." &amp; "dnn_" &amp;
        ''' ModuleQualifier &amp; "PF_Publish_Tag_Select". Overridable from the base type, so
        ''' base-class callers get the same prefixing.
        ''' </summary>
        Public Overrides Function GetFullyQualifiedName(ByVal name As String) As String
            ' Plain concatenation with no quoting or checks; owner must come first, since swapping
            ' the parts would give a name like "dnn_dbo.PF_...", which SQL Server reads as a
            ' different schema.
            Return DatabaseOwner & ObjectQualifier & ModuleQualifier & name
        End Function

        ''' <summary>
        ''' Wraps DotNetNuke's Null.GetNull, which returns DBNull.Value when Field is Nothing or
        ''' equals the platform's null sentinel for its type, and Field itself otherwise.
        ''' </summary>
        Private Function GetNull(ByVal Field As Object) As Object
            Return DotNetNuke.Common.Utilities.Null.GetNull(Field, DBNull.Value)
        End Function

#End Region

#Region "GetTag_s"

        ''' <summary>
        ''' Opens a reader over PF_Publish_Tag_SelectAll with PortalID then Locale; closing the
        ''' returned reader also releases the connection SqlHelper opened for it.
        ''' </summary>
        Public Overrides Function GetTag_s(ByVal PortalID As Integer, ByVal Locale As String) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Tag_SelectAll"), PortalID, Locale)
        End Function
#End Region

#Region "GetTag_sByType"

        ''' <summary>
        ''' Same shape as GetTag_s, with Type placed between PortalID and Locale; the three values
        ''' bind to the procedure's parameters by position.
        ''' </summary>
        Public Overrides Function GetTag_sByType(ByVal PortalID As Integer, ByVal Type As Integer, ByVal Locale As String) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Tag_SelectAllByType"), PortalID, Type, Locale)
        End Function
#End Region

#Region "GetTag_"

        ''' <summary>
        ''' TagID goes first and PortalID second; the procedure receives both, so the caller's
        ''' portal is part of the lookup.
        ''' </summary>
        Public Overrides Function GetTag_(ByVal TagID As Integer, ByVal PortalID As Integer) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Tag_Select"), TagID, PortalID)
        End Function

#End Region

#Region "AddTag_"

        ''' <summary>
        ''' Inserts a tag and returns the procedure's scalar converted to Integer, or -1 when that
        ''' scalar cannot be converted.
        ''' </summary>
        Public Overrides Function AddTag_(ByVal PortalID As Integer, _
                                      ByVal Name As String, ByVal Type As Integer, ByVal Locale As String, ByVal SiblingID As Integer) As Integer
            ' ExecuteScalar yields the first column of the first row, Nothing when no row comes
            ' back, or DBNull.Value when that cell is NULL.
            Dim retValue As Object = SqlHelper.ExecuteScalar(ConnectionString, GetFullyQualifiedName("PF_Publish_Tag_Insert"), _
                                       PortalID, Name, Type, Locale, SiblingID)
            Try
                ' CType(Nothing, Integer) gives 0 in VB, so an empty result returns 0 rather than
                ' -1; a scalar of 42 returns 42, and a string "17" is converted to 17.
                Dim retValueInt As Integer = CType(retValue, Integer)
                Return retValueInt
            Catch ex As Exception
                ' Reached when the scalar is DBNull.Value or a non-numeric value; SQL errors
                ' raised by ExecuteScalar happen before the Try and propagate to the caller.
                Return -1
            End Try

        End Function

#End Region

        ''' <summary>
        ''' Variant for all locales: calls PF_Publish_Tag_InsertForAllLocales with the same five
        ''' leading values, then AllLocaleString, DefaultLocale and CurrentLocale in that order.
        ''' </summary>
        Public Overrides Function AddTag_(ByVal PortalID As Integer, _
                              ByVal Name As String, ByVal Type As Integer, ByVal Locale As String, ByVal SiblingID As Integer, _
                              ByVal AllLocaleString As String, ByVal DefaultLocale As String, ByVal CurrentLocale As String) As Integer
            Dim retValue As Object = SqlHelper.ExecuteScalar(ConnectionString, GetFullyQualifiedName("PF_Publish_Tag_InsertForAllLocales"), _
                                       PortalID, Name, Type, Locale, SiblingID, AllLocaleString, DefaultLocale, CurrentLocale)
            ' Same conversion rules as the single-locale overload: empty result gives 0, an
            ' unconvertible scalar gives -1.
            Try
                Dim retValueInt As Integer = CType(retValue, Integer)
                Return retValueInt
            Catch ex As Exception
                Return -1
            End Try

        End Function

#Region "UpdateTag_"

        ''' <summary>
        ''' Sends four values in the order TagID, PortalID, Name, Type; Locale and SiblingID, which
        ''' AddTag_ sends, are not part of an update.
        ''' </summary>
        Public Overrides Sub UpdateTag_(ByVal TagID As Integer, _
                                        ByVal PortalID As Integer, _
                                      ByVal Name As String, ByVal Type As Integer)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Tag_Update"), _
                                       TagID, PortalID, Name, Type)
        End Sub

#End Region

#Region "DeleteTag_"

        ''' <summary>
        ''' Only TagID is sent; no portal value is part of the delete.
        ''' </summary>
        Public Overrides Sub DeleteTag_(ByVal TagID As Integer)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Tag_Delete"), TagID)
        End Sub

#End Region

#Region "GetIssue_s"

        ''' <summary>
        ''' Deleted goes first, then PortalID, the RalroRioModuleIDs list as one string, and Locale;
        ''' the list is forwarded without any splitting here.
        ''' </summary>
        Public Overrides Function GetIssue_s(ByVal Deleted As Boolean, _
                                             ByVal PortalID As Integer, ByVal RalroRioModuleIDs As String, _
                                             ByVal Locale As String) As IDataReader

            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Issue_SelectAll"), Deleted, _
                                           PortalID, RalroRioModuleIDs, Locale)

        End Function
#End Region

#Region "GetIssue_sByIDList"

        ''' <summary>
        ''' IssueIDs is forwarded as one string, between PortalID and Locale; this method does no
        ''' parsing of the list.
        ''' </summary>
        Public Overrides Function GetIssue_sByIDList(ByVal Deleted As Boolean, ByVal PortalID As Integer, _
            ByVal IssueIDs As String, ByVal Locale As String) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Issue_SelectAll_ByIdList"), Deleted, PortalID, IssueIDs, Locale)
        End Function
#End Region

#Region "GetIssue_"

        ''' <summary>
        ''' Sends IssueID, Deleted and PortalID in that order; the returned reader must be closed by
        ''' the caller.
        ''' </summary>
        Public Overrides Function GetIssue_(ByVal IssueID As Integer, ByVal Deleted As Boolean, ByVal PortalID As Integer) As IDataReader

            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Issue_Select"), IssueID, Deleted, PortalID)

        End Function
#End Region

#Region "GetCurrentIssue_"

        ''' <summary>
        ''' Reads issues through PF_Publish_Issue_SelectActive; PostedBeforeDate is sent as the
        ''' DateTime given, with no substitution of NULL for an unset value.
        ''' </summary>
        Public Overrides Function GetCurrentIssue_(ByVal PortalID As Integer, ByVal CurrentIssueOnly As Boolean, _
                                                   ByVal PostedBeforeDate As DateTime, ByVal RalroRioModuleIDs As String, _
                                                   ByVal Locale As String) As IDataReader

            ' Value order is PortalID, CurrentIssueOnly, PostedBeforeDate, RalroRioModuleIDs,
            ' Locale, which differs from GetIssue_s where Deleted leads.
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Issue_SelectActive"), PortalID, _
                                           CurrentIssueOnly, PostedBeforeDate, RalroRioModuleIDs, Locale)

        End Function
#End Region

#Region "GetIssuesForNavigation"

        ''' <summary>
        ''' Sends Deleted, PortalID and Locale to the navigation procedure; no module list is part
        ''' of this query.
        ''' </summary>
        Public Overrides Function GetIssuesForNavigation(ByVal Deleted As Boolean, ByVal PortalID As Integer, ByVal Locale As String) As IDataReader

            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Issue_SelectForNavigation"), Deleted, PortalID, Locale)

        End Function
#End Region

#Region "AddIssue_"

        ''' <summary>
        ''' Inserts an issue with seventeen positional values and returns the scalar the procedure
        ''' produces, converted to Integer.
        ''' </summary>
        Public Overrides Function AddIssue_(ByVal PortalID As Integer, ByVal IssueName As String, _
                                      ByVal IssueDate As DateTime, ByVal Approved As Boolean, ByVal Description As String, _
                                      ByVal ThumbnailImage As String, ByVal FullSizeImage As String, ByVal IsCurrentIssue As Boolean, _
                                      ByVal CreatedByUserID As Integer, ByVal CurrentOwnerUserID As Integer, ByVal Deleted As Boolean, _
                                      ByVal Keywords As String, ByVal HomepageTabID As Integer, ByVal RalroRioModuleID As Integer, ByVal Locale As String, ByVal SiblingID As Integer, ByVal DisplayOrder As Integer) As Integer

            ' Unlike AddTag_, there is no Try: an empty result converts to 0, while a DBNull.Value
            ' scalar raises InvalidCastException to the caller.
            Dim retValue As Integer = CType((SqlHelper.ExecuteScalar(ConnectionString, _
                                        GetFullyQualifiedName("PF_Publish_Issue_Insert"), _
                                        PortalID, _
                                        IssueName, _
                                        IssueDate, _
                                        Approved, Description, ThumbnailImage, FullSizeImage, _
                                        IsCurrentIssue, CreatedByUserID, CurrentOwnerUserID, Deleted, _
                                        Keywords, HomepageTabID, RalroRioModuleID, Locale, SiblingID, DisplayOrder)), Integer)
            Return retValue

        End Function
#End Region

        ''' <summary>
        ''' Variant for all locales: the same seventeen values, then AllLocales, DefaultLocale and
        ''' CurrentLocale, sent to PF_Publish_Issue_InsertForAllLocales.
        ''' </summary>
        Public Overrides Function AddIssue_(ByVal PortalID As Integer, ByVal IssueName As String, _
                              ByVal IssueDate As DateTime, ByVal Approved As Boolean, ByVal Description As String, _
                              ByVal ThumbnailImage As String, ByVal FullSizeImage As String, ByVal IsCurrentIssue As Boolean, _
                              ByVal CreatedByUserID As Integer, ByVal CurrentOwnerUserID As Integer, ByVal Deleted As Boolean, _
                              ByVal Keywords As String, ByVal HomepageTabID As Integer, ByVal RalroRioModuleID As Integer, ByVal Locale As String, ByVal SiblingID As Integer, ByVal DisplayOrder As Integer, _
                              ByVal AllLocales As String, ByVal DefaultLocale As String, ByVal CurrentLocale As String) As Integer

            ' Same conversion as the single-locale overload, also without a Try, so an empty
            ' result gives 0 and DBNull.Value throws.
            Dim retValue As Integer = CType((SqlHelper.ExecuteScalar(ConnectionString, _
                                        GetFullyQualifiedName("PF_Publish_Issue_InsertForAllLocales"), _
                                        PortalID, _
                                        IssueName, _
                                        IssueDate, _
                                        Approved, Description, ThumbnailImage, FullSizeImage, _
                                        IsCurrentIssue, CreatedByUserID, CurrentOwnerUserID, Deleted, _
                                        Keywords, HomepageTabID, RalroRioModuleID, Locale, SiblingID, DisplayOrder, _
                                        AllLocales, DefaultLocale, CurrentLocale)), Integer)
            Return retValue

        End Function

#Region "UpdateIssue_"

        ''' <summary>
        ''' Sends seventeen values with IssueID first; RalroRioModuleID, present in AddIssue_, is
        ''' not sent, so every value after HomepageTabID sits one position earlier than in the
        ''' insert.
        ''' </summary>
        Public Overrides Sub UpdateIssue_(ByVal IssueID As Integer, ByVal PortalID As Integer, ByVal IssueName As String, _
                                     ByVal IssueDate As DateTime, ByVal Approved As Boolean, ByVal Description As String, _
                                     ByVal ThumbnailImage As String, ByVal FullSizeImage As String, ByVal IsCurrentIssue As Boolean, _
                                     ByVal CreatedByUserID As Integer, ByVal CurrentOwnerUserID As Integer, ByVal Deleted As Boolean, _
                                     ByVal Keywords As String, ByVal HomepageTabID As Integer, ByVal Locale As String, ByVal SiblingID As Integer, ByVal DisplayOrder As Integer)

            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Issue_Update"), _
                                       IssueID, PortalID, IssueName, _
                                        IssueDate, _
                                        Approved, Description, ThumbnailImage, FullSizeImage, _
                                        IsCurrentIssue, CreatedByUserID, CurrentOwnerUserID, Deleted, _
                                        Keywords, HomepageTabID, Locale, SiblingID, DisplayOrder)

        End Sub
#End Region

        ''' <summary>
        ''' Sends IssueID, PortalID, the RalroRioModuleIDs list and Locale to
        ''' PF_Publish_Issue_UpdateCurrentIssue; nothing is returned.
        ''' </summary>
        Public Overrides Sub UpdateIssue_Current(ByVal IssueID As Integer, ByVal PortalID As Integer, ByVal RalroRioModuleIDs As String, ByVal Locale As String)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Issue_UpdateCurrentIssue"), IssueID, PortalID, RalroRioModuleIDs, Locale)
        End Sub

#Region "UpdateIssue_CoverStory"

        ''' <summary>
        ''' Sends only IssueID and CoverStoryArticleID; no portal value is part of this update.
        ''' </summary>
        Public Overrides Sub UpdateIssue_CoverStory(ByVal IssueID As Integer, ByVal CoverStoryArticleID As Integer)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Issue_UpdateCoverStory"), IssueID, CoverStoryArticleID)
        End Sub

#End Region

#Region "DeleteIssue_"

        ''' <summary>
        ''' IssueID goes before PortalID; the call returns nothing, so the caller cannot tell from
        ''' here whether a row matched.
        ''' </summary>
        Public Overrides Sub DeleteIssue_(ByVal IssueID As Integer, ByVal PortalID As Integer)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Issue_Delete"), IssueID, PortalID)
        End Sub
#End Region

#Region "UpdateIssueSeInfo"

        ''' <summary>
        ''' Sends ten values with IssueID first and no PortalID; the template strings and tab IDs
        ''' are passed through as given.
        ''' </summary>
        Public Overrides Sub UpdateIssueSeInfo(ByVal IssueID As Integer, ByVal Description As String, ByVal Keywords As String, ByVal URLTitle As String, _
                                               ByVal Title As String, ByVal HomepageTabID As Integer, ByVal HeaderTemplate As String, ByVal ListTemplate As String, _
                                               ByVal DetailTabID As Integer, ByVal DetailTemplate As String)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Issue_UpdateSeInfo"), _
                                      IssueID, Description, Keywords, URLTitle, Title, HomepageTabID, _
                                      HeaderTemplate, ListTemplate, _
                                       DetailTabID, DetailTemplate)
        End Sub

#End Region

#Region "AddIssuesForNewLocales_"

        ''' <summary>
        ''' Sends the portal, the new locales as one string and the default locale, in that order;
        ''' the string is not split or checked here.
        ''' </summary>
        Public Overrides Sub AddIssuesForNewLocales_(ByVal portalID As Integer, ByVal NewLocaleString As String, ByVal DefaultLocale As String)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Issue_InsertForNewLocales"), portalID, NewLocaleString, DefaultLocale)
        End Sub

#End Region

#Region "GetIssue_Assigned_Article_"

        ''' <summary>
        ''' Returns a reader of what PF_Publish_Issue_Select_Assigned_Articles selects for IssueID
        ''' and PortalID; the caller closes it.
        ''' </summary>
        Public Overrides Function GetIssue_Assigned_Article_(ByVal IssueID As Integer, ByVal PortalID As Integer) As IDataReader

            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Issue_Select_Assigned_Articles"), IssueID, PortalID)
        End Function
#End Region

#Region "GetImages_For_Article"

        ''' <summary>
        ''' ArticleID is the only value sent; the caller owns and must close the reader.
        ''' </summary>
        Public Overrides Function GetImages_For_Article(ByVal ArticleID As Integer) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Images_SelectAll_For_Article"), ArticleID)
        End Function

#End Region

#Region "GetImages_"

        ''' <summary>
        ''' Single-value lookup by ImageID through PF_Publish_Images_Select.
        ''' </summary>
        Public Overrides Function GetImages_(ByVal ImageID As Integer) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Images_Select"), ImageID)
        End Function

        ''' <summary>
        ''' Overload that sends ImageID first and OrderIndex second to the
        ''' ...For_Article_And_OrderIndex procedure.
        ''' </summary>
        Public Overrides Function GetImages_(ByVal ImageID As Integer, ByVal OrderIndex As Integer) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Images_Select_For_Article_And_OrderIndex"), ImageID, OrderIndex)
        End Function

#End Region

#Region "GetImages_WithFilters_EXPORT"

        ''' <summary>
        ''' Export read of images with twelve values: PortalID, four comma-separated ID lists, three
        ''' flags, OrderBy, OrderDirection, TopCount and IncludeExpired, all forwarded without
        ''' checks.
        ''' </summary>
        Public Overrides Function GetImages_WithFilters_EXPORT(ByVal PortalID As Integer, ByVal CommaSeparatedCategoryIDs As String, _
            ByVal CommaSeparatedIssueIDs As String, ByVal CommaSeparatedAuthorIDs As String, _
            ByVal CommaSeparatedArticleIDs As String, _
            ByVal Deleted As Boolean, ByVal ApprovedOnly As Boolean, ByVal PublishedOnly As Boolean, ByVal OrderBy As String, ByVal OrderDirection As String, ByVal TopCount As Integer, _
            ByVal IncludeExpired As Boolean) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Images_SelectWithFilters_EXPORT"), PortalID, CommaSeparatedCategoryIDs, CommaSeparatedIssueIDs, CommaSeparatedAuthorIDs, CommaSeparatedArticleIDs, Deleted, ApprovedOnly, PublishedOnly, OrderBy, OrderDirection, TopCount, IncludeExpired)
        End Function

#End Region

#Region "AddImages_"

        ''' <summary>
        ''' Inserts an image from the fields of anImage and returns the new ID from the first column
        ''' of the first row, or -1 when no row is returned.
        ''' </summary>
        Public Overrides Function AddImages_(ByVal anImage As InfoImages) As Integer
            Dim ImageID As Integer

            ' Reads thirty-six properties of anImage in a fixed order, so anImage must not be
            ' Nothing; adding a field to the image table means inserting its value at the matching
            ' position here and in UpdateImages_.
            Dim dr As IDataReader = SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Images_Insert"), anImage.ArticleID, anImage.Path, _
                                       anImage.Filename, anImage.FullFilename, anImage.Caption, anImage.IsDefaultImage, anImage.OrderIndex, _
                                                                anImage.ExtensionString1, anImage.ExtensionString2, anImage.ExtensionString3, anImage.ExtensionString4, anImage.ExtensionString5, anImage.ExtensionString6, _
                                                                anImage.ExtensionString7, anImage.ExtensionBigString1, anImage.ExtensionBigString2, anImage.ExtensionBigString3, anImage.ExtensionInteger1, _
                                                                anImage.ExtensionInteger2, anImage.ExtensionInteger3, _
                                                                 anImage.ExtensionBool1, anImage.ExtensionBool2, anImage.ExtensionBool3, _
                                                                 anImage.GeneralString1, anImage.GeneralString2, anImage.GeneralString3, anImage.GeneralString4, _
                                                               anImage.GeneralString5, anImage.GeneralString6, anImage.GeneralString7, _
                                                               anImage.GeneralInteger1, anImage.GeneralInteger2, _
                                                               anImage.GeneralBool1, anImage.GeneralBool2, _
                                                               anImage.Locale, anImage.SiblingID)

            ' Default kept when the procedure returns no row.
            ImageID = -1
            ' GetInt32 needs column 0 to be an int; a numeric such as SCOPE_IDENTITY() returned
            ' without a cast would raise InvalidCastException here. Only the first row is read.
            If dr.Read Then ImageID = dr.GetInt32(0)
            ' Closing the reader also closes the connection SqlHelper opened, so it must happen
            ' after the ID has been read.
            dr.Close()

            Return ImageID

        End Function
#End Region

#Region "UpdateImages"

        ''' <summary>
        ''' Sends ImageID followed by the same thirty-six values AddImages_ sends, so the two lists
        ''' must stay in step.
        ''' </summary>
        Public Overrides Sub UpdateImages_(ByVal anImage As InfoImages)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Images_Update"), _
                                       anImage.ImageID, anImage.ArticleID, anImage.Path, _
                                       anImage.Filename, anImage.FullFilename, anImage.Caption, anImage.IsDefaultImage, anImage.OrderIndex, _
                                           anImage.ExtensionString1, anImage.ExtensionString2, anImage.ExtensionString3, anImage.ExtensionString4, anImage.ExtensionString5, anImage.ExtensionString6, _
                                           anImage.ExtensionString7, anImage.ExtensionBigString1, anImage.ExtensionBigString2, anImage.ExtensionBigString3, anImage.ExtensionInteger1, _
                                           anImage.ExtensionInteger2, anImage.ExtensionInteger3, _
                                            anImage.ExtensionBool1, anImage.ExtensionBool2, anImage.ExtensionBool3, _
                                            anImage.GeneralString1, anImage.GeneralString2, anImage.GeneralString3, anImage.GeneralString4, _
                                          anImage.GeneralString5, anImage.GeneralString6, anImage.GeneralString7, _
                                          anImage.GeneralInteger1, anImage.GeneralInteger2, _
                                          anImage.GeneralBool1, anImage.GeneralBool2, _
                                          anImage.Locale, anImage.SiblingID)
        End Sub

#End Region

#Region "DeleteImages_"

        ''' <summary>
        ''' ImageID is the only value; no article or portal check is part of this call.
        ''' </summary>
        Public Overrides Sub DeleteImages_(ByVal ImageID As Integer)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Images_Delete"), ImageID)
        End Sub

#End Region

#Region "AddLocaleImages_"

        ''' <summary>
        ''' Sends OldArticleID, NewArticleID and Locale in that order; nothing is returned, so the
        ''' number of copied rows is not visible here.
        ''' </summary>
        Public Overrides Sub AddLocaleImages_(ByVal OldArticleID As Integer, ByVal NewArticleID As Integer, ByVal Locale As String)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Images_InsertLocaleImages"), OldArticleID, NewArticleID, Locale)
        End Sub

#End Region

#Region "GetCommentCountForArticle(ArticleID)"

        ''' <summary>
        ''' Returns the count read from the first column of the first row, or 0 when no row is
        ''' returned, which differs from the -1 default used by the insert methods.
        ''' </summary>
        Public Overrides Function GetCommentCountForArticle(ByVal ArticleID As Integer) As Integer

            Dim retValue As Integer = 0
            Dim dr As IDataReader = SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Comment_Count_For_Article"), ArticleID)
            ' GetInt32 requires an int column; a NULL in column 0 would throw rather than return
            ' 0.
            If dr.Read Then retValue = dr.GetInt32(0)
            ' Releases the reader and its connection before the count is returned.
            dr.Close()

            Return retValue

        End Function
#End Region

#Region "GetCategory"

        ''' <summary>
        ''' Sends seven values: PortalID, NotDeletedOnly, ParentID, CategoryType, the ContentTypeIDs
        ''' and RalroRioModuleIDs lists, and Locale.
        ''' </summary>
        Public Overrides Function GetCategory_s_By_ParentID(ByVal PortalID As Integer, ByVal NotDeletedOnly As Boolean, ByVal ParentID As Integer, ByVal CategoryType As Integer, ByVal ContentTypeIDs As String, ByVal RalroRioModuleIDs As String, ByVal Locale As String) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Category_SelectAllByParentID"), PortalID, NotDeletedOnly, ParentID, CategoryType, ContentTypeIDs, RalroRioModuleIDs, Locale)
        End Function

        ''' <summary>
        ''' PortalID goes before CategoryID here, the reverse of GetCategory_, so copying argument
        ''' lists between them would swap the two IDs.
        ''' </summary>
        Public Overrides Function GetCategory_By_ID(ByVal PortalID As Integer, ByVal CategoryID As Integer, ByVal NotDeletedOnly As Boolean) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Category_SelectByID"), PortalID, CategoryID, NotDeletedOnly)
        End Function

        ''' <summary>
        ''' Sends PortalID, NotDeletedOnly, CategoryType and Locale; no module list is part of this
        ''' read.
        ''' </summary>
        Public Overrides Function GetCategory_s(ByVal PortalID As Integer, ByVal NotDeletedOnly As Boolean, ByVal CategoryType As Integer, ByVal Locale As String) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Category_SelectAll"), PortalID, NotDeletedOnly, CategoryType, Locale)
        End Function

        ''' <summary>
        ''' CategoryID goes first and PortalID second, followed by NotDeletedOnly, CategoryType and
        ''' the two lists; no Locale is sent.
        ''' </summary>
        Public Overrides Function GetCategory_(ByVal CategoryID As Integer, ByVal PortalID As Integer, ByVal NotDeletedOnly As Boolean, ByVal CategoryType As Integer, ByVal ContentTypeIDs As String, ByVal RalroRioModuleIDs As String) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Category_Select"), CategoryID, PortalID, NotDeletedOnly, CategoryType, ContentTypeIDs, RalroRioModuleIDs)
        End Function

        ''' <summary>
        ''' The ID list is one string in third position; this method does not validate or split it.
        ''' </summary>
        Public Overrides Function GetCategory_sByIDList(ByVal PortalID As Integer, ByVal NotDeletedOnly As Boolean, ByVal CommaSeparatedCategoryIds As String, ByVal CategoryType As Integer) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Category_SelectByIDList"), PortalID, NotDeletedOnly, CommaSeparatedCategoryIds, CategoryType)
        End Function

#Region "GetCategoriesForNavigation"

        ''' <summary>
        ''' Sends six values, with NotDeletedOnly and CategoryType before the two lists and Locale
        ''' last.
        ''' </summary>
        Public Overrides Function GetCategoriesForNavigation(ByVal PortalID As Integer, ByVal NotDeletedOnly As Boolean, ByVal CategoryType As Integer, ByVal ContentTypeIDs As String, ByVal RalroRioModuleIDs As String, ByVal Locale As String) As IDataReader

            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Category_SelectForNavigation"), PortalID, NotDeletedOnly, CategoryType, ContentTypeIDs, RalroRioModuleIDs, Locale)

        End Function

        ''' <summary>
        ''' Sends four values in the order PortalID, CategoryIDs, NotDeletedOnly, CategoryType to
        ''' the _WithFilter procedure.
        ''' </summary>
        Public Overrides Function GetCategoriesForNavigation_WithFilter(ByVal PortalID As Integer, ByVal CategoryIDs As String, ByVal NotDeletedOnly As Boolean, ByVal CategoryType As Integer, ByVal Locale As String) As IDataReader

            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Category_SelectForNavigation_WithFilter"), PortalID, CategoryIDs, NotDeletedOnly, CategoryType)

        End Function

#End Region

#End Region

#Region "Get All Categories For locale siblings of CategoryID"
        ''' <summary>
        ''' PortalID goes first and CategoryID second; the reader covers whatever rows the procedure
        ''' selects for that category's locale siblings.
        ''' </summary>
        Public Overrides Function GetAllSiblingCategoriesByCategoryID(ByVal PortalID As Integer, ByVal CategoryID As Integer) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Category_SelectAllSiblingCategoriesbyCategoryID"), PortalID, CategoryID)
        End Function
#End Region

        ''' <summary>
        ''' Inserts a category with nineteen values and returns the new ID from the first column of
        ''' the first row, or -1 when no row is returned.
        ''' </summary>
        Public Overrides Function AddCategory_(ByVal PortalID As Integer, ByVal CategoryName As String, ByVal ParentID As Integer, ByVal Level As Integer, ByVal IsDeleted As Boolean, ByVal Order As Integer, ByVal CategoryType As Integer, ByVal Description As String, ByVal Keywords As String, ByVal Image As String, ByVal HomepageTabID As Integer, ByVal HeaderTemplate As String, ByVal URLTitle As String, ByVal ListTemplate As String, ByVal DetailTabID As Integer, ByVal DetailTemplate As String, ByVal Title As String, ByVal Locale As String, ByVal SiblingID As Integer) As Integer

            Dim retValue As Integer = -1

            ' Uses ExecuteReader rather than ExecuteScalar so the ID is taken with GetInt32(0),
            ' which needs an int column.
            Dim dr As IDataReader = SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Category_Insert") _
                                                                 , PortalID, CategoryName, ParentID, Level, IsDeleted, Order, CategoryType, Description, Keywords, Image, HomepageTabID, HeaderTemplate, URLTitle, ListTemplate _
                                                                 , DetailTabID, DetailTemplate, Title, Locale, SiblingID)
            ' Only the first row is read; any later rows or result sets are discarded when the
            ' reader closes.
            If dr.Read Then
                retValue = dr.GetInt32(0)
            End If
            ' Closing the reader releases the connection SqlHelper opened with CommandBehavior
            ' tied to the reader.
            Call dr.Close()  ' close the datareader

            Return retValue

        End Function
#Region "GetSiblingCategoryID_"

        ''' <summary>
        ''' Returns the ID from the first column of the first row for the given CategoryID and
        ''' SiblingLocale, or -1 when no sibling row exists.
        ''' </summary>
        Public Overrides Function GetSiblingCategoryID_(ByVal CategoryID As Integer, ByVal SiblingLocale As String) As Integer
            Dim retValue As Integer
            Dim dr As IDataReader = SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Category_GetSiblingCategoryID"), CategoryID, SiblingLocale)
            retValue = -1
            ' With no row, the -1 set just before stays; with a row, column 0 must be an int.
            If dr.Read Then retValue = dr.GetInt32(0)
            dr.Close()

            Return retValue
        End Function
#End Region

        ''' <summary>
        ''' Variant for all locales: the nineteen values of the single-locale insert, then
        ''' AllLocaleString, DefaultLocale and CurrentLocale, sent to
        ''' PF_Publish_Category_InsertForAllLocales.
        ''' </summary>
        Public Overrides Function AddCategory_(ByVal PortalID As Integer, ByVal CategoryName As String, ByVal ParentID As Integer, ByVal Level As Integer, ByVal IsDeleted As Boolean, ByVal Order As Integer, ByVal CategoryType As Integer, ByVal Description As String, ByVal Keywords As String, ByVal Image As String, ByVal HomepageTabID As Integer, ByVal HeaderTemplate As String, ByVal URLTitle As String, ByVal ListTemplate As String, ByVal DetailTabID As Integer, ByVal DetailTemplate As String, ByVal Title As String, ByVal Locale As String, ByVal SiblingID As Integer, _
                ByVal AllLocaleString As String, ByVal DefaultLocale As String, ByVal CurrentLocale As String) As Integer

            Dim retValue As Integer = -1

            Dim dr As IDataReader = SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Category_InsertForAllLocales") _
                                                                 , PortalID, CategoryName, ParentID, Level, IsDeleted, Order, CategoryType, Description, Keywords, Image, HomepageTabID, HeaderTemplate, URLTitle, ListTemplate _
                                                                 , DetailTabID, DetailTemplate, Title, Locale, SiblingID, AllLocaleString, DefaultLocale, CurrentLocale)
            ' Same reading rule as the single-locale overload: first row, column 0, otherwise -1.
            If dr.Read Then
                retValue = dr.GetInt32(0)
            End If
            Call dr.Close()  ' close the datareader

            Return retValue

        End Function

#Region "UpdateCategory_"

        ''' <summary>
        ''' Sends twenty values with CategoryID first; unlike UpdateIssue_, Locale and SiblingID are
        ''' part of the update.
        ''' </summary>
        Public Overrides Sub UpdateCategory_(ByVal CategoryID As Integer, ByVal PortalID As Integer, ByVal CategoryName As String, ByVal ParentID As Integer, ByVal Level As Integer, ByVal IsDeleted As Boolean, ByVal Order As Integer, ByVal CategoryType As Integer, ByVal Description As String, ByVal Keywords As String, ByVal Image As String, ByVal HomepageTabID As Integer, ByVal HeaderTemplate As String, ByVal URLTitle As String, ByVal ListTemplate As String, ByVal DetailTabID As Integer, ByVal DetailTemplate As String, ByVal Title As String, ByVal Locale As String, ByVal SiblingID As Integer)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Category_Update") _
                                        , CategoryID, PortalID, CategoryName, ParentID, Level, IsDeleted, _
                                       Order, CategoryType, Description, Keywords, Image, HomepageTabID, HeaderTemplate, _
                                       URLTitle, ListTemplate, DetailTabID, DetailTemplate, Title, Locale, SiblingID)
        End Sub

        ''' <summary>
        ''' Sends CategoryID and nine search-engine and template values; no PortalID is part of the
        ''' update.
        ''' </summary>
        Public Overrides Sub UpdateCategorySeInfo(ByVal CategoryID As Integer, ByVal Description As String, ByVal Keywords As String, ByVal URLTitle As String, ByVal Title As String, ByVal HomepageTabID As Integer, ByVal HeaderTemplate As String, ByVal ListTemplate As String, ByVal DetailTabID As Integer, ByVal DetailTemplate As String)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Category_UpdateSeInfo") _
                                        , CategoryID, Description, Keywords, _
                                       URLTitle, Title, HomepageTabID, HeaderTemplate, ListTemplate, DetailTabID, DetailTemplate)
        End Sub

#End Region

#Region "DeleteCategory_"

        ''' <summary>
        ''' CategoryID is declared as String and sent as given; if the procedure's parameter is
        ''' numeric, a non-numeric string fails when the command executes.
        ''' </summary>
        Public Overrides Sub DeleteCategory_(ByVal CategoryID As String)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Category_Delete"), CategoryID)
        End Sub

#End Region

#Region "GetCategoryByName"

        ''' <summary>
        ''' CategoryName goes first, then PortalID, NotDeletedOnly and CategoryType; the name is
        ''' passed without trimming or case changes.
        ''' </summary>
        Public Overrides Function GetCategoryByName(ByVal CategoryName As String, ByVal PortalID As Integer, ByVal NotDeletedOnly As Boolean, ByVal CategoryType As Integer) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Category_SelectByName"), CategoryName, PortalID, NotDeletedOnly, CategoryType)
        End Function

#End Region

#Region "AddCategoriesForNewLocales_"

        ''' <summary>
        ''' Sends PortalID, the new locales as one string and DefaultLocale; returns nothing.
        ''' </summary>
        Public Overrides Sub AddCategoriesForNewLocales_(ByVal PortalID As Integer, ByVal NewLocaleString As String, ByVal DefaultLocale As String)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Category_InsertForNewLocales"), PortalID, NewLocaleString, DefaultLocale)
        End Sub

#End Region

#Region "GetAuthor"

        ''' <summary>
        ''' RalroRioModuleID is declared as a String and is sent unchanged.
        ''' </summary>
        Public Overrides Function GetAuthor_s(ByVal PortalID As Integer, ByVal Deleted As Boolean, ByVal RalroRioModuleID As String, ByVal Locale As String) As IDataReader
            ' Values go in the order PortalID, Deleted, RalroRioModuleID, Locale.
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Author_SelectAll"), PortalID, Deleted, RalroRioModuleID, Locale)
        End Function

        ''' <summary>
        ''' Same as GetAuthor_s without the module value: PortalID, Deleted, Locale.
        ''' </summary>
        Public Overrides Function GetAuthorsForAllModules(ByVal PortalID As Integer, ByVal Deleted As Boolean, ByVal Locale As String) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Author_SelectAll_ForAllModules"), PortalID, Deleted, Locale)
        End Function
#Region "GetAuthor_sByIDList"

        ''' <summary>
        ''' The author ID list is one string in third position; NotDeletedOnly is sent second.
        ''' </summary>
        Public Overrides Function GetAuthor_sByIDList(ByVal PortalID As Integer, ByVal NotDeletedOnly As Boolean, _
            ByVal CommaSeparatedAuthorIDs As String, ByVal Locale As String) As IDataReader

            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Author_SelectAll_ByIDList"), PortalID, NotDeletedOnly, CommaSeparatedAuthorIDs, Locale)

        End Function

#End Region

        ''' <summary>
        ''' Type leads, followed by PortalID, Deleted, the RalroRioModuleIDs list and Locale.
        ''' </summary>
        Public Overrides Function GetAuthor_sByType(ByVal Type As Integer, ByVal PortalID As Integer, ByVal Deleted As Boolean, ByVal RalroRioModuleIDs As String, ByVal Locale As String) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Author_SelectAllByType"), Type, PortalID, Deleted, RalroRioModuleIDs, Locale)
        End Function

        ''' <summary>
        ''' Same five values in the same order as GetAuthor_sByType, sent to the procedure used for
        ''' the dual-list control.
        ''' </summary>
        Public Overrides Function GetAuthor_sByTypeForDualListControl(ByVal Type As Integer, ByVal PortalID As Integer, ByVal Deleted As Boolean, ByVal RalroRioModuleIDs As String, ByVal Locale As String) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_PUBLISH_Author_SelectAllByTypeForDualList"), Type, PortalID, Deleted, RalroRioModuleIDs, Locale)
        End Function
#Region "GetAuthor_sByType_WithSearchText"

        ''' <summary>
        ''' Same values as GetAuthor_sByType with SearchText appended last; the text is forwarded
        ''' without escaping or trimming here.
        ''' </summary>
        Public Overrides Function GetAuthor_sByType_WithSearchText(ByVal Type As Integer, ByVal PortalID As Integer, ByVal Deleted As Boolean, ByVal RalroRioModuleIDs As String, ByVal Locale As String, ByVal SearchText As String) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Author_SelectAllByType_WithSearchWord"), Type, PortalID, Deleted, RalroRioModuleIDs, Locale, SearchText)
        End Function
#End Region


        ''' <summary>
        ''' Sends AuthorID, PortalID and Deleted; the caller must close the reader.
        ''' </summary>
        Public Overrides Function GetAuthor_(ByVal AuthorID As Integer, ByVal PortalID As Integer, ByVal Deleted As Boolean) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Author_Select"), AuthorID, PortalID, Deleted)
        End Function
        ''' <summary>
        ''' Sends ArticleID, PortalID and Deleted; the reader covers the authors the procedure links
        ''' to that article.
        ''' </summary>
        Public Overrides Function GetAuthorsByArticleID(ByVal ArticleID As Integer, ByVal PortalID As Integer, ByVal Deleted As Boolean) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Author_SelectByArticleID"), ArticleID, PortalID, Deleted)
        End Function

        ''' <summary>
        ''' Sends seven values, with CategoryID after both lists and Locale last.
        ''' </summary>
        Public Overrides Function GetAuthorsByTypeForNavigation(ByVal Type As Integer, ByVal PortalID As Integer, ByVal Deleted As Boolean, ByVal ContentTypeIDs As String, ByVal RalroRioModuleIDs As String, ByVal CategoryID As Integer, ByVal Locale As String) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Author_SelectByTypeForNavigation"), Type, PortalID, Deleted, ContentTypeIDs, RalroRioModuleIDs, CategoryID, Locale)
        End Function

        ''' <summary>
        ''' Same as GetAuthorsByTypeForNavigation without Type; PortalID leads.
        ''' </summary>
        Public Overrides Function GetAuthorsByModuleForNavigation(ByVal PortalID As Integer, ByVal Deleted As Boolean, ByVal ContentTypeIDs As String, ByVal RalroRioModuleIDs As String, ByVal CategoryID As Integer, ByVal Locale As String) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Author_SelectByModuleForNavigation"), PortalID, Deleted, ContentTypeIDs, RalroRioModuleIDs, CategoryID, Locale)
        End Function

        ''' <summary>
        ''' CategoryID comes before the ContentTypeIDs and RalroRioModuleIDs lists here, unlike
        ''' GetAuthorsByTypeForNavigation, where it follows them.
        ''' </summary>
        Public Overrides Function GetAuthorsByTypeAndCategoryForNavigation(ByVal Type As Integer, ByVal PortalID As Integer, ByVal Deleted As Boolean, ByVal CategoryID As Integer, ByVal ContentTypeIDs As String, ByVal RalroRioModuleIDs As String, ByVal Locale As String) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Author_SelectByTypeAndCategoryForNavigation"), Type, PortalID, Deleted, CategoryID, ContentTypeIDs, RalroRioModuleIDs, Locale)
        End Function

        ''' <summary>
        ''' The two lists lead, then CategoryID, the AuthorIDs list, PortalID, Deleted and Locale;
        ''' PortalID is sixth, not first.
        ''' </summary>
        Public Overrides Function GetAuthorsByTypeForNavigation_WithFilter(ByVal ContentTypeIDs As String, ByVal RalroRioModuleIDs As String, ByVal CategoryID As Integer, ByVal AuthorIDs As String, ByVal PortalID As Integer, ByVal Deleted As Boolean, ByVal Locale As String) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Author_SelectByTypeForNavigation_WithFilter"), ContentTypeIDs, RalroRioModuleIDs, CategoryID, AuthorIDs, PortalID, Deleted, Locale)
        End Function

#End Region

#Region "Get All Authors for locale siblings of AuthorID"
        ''' <summary>
        ''' PortalID goes first and AuthorID second; the reader covers the locale siblings of that
        ''' author.
        ''' </summary>
        Public Overrides Function GetAllSiblingAuthorsByAuthorID(ByVal PortalID As Integer, ByVal AuthorID As Integer) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Author_SelectAllSiblingAuthorsbyAuthorID"), PortalID, AuthorID)
        End Function
#End Region

        ''' <summary>
        ''' Inserts an author with twenty-three values and returns the new ID from the first column
        ''' of the first row, or -1 when no row is returned.
        ''' </summary>
        Public Overrides Function AddAuthor_(ByVal Type As Integer, ByVal PortalID As Integer, ByVal FirstName As String, ByVal LastName As String, ByVal Image As String, ByVal Label As String, ByVal Deleted As Boolean, ByVal AuthorBio As String, ByVal Keywords As String, ByVal HomepageTabID As Integer, ByVal URLTitle As String, ByVal HeaderTemplate As String, ByVal ListTemplate As String, ByVal DetailTabID As Integer, ByVal DetailTemplate As String, ByVal Title As String, ByVal Blog As String, ByVal RalroRioModuleID As Integer, ByVal Locale As String, ByVal SiblingID As Integer, ByVal DisplayOrder As Integer, ByVal UniversalAuthor As Boolean, ByVal IsArchive As Boolean) As Integer
            Dim retValue As Integer = -1

            ' RalroRioModuleID sits after Blog here; UpdateAuthor_ leaves it out, so the positions
            ' of later values differ between the two calls.
            Dim dr As IDataReader = SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Author_Insert") _
                                        , Type, PortalID, FirstName, LastName, Image, Label, Deleted, AuthorBio, Keywords, HomepageTabID, URLTitle, HeaderTemplate, ListTemplate, DetailTabID, DetailTemplate, Title, Blog, RalroRioModuleID, Locale, SiblingID, DisplayOrder, UniversalAuthor, IsArchive)
            ' Only the first row is read; column 0 must be an int.
            If dr.Read Then
                retValue = dr.GetInt32(0)
            End If
            ' Closes the reader and its connection before returning.
            dr.Close()

            Return retValue

        End Function
        ''' <summary>
        ''' Variant for all locales: the twenty-three values, then AllLocalesString, DefaultLocale
        ''' and CurrentLocale, sent to PF_Publish_Author_InsertForAllLocales.
        ''' </summary>
        Public Overrides Function AddAuthor_(ByVal Type As Integer, ByVal PortalID As Integer, ByVal FirstName As String, ByVal LastName As String, ByVal Image As String, ByVal Label As String, ByVal Deleted As Boolean, ByVal AuthorBio As String, ByVal Keywords As String, ByVal HomepageTabID As Integer, ByVal URLTitle As String, ByVal HeaderTemplate As String, ByVal ListTemplate As String, ByVal DetailTabID As Integer, ByVal DetailTemplate As String, ByVal Title As String, ByVal Blog As String, ByVal RalroRioModuleID As Integer, ByVal Locale As String, ByVal SiblingID As Integer, ByVal DisplayOrder As Integer, ByVal UniversalAuthor As Boolean, ByVal IsArchive As Boolean, ByVal AllLocalesString As String, ByVal DefaultLocale As String, ByVal CurrentLocale As String) As Integer
            Dim retValue As Integer = -1

            Dim dr As IDataReader = SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Author_InsertForAllLocales") _
                                        , Type, PortalID, FirstName, LastName, Image, Label, Deleted, AuthorBio, Keywords, HomepageTabID, URLTitle, HeaderTemplate, ListTemplate, DetailTabID, DetailTemplate, Title, Blog, RalroRioModuleID, Locale, SiblingID, DisplayOrder, UniversalAuthor, IsArchive, AllLocalesString, DefaultLocale, CurrentLocale)
            ' Same reading rule: first row, column 0, or -1 when no row is returned.
            If dr.Read Then
                retValue = dr.GetInt32(0)
            End If
            dr.Close()

            Return retValue

        End Function

        ''' <summary>
        ''' The update list matches the insert list except that AuthorID comes first and
        ''' RalroRioModuleID is absent. The positions after Blog shift by one compared with
        ''' AddAuthor_.
        ''' </summary>
        Public Overrides Sub UpdateAuthor_(ByVal AuthorID As Integer, ByVal Type As Integer, ByVal Portalid As Integer, ByVal FirstName As String, ByVal LastName As String, ByVal Image As String, ByVal Label As String, ByVal Deleted As Boolean, ByVal AuthorBio As String, ByVal Keywords As String, ByVal HomepageTabID As Integer, ByVal URLTitle As String, ByVal HeaderTemplate As String, ByVal ListTemplate As String, ByVal DetailTabID As Integer, ByVal DetailTemplate As String, ByVal Title As String, ByVal Blog As String, ByVal Locale As String, ByVal SiblingID As Integer, ByVal DisplayOrder As Integer, ByVal UniversalAuthor As Boolean, ByVal IsArchive As Boolean)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Author_Update") _
                                      , AuthorID, Type, Portalid, FirstName, LastName, Image, Label, Deleted, AuthorBio, _
                                      Keywords, HomepageTabID, URLTitle, HeaderTemplate, ListTemplate, _
                                       DetailTabID, DetailTemplate, Title, Blog, Locale, SiblingID, DisplayOrder, UniversalAuthor, IsArchive)
        End Sub
        ''' <summary>
        ''' Sends AuthorID and nine search-engine and template values in the same layout as
        ''' UpdateCategorySeInfo.
        ''' </summary>
        Public Overrides Sub UpdateAuthorSeInfo(ByVal AuthorID As Integer, ByVal Description As String, ByVal Keywords As String, ByVal URLTitle As String, ByVal Title As String, ByVal HomepageTabID As Integer, ByVal HeaderTemplate As String, ByVal ListTemplate As String, ByVal DetailTabID As Integer, ByVal DetailTemplate As String)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Author_UpdateSeInfo") _
                                       , AuthorID, Description, Keywords, _
                                      URLTitle, Title, HomepageTabID, HeaderTemplate, ListTemplate, DetailTabID, DetailTemplate)
        End Sub

        ''' <summary>
        ''' AuthorID is the only value sent; no portal value is part of the delete.
        ''' </summary>
        Public Overrides Sub DeleteAuthor_(ByVal AuthorID As Integer)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Author_Delete"), AuthorID)
        End Sub

        ''' <summary>
        ''' Sends PortalID, the new locales string and DefaultLocale to the author procedure for new
        ''' locales.
        ''' </summary>
        Public Overrides Sub AddAuthorsForNewLocales_(ByVal PortalID As Integer, ByVal NewLocaleString As String, ByVal DefaultLocale As String)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Author_InsertForNewLocales"), PortalID, NewLocaleString, DefaultLocale)
        End Sub

#Region "GetArticle_Tag_"

        ''' <summary>
        ''' ArticleID is the only value; the reader lists the tag links for that article.
        ''' </summary>
        Public Overrides Function GetArticle_Tag_sByArticleID(ByVal ArticleID As Integer) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_Tag_SelectByArticleID"), ArticleID)
        End Function

        ''' <summary>
        ''' Single lookup by the link row's ID.
        ''' </summary>
        Public Overrides Function GetArticle_Tag_(ByVal ID As Integer) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_Tag_Select"), ID)
        End Function

#End Region

#Region "GetArticle_Tag_s by ArticleIDs"

        ''' <summary>
        ''' ArticleIDs is one string sent before PortalID; it is not split or checked here.
        ''' </summary>
        Public Overrides Function GetArticle_Tag_sByArticleIDs(ByVal ArticleIDs As String, ByVal PortalID As Integer) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_Tag_SelectByArticleIDs"), ArticleIDs, PortalID)
        End Function

#End Region

#Region "AddArticle_Tag_"

        ''' <summary>
        ''' Inserts an article-tag link and returns the scalar as Integer, using the same rules as
        ''' AddTag_.
        ''' </summary>
        Public Overrides Function AddArticle_Tag_(ByVal ArticleID As Integer, ByVal TagID As Integer) As Integer

            Dim retValue As Object = SqlHelper.ExecuteScalar(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_Tag_Insert"), _
                                       ArticleID, TagID)
            Try
                ' An empty result converts to 0; DBNull.Value or a non-numeric value throws and is
                ' turned into -1 by the Catch.
                Dim retValueInt As Integer = CType(retValue, Integer)
                Return retValueInt
            Catch ex As Exception
                Return -1
            End Try

        End Function

#End Region

#Region "UpdateArticle_Tag_"

        ''' <summary>
        ''' Sends ID, ArticleID and TagID in that order; returns nothing.
        ''' </summary>
        Public Overrides Sub UpdateArticle_Tag_(ByVal ID As Integer, ByVal ArticleID As Integer, ByVal TagID As Integer)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_Tag_Update"), _
                                       ID, ArticleID, TagID)
        End Sub

#End Region

#Region "DeleteArticle_Tag_"

        ''' <summary>
        ''' Deletes by the link row's ID only.
        ''' </summary>
        Public Overrides Sub DeleteArticle_Tag_(ByVal ID As Integer)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_Tag_Delete"), ID)
        End Sub

#End Region

#Region "DeleteArticle_Tag_ByArticleIDandTagID"

        ''' <summary>
        ''' Returns True only when the procedure's scalar converts to a number above zero, so a
        ''' result of 1 gives True and 0 gives False.
        ''' </summary>
        Public Overrides Function DeleteArticle_Tag_ByArticleIDandTagID(ByVal ArticleID As Integer, ByVal TagID As Integer) As Boolean

            Dim retValue = SqlHelper.ExecuteScalar(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_Tag_DeleteByArticleIDandTagID"), _
                                   ArticleID, TagID)
            Try
                ' An empty result converts to 0 and so gives False; DBNull.Value throws and the
                ' Catch also gives False, which means the caller cannot tell these cases apart.
                Dim retValueInt As Integer = CType(retValue, Integer)
                If retValueInt > 0 Then
                    Return True
                Else
                    Return False
                End If

            Catch ex As Exception
                Return False
            End Try

        End Function

#End Region

#Region "Increment Tag Count"

        ''' <summary>
        ''' Sends only TagID; nothing here ties the count change to any link insert, so callers
        ''' decide when to pair it with AddArticle_Tag_.
        ''' </summary>
        Public Overrides Sub IncrementTagCount(ByVal TagID As Integer)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_Tag_IncrementCount"), TagID)
        End Sub

#End Region

#Region "Decrement Tag Count"

        ''' <summary>
        ''' Sends only TagID; the counterpart of IncrementTagCount, with the same lack of pairing in
        ''' this class.
        ''' </summary>
        Public Overrides Sub DecrementTagCount(ByVal TagID As Integer)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_Tag_DecrementCount"), TagID)
        End Sub

#End Region

#Region "Get ArticleIDs by Tag"
        ''' <summary>
        ''' TagID is the only value; the reader returns whatever article ID rows the procedure
        ''' selects.
        ''' </summary>
        Public Overrides Function GetArticleIDsByTagID(ByVal TagID As Integer) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_Tag_SelectArticleIDsByTagID"), TagID)
        End Function
#End Region

#Region "PF_Publish_Article_Roles"

        ''' <summary>
        ''' ArticleID is the only value; the caller closes the returned reader.
        ''' </summary>
        Public Overrides Function GetAllRolesForArticle(ByVal ArticleID As Integer) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_Roles_SelectAll_For_Article"), ArticleID)
        End Function

        ''' <summary>
        ''' Single lookup by the role link's ID.
        ''' </summary>
        Public Overrides Function GetArticle_Roles_(ByVal ID As Integer) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_Roles_Select"), ID)
        End Function

        ''' <summary>
        ''' Inserts a role link and returns the first column of the first row as an int, or -1 when
        ''' no row is returned.
        ''' </summary>
        Public Overrides Function AddArticle_Roles_(ByVal ArticleID As Integer, ByVal RoleID As Integer) As Integer
            Dim retValue As Integer = -1

            Dim dr As IDataReader = SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_Roles_Insert"), _
                                       ArticleID, RoleID)
            ' GetInt32 requires column 0 to be an int.
            If dr.Read Then
                retValue = dr.GetInt32(0)
            End If
            dr.Close()


            Return retValue

        End Function
        ''' <summary>
        ''' Same as AddArticle_Roles_ but calls PF_Publish_Article_Roles_Insert_ForPublicationTab
        ''' with the same two values.
        ''' </summary>
        Public Overrides Function AddArticle_Roles_ForPublicationTab_(ByVal ArticleID As Integer, ByVal RoleID As Integer) As Integer
            Dim retValue As Integer = -1

            Dim dr As IDataReader = SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_Roles_Insert_ForPublicationTab"), _
                                       ArticleID, RoleID)
            ' First row, column 0, or the -1 default.
            If dr.Read Then
                retValue = dr.GetInt32(0)
            End If
            dr.Close()


            Return retValue

        End Function


        ''' <summary>
        ''' Sends ID, ArticleID and RoleID; nothing is returned.
        ''' </summary>
        Public Overrides Sub UpdateArticle_Roles_(ByVal ID As Integer, ByVal ArticleID As Integer, ByVal RoleID As Integer)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_Roles_Update"), ID, ArticleID, RoleID)
        End Sub

        ''' <summary>
        ''' Deletes by the link row's ID only.
        ''' </summary>
        Public Overrides Sub DeleteArticle_Roles_(ByVal ID As Integer)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_Roles_Delete"), ID)
        End Sub

        ''' <summary>
        ''' Deletes by the ArticleID and RoleID pair rather than by row ID; nothing is returned to
        ''' say whether a row matched.
        ''' </summary>
        Public Overrides Sub DeleteArticelRoleForArticleIDAndRoleID(ByVal ArticleID As Integer, ByVal RoleID As Integer)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_Roles_Delete_For_ArticleID_And_RoleID"), _
                                      ArticleID, RoleID)
        End Sub

#End Region

#Region "PF_Publish_Article_Issue"

        ''' <summary>
        ''' ArticleID is the only value; the reader lists that article's issue links.
        ''' </summary>
        Public Overrides Function GetArticle_Issue_(ByVal ArticleID As Integer) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_Issue_SelectByArticleID"), ArticleID)
        End Function

        ''' <summary>
        ''' The RalroRioModuleIDs list goes before PortalID.
        ''' </summary>
        Public Overrides Function GetArticle_Issue_s(ByVal RalroRioModuleIDs As String, _
                                                    ByVal PortalID As Integer) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_Issue_SelectAll"), RalroRioModuleIDs, _
                                           PortalID)
        End Function


        ''' <summary>
        ''' ArticleIDs is one string sent before PortalID.
        ''' </summary>
        Public Overrides Function GetArticle_Issue_sByArticleIDs(ByVal ArticleIDs As String, ByVal PortalID As Integer) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_Issue_SelectByArticleIDs"), ArticleIDs, PortalID)
        End Function

        ''' <summary>
        ''' Inserts an article-issue link and returns the scalar as Integer, following the same 0
        ''' and -1 rules as AddTag_.
        ''' </summary>
        Public Overrides Function AddArticle_Issue_(ByVal ArticleID As Integer, ByVal IssueID As Integer) As Integer

            Dim retValue As Object = SqlHelper.ExecuteScalar(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_Issue_Insert"), _
                                       ArticleID, IssueID)
            Try
                ' Empty result gives 0; an unconvertible scalar is caught and gives -1.
                Dim retValueInt As Integer = CType(retValue, Integer)
                Return retValueInt
            Catch ex As Exception
                Return -1
            End Try

        End Function

        ''' <summary>
        ''' Sends ID, ArticleID and IssueID; returns nothing.
        ''' </summary>
        Public Overrides Sub UpdateArticle_Issue_(ByVal ID As Integer, ByVal ArticleID As Integer, ByVal IssueID As Integer)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_Issue_Update"), ID, ArticleID, IssueID)
        End Sub

        ''' <summary>
        ''' Deletes by the link row's ID only.
        ''' </summary>
        Public Overrides Sub DeleteArticle_Issue_(ByVal ID As Integer)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_Issue_Delete"), ID)
        End Sub

        ''' <summary>
        ''' Returns True only when the scalar converts to a number above zero; an empty result and
        ''' DBNull.Value both give False.
        ''' </summary>
        Public Overrides Function DeleteArticle_Issue_ByArticleIDANDIssueID(ByVal ArticleID As Integer, ByVal IssueID As Integer) As Boolean
            Dim retValue = SqlHelper.ExecuteScalar(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_Issue_DeleteByArticleIdAndIssueId"), _
                                   ArticleID, IssueID)
            Try
                Dim retValueInt As Integer = CType(retValue, Integer)
                If retValueInt > 0 Then
                    Return True
                Else
                    Return False
                End If

            Catch ex As Exception
                Return False

            End Try

        End Function
        ''' <summary>
        ''' Removes every issue link of the article through one call; no per-link result comes back.
        ''' </summary>
        Public Overrides Sub DeleteArticle_Issue_s(ByVal ArticleID As Integer)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_Issue_DeleteByArticleID"), ArticleID)

        End Sub

#End Region

#Region "PF_Publish_Article_Category"

        ''' <summary>
        ''' ArticleIDs is one string sent before CategoryType; the reader feeds a table of contents
        ''' with full detail rows.
        ''' </summary>
        Public Overrides Function GetAllForArticleTableOfContents(ByVal ArticleIDs As String, ByVal CategoryType As Integer) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_Category_SelectForTOC_FullDetail"), ArticleIDs, CategoryType)
        End Function

        ''' <summary>
        ''' ArticleID is the only value sent.
        ''' </summary>
        Public Overrides Function GetArticle_Category_s(ByVal ArticleID As Integer) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_Category_SelectByArticleID"), ArticleID)
        End Function
        ''' <summary>
        ''' Sends no parameter values, so SqlHelper runs the procedure without discovering or
        ''' binding parameters.
        ''' </summary>
        Public Overrides Function GetArticle_Categories_Assigned() As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_Category_SelectAssigned"))
        End Function

        ''' <summary>
        ''' Single lookup by the link row's ID.
        ''' </summary>
        Public Overrides Function GetArticle_Category_(ByVal ID As Integer) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_Category_Select"), ID)
        End Function

        ''' <summary>
        ''' ArticleIDs is one string sent before PortalID.
        ''' </summary>
        Public Overrides Function GetArticle_Category_sByArticleIDs(ByVal ArticleIDs As String, ByVal PortalID As Integer) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_Category_SelectByArticleIDs"), ArticleIDs, PortalID)
        End Function

        ''' <summary>
        ''' Inserts an article-category link with AssignUpDownTree passed as the third value and
        ''' returns the scalar as Integer, or -1 when it cannot be converted.
        ''' </summary>
        Public Overrides Function AddArticle_Category_(ByVal ArticleID As Integer, ByVal CategoryID As Integer, ByVal AssignUpDownTree As Boolean) As Integer

            Dim retValue As Object = SqlHelper.ExecuteScalar(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_Category_Insert"), _
                                       ArticleID, CategoryID, AssignUpDownTree)
            Try
                ' An empty result converts to 0 rather than -1.
                Dim retValueInt As Integer = CType(retValue, Integer)
                Return retValueInt
            Catch ex As Exception
                Return -1
            End Try

        End Function

        ''' <summary>
        ''' Sends ID, ArticleID and CategoryID; AssignUpDownTree is not part of an update.
        ''' </summary>
        Public Overrides Sub UpdateArticle_Category_(ByVal ID As Integer, ByVal ArticleID As Integer, ByVal CategoryID As Integer)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_Category_Update"), ID, ArticleID, CategoryID)
        End Sub

        ''' <summary>
        ''' Deletes by article, category and AssignUpDownTree; True only when the scalar converts to
        ''' a number above zero.
        ''' </summary>
        Public Overrides Function DeleteArticle_Category_ByArticleAndCategoryIDs(ByVal ArticleID As Integer, ByVal CategoryID As Integer, ByVal AssignUpDownTree As Boolean) As Boolean
            Dim retValue = SqlHelper.ExecuteScalar(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_Category_DeleteByArticleAndCategoryIDs"), _
                                   ArticleID, CategoryID, AssignUpDownTree)
            Try
                ' Empty result gives 0 and so False; DBNull.Value throws and the Catch also
                ' returns False.
                Dim retValueInt As Integer = CType(retValue, Integer)
                If retValueInt > 0 Then
                    Return True
                Else
                    Return False
                End If

            Catch ex As Exception
                Return False

            End Try

        End Function

#End Region

#Region "PF_Publish_Article_Author"

        ''' <summary>
        ''' ArticleID is the only value; the reader lists the article's author links.
        ''' </summary>
        Public Overrides Function GetArticle_Author_sByArticleID(ByVal ArticleID As Integer) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_Author_SelectByArticleID"), ArticleID)
        End Function

        ''' <summary>
        ''' Sends ArticleID, Type and PortalID in that order.
        ''' </summary>
        Public Overrides Function GetArticle_Author_sByArticleIDandType(ByVal ArticleID As Integer, ByVal Type As Integer, ByVal PortalID As Integer) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_Author_SelectByArticleIDandType"), ArticleID, Type, PortalID)
        End Function

        ''' <summary>
        ''' Single lookup by the link row's ID.
        ''' </summary>
        Public Overrides Function GetArticle_Author_(ByVal ID As Integer) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_Author_Select"), ID)
        End Function
        ''' <summary>
        ''' ArticleIDs is one string in first position, followed by Type and PortalID.
        ''' </summary>
        Public Overrides Function GetArticle_Author_sByArticleIDsandType(ByVal ArticleIDs As String, ByVal Type As Integer, ByVal PortalID As Integer) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_Author_SelectByArticleIDsandType"), ArticleIDs, Type, PortalID)
        End Function
        ''' <summary>
        ''' Inserts an article-author link with Type third and returns the scalar as Integer, or -1
        ''' when it cannot be converted.
        ''' </summary>
        Public Overrides Function AddArticle_Author_(ByVal ArticleID As Integer, ByVal AuthorID As Integer, ByVal Type As Integer) As Integer

            Dim retValue As Object = SqlHelper.ExecuteScalar(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_Author_Insert"), _
                                       ArticleID, AuthorID, Type)
            Try
                ' An empty result converts to 0 rather than -1.
                Dim retValueInt As Integer = CType(retValue, Integer)
                Return retValueInt
            Catch ex As Exception
                Return -1
            End Try

        End Function

        ''' <summary>
        ''' Sends ID, ArticleID, AuthorID and Type; returns nothing.
        ''' </summary>
        Public Overrides Sub UpdateArticle_Author_(ByVal ID As Integer, ByVal ArticleID As Integer, ByVal AuthorID As Integer, ByVal Type As Integer)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_Author_Update"), ID, ArticleID, AuthorID, Type)
        End Sub
        ''' <summary>
        ''' Sends RalroRioModuleID then PortalID to PF_Publish_Upgrade_RalroRioModuleID; the call
        ''' returns nothing.
        ''' </summary>
        Public Overrides Sub Upgrade_RalroRioModuleID(ByVal RalroRioModuleID As Integer, ByVal PortalID As Integer)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Upgrade_RalroRioModuleID"), RalroRioModuleID, PortalID)
        End Sub

        ''' <summary>
        ''' Deletes by the link row's ID only.
        ''' </summary>
        Public Overrides Sub DeleteArticle_Author_(ByVal ID As Integer)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_Author_Delete"), ID)
        End Sub

        ''' <summary>
        ''' Sends only AuthorID to the procedure that removes that author's article links.
        ''' </summary>
        Public Overrides Sub DeleteArticlesofUniversalAuthor_(ByVal AuthorID As Integer)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_PUBLISH_Article_Author_DeleteArticlesOfUniversalAuthor"), AuthorID)
        End Sub

        ''' <summary>
        ''' Unlike the other ByIDs deletes, this uses ExecuteNonQuery, so the value tested is the
        ''' row count the server reports rather than a scalar from the procedure.
        ''' </summary>
        Public Overrides Function DeleteArticle_Author_ByArticleIDandAuthorID(ByVal ArticleID As Integer, ByVal AuthorID As Integer, ByVal Type As Integer) As Boolean

            Dim retValue = SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_Author_DeleteByArticleIDandAuthorID"), _
                                   ArticleID, AuthorID, Type)

            Try
                ' The row count is already an Integer; True when it is above zero. A procedure
                ' that turns off row counts reports -1, which gives False.
                Dim retValueInt As Integer = CType(retValue, Integer)
                If retValueInt > 0 Then
                    Return True
                Else
                    Return False
                End If

            Catch ex As Exception
                Return False

            End Try

        End Function

#End Region

#Region "Get all of the Articles records"

        ''' <summary>
        ''' The signature lists Deleted before PortalID, but PortalID is sent first and Deleted
        ''' second, so the procedure's first parameter receives the portal.
        ''' </summary>
        Public Overrides Function GetArticle_s(ByVal Deleted As Boolean, ByVal PortalID As Integer, ByVal ApprovedOnly As Boolean, ByVal PublishedOnly As Boolean, ByVal OrderBy As String, ByVal OrderDirection As String, ByVal IncludeExpired As Boolean, ByVal PendingSocialPostingOnly As Boolean) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_SelectAll"), PortalID, Deleted, ApprovedOnly, PublishedOnly, OrderBy, OrderDirection, IncludeExpired, PendingSocialPostingOnly)
        End Function

#End Region

#Region "GetArticle_"

        ''' <summary>
        ''' Sends ArticleID, Deleted and PortalID; the caller must close the reader.
        ''' </summary>
        Public Overrides Function GetArticle_(ByVal ArticleID As Integer, ByVal Deleted As Boolean, _
                                            ByVal PortalID As Integer) As IDataReader

            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_Select"), ArticleID, Deleted, PortalID)

        End Function

#End Region

#Region "Get Articles with Filters"

        ''' <summary>
        ''' Article read filtered by an article ID list: fourteen values, with OrderBy and
        ''' OrderDirection passed as strings and TopCount and StartPosition as given.
        ''' </summary>
        Public Overrides Function Get_Article_With_Filter_ART(ByVal PortalID As Integer, ByVal CommaSeparatedArticleIDs As String, _
            ByVal Deleted As Boolean, ByVal ApprovedOnly As Boolean, ByVal PublishedOnly As Boolean, ByVal FeaturedOnly As Boolean, _
            ByVal OrderBy As String, ByVal OrderDirection As String, ByVal TopCount As Integer, ByVal IncludeExpired As Boolean, _
            ByVal ContentTypeIDs As String, ByVal RalroRioModuleIDs As String, _
            ByVal StartPosition As Integer, _
            ByVal Locale As String) As IDataReader

            ' All of the filter variants below keep the tail order OrderBy, OrderDirection,
            ' TopCount, IncludeExpired, ContentTypeIDs, RalroRioModuleIDs, StartPosition, Locale
            ' after their own leading values.
            Return SqlHelper.ExecuteReader(ConnectionString, _
                            GetFullyQualifiedName("PF_Publish_Article_SelectWithFilters_ART"), PortalID, CommaSeparatedArticleIDs, _
                           Deleted, ApprovedOnly, PublishedOnly, FeaturedOnly, OrderBy, OrderDirection, _
                                        TopCount, IncludeExpired, ContentTypeIDs, RalroRioModuleIDs, StartPosition, Locale)

        End Function

        ''' <summary>
        ''' Filter by category, issue and author lists together: PortalID, then the three lists in
        ''' that order, then the shared flags and tail.
        ''' </summary>
        Public Overrides Function Get_Article_With_Filter_CAT_ISS_AUT(ByVal PortalID As Integer, ByVal CommaSeparatedCategoryIDs As String, _
            ByVal CommaSeparatedIssueIDs As String, ByVal CommaSeparatedAuthorIDs As String, _
            ByVal Deleted As Boolean, ByVal ApprovedOnly As Boolean, ByVal PublishedOnly As Boolean, ByVal FeaturedOnly As Boolean, _
            ByVal OrderBy As String, ByVal OrderDirection As String, ByVal TopCount As Integer, ByVal IncludeExpired As Boolean, _
            ByVal ContentTypeIDs As String, ByVal RalroRioModuleIDs As String, _
            ByVal StartPosition As Integer, _
            ByVal Locale As String) As IDataReader

            Return SqlHelper.ExecuteReader(ConnectionString, _
                            GetFullyQualifiedName("PF_Publish_Article_SelectWithFilters_CAT_ISS_AUT"), PortalID, CommaSeparatedCategoryIDs, _
                            CommaSeparatedIssueIDs, CommaSeparatedAuthorIDs, _
                           Deleted, ApprovedOnly, PublishedOnly, FeaturedOnly, OrderBy, OrderDirection, _
                                        TopCount, IncludeExpired, ContentTypeIDs, RalroRioModuleIDs, StartPosition, Locale)

        End Function
        ''' <summary>
        ''' Filter by category and issue lists: PortalID, the category list, the issue list, then
        ''' flags and tail.
        ''' </summary>
        Public Overrides Function Get_Article_With_Filter_CAT_ISS(ByVal PortalID As Integer, ByVal CommaSeparatedCategoryIDs As String, _
           ByVal CommaSeparatedIssueIDs As String, _
           ByVal Deleted As Boolean, ByVal ApprovedOnly As Boolean, ByVal PublishedOnly As Boolean, ByVal FeaturedOnly As Boolean, _
           ByVal OrderBy As String, ByVal OrderDirection As String, ByVal TopCount As Integer, ByVal IncludeExpired As Boolean, _
           ByVal ContentTypeIDs As String, ByVal RalroRioModuleIDs As String, _
           ByVal StartPosition As Integer, _
           ByVal Locale As String) As IDataReader

            Return SqlHelper.ExecuteReader(ConnectionString, _
                            GetFullyQualifiedName("PF_Publish_Article_SelectWithFilters_CAT_ISS"), PortalID, CommaSeparatedCategoryIDs, _
                            CommaSeparatedIssueIDs, _
                           Deleted, ApprovedOnly, PublishedOnly, FeaturedOnly, OrderBy, OrderDirection, _
                                        TopCount, IncludeExpired, ContentTypeIDs, RalroRioModuleIDs, StartPosition, Locale)

        End Function


        ''' <summary>
        ''' Filter by category and author lists; the author list takes the second-list position that
        ''' the issue list holds in the CAT_ISS variant.
        ''' </summary>
        Public Overrides Function Get_Article_With_Filter_CAT_AUT(ByVal PortalID As Integer, ByVal CommaSeparatedCategoryIDs As String, _
           ByVal CommaSeparatedAuthorIDs As String, _
           ByVal Deleted As Boolean, ByVal ApprovedOnly As Boolean, ByVal PublishedOnly As Boolean, ByVal FeaturedOnly As Boolean, _
           ByVal OrderBy As String, ByVal OrderDirection As String, ByVal TopCount As Integer, ByVal IncludeExpired As Boolean, _
           ByVal ContentTypeIDs As String, ByVal RalroRioModuleIDs As String, _
           ByVal StartPosition As Integer, _
           ByVal Locale As String) As IDataReader

            Return SqlHelper.ExecuteReader(ConnectionString, _
                            GetFullyQualifiedName("PF_Publish_Article_SelectWithFilters_CAT_AUT"), PortalID, CommaSeparatedCategoryIDs, _
                            CommaSeparatedAuthorIDs, _
                           Deleted, ApprovedOnly, PublishedOnly, FeaturedOnly, OrderBy, OrderDirection, _
                                        TopCount, IncludeExpired, ContentTypeIDs, RalroRioModuleIDs, StartPosition, Locale)

        End Function
        ''' <summary>
        ''' Date filter: DateYear and DateMonth are strings, and the three setting strings go after
        ''' RalroRioModuleIDs; this variant has no StartPosition.
        ''' </summary>
        Public Overrides Function Get_Article_With_Filter_Article_Date(ByVal PortalID As Integer, ByVal DateYear As String, ByVal DateMonth As String, _
           ByVal Deleted As Boolean, ByVal ApprovedOnly As Boolean, ByVal PublishedOnly As Boolean, ByVal FeaturedOnly As Boolean, _
           ByVal OrderBy As String, ByVal OrderDirection As String, ByVal TopCount As Integer, ByVal IncludeExpired As Boolean, _
           ByVal RalroRioModuleIDs As String, ByVal settingPFContentTypeID As String, ByVal settingPFCategoryID As String, ByVal settingPFAuthorID As String, _
                                            ByVal Locale As String) As IDataReader

            ' Sixteen values in the order shown; Locale is last.
            Return SqlHelper.ExecuteReader(ConnectionString, _
                            GetFullyQualifiedName("PF_Publish_Article_SelectWithFilters_Article_Date"), PortalID, DateYear, DateMonth, Deleted, ApprovedOnly, _
                                         PublishedOnly, FeaturedOnly, OrderBy, OrderDirection, TopCount, IncludeExpired, RalroRioModuleIDs, settingPFContentTypeID, settingPFCategoryID, settingPFAuthorID, Locale)

        End Function
        ''' <summary>
        ''' Filter by issue and author lists, with no category list; the issue list comes before the
        ''' author list.
        ''' </summary>
        Public Overrides Function Get_Article_With_Filter_ISS_AUT(ByVal PortalID As Integer, _
            ByVal CommaSeparatedIssueIDs As String, ByVal CommaSeparatedAuthorIDs As String, _
            ByVal Deleted As Boolean, ByVal ApprovedOnly As Boolean, ByVal PublishedOnly As Boolean, ByVal FeaturedOnly As Boolean, _
            ByVal OrderBy As String, ByVal OrderDirection As String, ByVal TopCount As Integer, ByVal IncludeExpired As Boolean, _
            ByVal ContentTypeIDs As String, ByVal RalroRioModuleIDs As String, _
            ByVal StartPosition As Integer, _
            ByVal Locale As String) As IDataReader

            Return SqlHelper.ExecuteReader(ConnectionString, _
                            GetFullyQualifiedName("PF_Publish_Article_SelectWithFilters_ISS_AUT"), PortalID, _
                            CommaSeparatedIssueIDs, CommaSeparatedAuthorIDs, _
                           Deleted, ApprovedOnly, PublishedOnly, FeaturedOnly, OrderBy, OrderDirection, _
                                        TopCount, IncludeExpired, ContentTypeIDs, RalroRioModuleIDs, StartPosition, Locale)

        End Function

        ''' <summary>
        ''' Filter by category list only, followed by the shared flags and tail.
        ''' </summary>
        Public Overrides Function Get_Article_With_Filter_CAT(ByVal PortalID As Integer, ByVal CommaSeparatedCategoryIDs As String, _
            ByVal Deleted As Boolean, ByVal ApprovedOnly As Boolean, ByVal PublishedOnly As Boolean, ByVal FeaturedOnly As Boolean, _
            ByVal OrderBy As String, ByVal OrderDirection As String, ByVal TopCount As Integer, ByVal IncludeExpired As Boolean, _
            ByVal ContentTypeIDs As String, ByVal RalroRioModuleIDs As String, _
            ByVal StartPosition As Integer, _
            ByVal Locale As String) As IDataReader

            Return SqlHelper.ExecuteReader(ConnectionString, _
                            GetFullyQualifiedName("PF_Publish_Article_SelectWithFilters_CAT"), PortalID, CommaSeparatedCategoryIDs, _
                           Deleted, ApprovedOnly, PublishedOnly, FeaturedOnly, OrderBy, OrderDirection, _
                                        TopCount, IncludeExpired, ContentTypeIDs, RalroRioModuleIDs, StartPosition, Locale)

        End Function
        ''' <summary>
        ''' The signature takes DateYear and DateMonth before the category list, but the list is
        ''' sent first, then year and month; the procedure's parameter order governs, not the
        ''' signature's.
        ''' </summary>
        Public Overrides Function Get_Article_With_Filter_CAT_DATE(ByVal PortalID As Integer, ByVal DateYear As String, ByVal DateMonth As String, ByVal CommaSeparatedCategoryIDs As String, _
           ByVal Deleted As Boolean, ByVal ApprovedOnly As Boolean, ByVal PublishedOnly As Boolean, ByVal FeaturedOnly As Boolean, _
           ByVal OrderBy As String, ByVal OrderDirection As String, ByVal TopCount As Integer, ByVal IncludeExpired As Boolean, _
           ByVal ContentTypeIDs As String, ByVal RalroRioModuleIDs As String, _
           ByVal StartPosition As Integer, _
           ByVal Locale As String) As IDataReader

            Return SqlHelper.ExecuteReader(ConnectionString, _
                            GetFullyQualifiedName("PF_Publish_Article_SelectWithFilters_CAT_Date"), PortalID, CommaSeparatedCategoryIDs, DateYear, DateMonth, _
                           Deleted, ApprovedOnly, PublishedOnly, FeaturedOnly, OrderBy, OrderDirection, _
                                        TopCount, IncludeExpired, ContentTypeIDs, RalroRioModuleIDs, StartPosition, Locale)
        End Function
        ''' <summary>
        ''' Date filter without a category list: PortalID, DateYear, DateMonth, then flags and tail.
        ''' </summary>
        Public Overrides Function Get_Article_With_Filter_ContType_DATE(ByVal PortalID As Integer, ByVal DateYear As String, ByVal DateMonth As String, _
         ByVal Deleted As Boolean, ByVal ApprovedOnly As Boolean, ByVal PublishedOnly As Boolean, ByVal FeaturedOnly As Boolean, _
         ByVal OrderBy As String, ByVal OrderDirection As String, ByVal TopCount As Integer, ByVal IncludeExpired As Boolean, _
         ByVal ContentTypeIDs As String, ByVal RalroRioModuleIDs As String, _
         ByVal StartPosition As Integer, _
         ByVal Locale As String) As IDataReader

            Return SqlHelper.ExecuteReader(ConnectionString, _
                            GetFullyQualifiedName("PF_Publish_Article_SelectWithFilters_ContType_Date"), PortalID, DateYear, DateMonth, _
                           Deleted, ApprovedOnly, PublishedOnly, FeaturedOnly, OrderBy, OrderDirection, _
                                        TopCount, IncludeExpired, ContentTypeIDs, RalroRioModuleIDs, StartPosition, Locale)

        End Function
        ''' <summary>
        ''' Filter by issue list only.
        ''' </summary>
        Public Overrides Function Get_Article_With_Filter_ISS(ByVal PortalID As Integer, ByVal CommaSeparatedIssueIDs As String, _
            ByVal Deleted As Boolean, ByVal ApprovedOnly As Boolean, ByVal PublishedOnly As Boolean, ByVal FeaturedOnly As Boolean, _
            ByVal OrderBy As String, ByVal OrderDirection As String, ByVal TopCount As Integer, ByVal IncludeExpired As Boolean, _
            ByVal ContentTypeIDs As String, ByVal RalroRioModuleIDs As String, _
            ByVal StartPosition As Integer, _
            ByVal Locale As String) As IDataReader

            Return SqlHelper.ExecuteReader(ConnectionString, _
                            GetFullyQualifiedName("PF_Publish_Article_SelectWithFilters_ISS"), PortalID, CommaSeparatedIssueIDs, _
                           Deleted, ApprovedOnly, PublishedOnly, FeaturedOnly, OrderBy, OrderDirection, _
                                        TopCount, IncludeExpired, ContentTypeIDs, RalroRioModuleIDs, StartPosition, Locale)

        End Function

        ''' <summary>
        ''' Filter by author list only.
        ''' </summary>
        Public Overrides Function Get_Article_With_Filter_AUT(ByVal PortalID As Integer, ByVal CommaSeparatedAuthorIDs As String, _
            ByVal Deleted As Boolean, ByVal ApprovedOnly As Boolean, ByVal PublishedOnly As Boolean, ByVal FeaturedOnly As Boolean, _
            ByVal OrderBy As String, ByVal OrderDirection As String, ByVal TopCount As Integer, ByVal IncludeExpired As Boolean, _
            ByVal ContentTypeIDs As String, ByVal RalroRioModuleIDs As String, _
            ByVal StartPosition As Integer, _
            ByVal Locale As String) As IDataReader

            Return SqlHelper.ExecuteReader(ConnectionString, _
                            GetFullyQualifiedName("PF_Publish_Article_SelectWithFilters_AUT"), PortalID, CommaSeparatedAuthorIDs, _
                           Deleted, ApprovedOnly, PublishedOnly, FeaturedOnly, OrderBy, OrderDirection, _
                                        TopCount, IncludeExpired, ContentTypeIDs, RalroRioModuleIDs, StartPosition, Locale)

        End Function

        ''' <summary>
        ''' No ID list: PortalID is followed directly by the flags and tail.
        ''' </summary>
        Public Overrides Function Get_Article_With_Filter_NONE(ByVal PortalID As Integer, _
            ByVal Deleted As Boolean, ByVal ApprovedOnly As Boolean, ByVal PublishedOnly As Boolean, ByVal FeaturedOnly As Boolean, _
            ByVal OrderBy As String, ByVal OrderDirection As String, ByVal TopCount As Integer, ByVal IncludeExpired As Boolean, _
            ByVal ContentTypeIDs As String, ByVal RalroRioModuleIDs As String, _
            ByVal StartPosition As Integer, _
            ByVal Locale As String) As IDataReader

            Return SqlHelper.ExecuteReader(ConnectionString, _
                            GetFullyQualifiedName("PF_Publish_Article_SelectWithFilters_NONE"), PortalID, _
                           Deleted, ApprovedOnly, PublishedOnly, FeaturedOnly, OrderBy, OrderDirection, _
                                        TopCount, IncludeExpired, ContentTypeIDs, RalroRioModuleIDs, StartPosition, Locale)

        End Function

        ''' <summary>
        ''' Reads articles for platform search; there is no FeaturedOnly, and Locale is sent before
        ''' RalroRioModuleIDs, the reverse of the other filter methods.
        ''' </summary>
        Public Overrides Function Get_Article_With_Filter_DNN_SEARCH(ByVal PortalID As Integer, _
                                                                   ByVal Deleted As Boolean, ByVal ApprovedOnly As Boolean, ByVal PublishedOnly As Boolean, _
                                                                    ByVal OrderBy As String, ByVal OrderDirection As String, ByVal TopCount As Integer, ByVal IncludeExpired As Boolean, _
                                                                     ByVal Locale As String, ByVal RalroRioModuleIDs As String) As IDataReader


            Return SqlHelper.ExecuteReader(ConnectionString, _
                            GetFullyQualifiedName("PF_Publish_Article_SelectWithFilters_DNN_SEARCH"), PortalID, _
                           Deleted, ApprovedOnly, PublishedOnly, OrderBy, OrderDirection, _
                                        TopCount, IncludeExpired, Locale, RalroRioModuleIDs)

        End Function
        ''' <summary>
        ''' Overload without Locale or module list; it calls the ...FORALLLOCALES procedure with
        ''' eight values.
        ''' </summary>
        Public Overrides Function Get_Article_With_Filter_DNN_SEARCH(ByVal PortalID As Integer, _
                                                            ByVal Deleted As Boolean, ByVal ApprovedOnly As Boolean, ByVal PublishedOnly As Boolean, _
                                                             ByVal OrderBy As String, ByVal OrderDirection As String, ByVal TopCount As Integer, ByVal IncludeExpired As Boolean) As IDataReader

            Return SqlHelper.ExecuteReader(ConnectionString, _
                            GetFullyQualifiedName("PF_PUBLISH_Article_SelectWithFilters_DNN_SEARCHFORALLLOCALES"), PortalID, _
                           Deleted, ApprovedOnly, PublishedOnly, OrderBy, OrderDirection, _
                                        TopCount, IncludeExpired)
        End Function

#End Region

#Region "Get Articles with Filters_EXPORT"

        ''' <summary>
        ''' Export read with four ID lists (category, issue, author, article) after PortalID, then
        ''' the shared flags and tail; seventeen values in all.
        ''' </summary>
        Public Overrides Function Get_Article_With_Filter_EXPORT(ByVal PortalID As Integer, ByVal CommaSeparatedCategoryIDs As String, _
            ByVal CommaSeparatedIssueIDs As String, ByVal CommaSeparatedAuthorIDs As String, _
            ByVal CommaSeparatedArticleIDs As String, _
            ByVal Deleted As Boolean, ByVal ApprovedOnly As Boolean, ByVal PublishedOnly As Boolean, ByVal FeaturedOnly As Boolean, _
            ByVal OrderBy As String, ByVal OrderDirection As String, ByVal TopCount As Integer, ByVal IncludeExpired As Boolean, _
            ByVal ContentTypeIDs As String, ByVal RalroRioModuleIDs As String, _
            ByVal StartPosition As Integer, _
            ByVal Locale As String) As IDataReader

            Return SqlHelper.ExecuteReader(ConnectionString, _
                            GetFullyQualifiedName("PF_Publish_Article_SelectWithFilters_EXPORT"), PortalID, CommaSeparatedCategoryIDs, _
                            CommaSeparatedIssueIDs, CommaSeparatedAuthorIDs, _
                            CommaSeparatedArticleIDs, _
                           Deleted, ApprovedOnly, PublishedOnly, FeaturedOnly, OrderBy, OrderDirection, _
                                        TopCount, IncludeExpired, ContentTypeIDs, RalroRioModuleIDs, StartPosition, Locale)
        End Function

#End Region

#Region "Get Artilce Search"
        ''' <summary>
        ''' Search with twenty-nine values; each comma-separated list is one string, and include and
        ''' exclude lists alternate in the order author, category, content type, issue.
        ''' </summary>
        Public Overrides Function GetArticlesSearch(ByVal PortalID As Integer, _
            ByVal CommaSeparatedTitleKeywords As String, ByVal CommaSeparatedAuthorIDs As String, _
            ByVal CommaSeparatedExcludedAuthorIDs As String, _
            ByVal CommaSeparatedCategoryIDs As String, _
            ByVal CommaSeparatedExcludedCategoryIDs As String, _
            ByVal CommaSeparatedContentTypeIDs As String, _
            ByVal CommaSeparatedExcludedContentTypeIDs As String, _
            ByVal CommaSeparatedIssueIDs As String, _
            ByVal CommaSeparatedExcludedIssueIDs As String, _
            ByVal CommaSeparatedRalroRioModuleIDs As String, _
            ByVal Deleted As Boolean, ByVal ApprovedOnly As Boolean, ByVal PublishedOnly As Boolean, ByVal FeaturedOnly As Boolean, _
            ByVal IncludeExpired As Boolean, _
            ByVal DateType As String, ByVal StartDate As DateTime, ByVal EndDate As DateTime, _
            ByVal OrderBy As String, ByVal OrderDirection As String, _
            ByVal SearchTitle As Boolean, ByVal SearchKeywords As Boolean, _
            ByVal SearchSubtitle As Boolean, ByVal SearchDescription As Boolean, ByVal SearchDetails As Boolean, _
            ByVal TopCount As Integer, _
            ByVal Locale As String) As IDataReader

            ' StartDate and EndDate are sent as given; no NULL substitution is done for unset
            ' dates here, unlike the extension dates in AddArticle_.
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_Search2"), PortalID, _
                                            CommaSeparatedTitleKeywords, CommaSeparatedAuthorIDs, _
                                            CommaSeparatedExcludedAuthorIDs, _
                                            CommaSeparatedCategoryIDs, _
                                            CommaSeparatedExcludedCategoryIDs, _
                                            CommaSeparatedContentTypeIDs, _
                                            CommaSeparatedExcludedContentTypeIDs, _
                                            CommaSeparatedIssueIDs, _
                                            CommaSeparatedExcludedIssueIDs, _
                                            CommaSeparatedRalroRioModuleIDs, _
                                            Deleted, ApprovedOnly, PublishedOnly, FeaturedOnly, IncludeExpired, _
                                            DateType, StartDate, EndDate, _
                                            OrderBy, OrderDirection, _
                                            SearchTitle, SearchKeywords, SearchSubtitle, SearchDescription, SearchDetails, _
                                            TopCount, Locale)

        End Function

        ''' <summary>
        ''' Event search with eleven values; the module list goes before the content type list, and
        ''' Locale is last.
        ''' </summary>
        Public Overrides Function GetArticlesSearchEvents(ByVal PortalID As Integer, _
            ByVal CommaSeparatedRalroRioModuleIDs As String, _
            ByVal CommaSeparatedContentTypeIDs As String, _
            ByVal Deleted As Boolean, ByVal ApprovedOnly As Boolean, ByVal PublishedOnly As Boolean, ByVal FeaturedOnly As Boolean, _
            ByVal IncludeExpired As Boolean, _
            ByVal DateType As String, ByVal StartDate As DateTime, ByVal EndDate As DateTime, _
            ByVal Locale As String) As IDataReader

            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_SearchEvents2"), PortalID, _
                                            CommaSeparatedRalroRioModuleIDs, _
                                            CommaSeparatedContentTypeIDs, _
                                            Deleted, ApprovedOnly, PublishedOnly, FeaturedOnly, IncludeExpired, _
                                            DateType, StartDate, EndDate, _
                                             Locale)

        End Function

#Region "Get_ArticleID_BySiblingID"
        ''' <summary>
        ''' Looks up the article ID for a sibling and locale; returns -1 when no row comes back.
        ''' </summary>
        Public Overrides Function Get_ArticleID_BySiblingID(ByVal SiblingID As Integer, ByVal Locale As String) As Integer
            Dim retValue As Integer
            Dim dr As IDataReader = SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_SearchArticleBYSibling"), SiblingID, Locale)
            retValue = -1
            If dr.Read Then
                ' Reads the ArticleID column by name and parses its text; if the cell is NULL or
                ' not a number, TryParse fails and sets retValue to 0, so the result is 0 rather
                ' than -1.
                Integer.TryParse(dr.Item("ArticleID").ToString, retValue)
            End If
            ' Closes the reader and its connection before returning.
            dr.Close()

            Return retValue
        End Function
#End Region

#End Region

#Region "Get All Articles records for relevant sibling of ArticleID"
        ''' <summary>
        ''' PortalID goes first and ArticleID second; the reader covers that article's locale
        ''' siblings.
        ''' </summary>
        Public Overrides Function GetAllSiblingArticlesByArticleID(ByVal PortalID As Integer, ByVal ArticleID As Integer) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_SelectAllSiblingArticlesByArticleID"), PortalID, ArticleID)
        End Function
#End Region

#Region "AddArticle_"

        ''' <summary>
        ''' Inserts an article with ninety-five positional values and returns the new ID from the
        ''' first column of the first row, or -1 when no row is returned.
        ''' </summary>
        Public Overrides Function AddArticle_(ByVal PortalID As Integer, _
                                      ByVal CreatedByUserID As Integer, ByVal CurrentOwnerUserID As Integer, _
                                      ByVal CreatedDate As DateTime, _
                                      ByVal Title As String, ByVal SubTitle As String, _
                                      ByVal Description As String, ByVal Approved As Boolean, ByVal Featured As Boolean, ByVal ArticleText As String, _
                                      ByVal ArticleTextOptions As String, _
                                      ByVal PostedArticleText As String, ByVal NonHtmlContent As String, _
                                      ByVal NonHtmlContentOption As String, _
                                      ByVal ImageFile As String, ByVal NumberOfViews As Integer, ByVal ModuleID As Integer, _
                                      ByVal PublishedByUserID As Integer, ByVal PublishDate As DateTime, _
                                      ByVal ExpireDate As DateTime, ByVal LastModifiedDate As DateTime, _
                                      ByVal SearchKeyWords As String, ByVal DirectToPDF As Boolean, ByVal PdfFileName As String, _
                                      ByVal CustomAuthorship As Boolean, ByVal Authorship As String, _
                                      ByVal ContributorLabel As String, _
                                      ByVal IssueToPublishUnder As Integer, _
                                      ByVal IssueIsActive As Boolean, ByVal MediaType As Integer, ByVal ActiveIssueRequired As Boolean, _
                                      ByVal AverageRating As Decimal, ByVal SEOModified As Boolean, ByVal SEOTitle As String, _
                                      ByVal URLTitle As String, _
                                      ByVal SEODescription As String, ByVal SEOKeywords As String, _
                                     ByVal CalloutEnabled As Boolean, ByVal LeadGenerationEnabled As Boolean, _
                                      ByVal AuthorizedUserTemplate As String, ByVal UnauthorizedUserTemplate As String, _
                                      ByVal Deleted As Boolean, ByVal NumberOfEmails As Integer, ByVal NumberOfComments As Integer, _
                                      ByVal DisplayRelatedArticlesType1 As Boolean, ByVal DisplayRelatedArticlesType2 As Boolean, _
                                      ByVal DisplayRelatedArticlesType3 As Boolean, _
                                      ByVal LastCalloutInjectDate As Date, ByVal NumberOfRecommendations As Integer, _
                                      ByVal LegacyArticleID As String, ByVal DetailTabID As Integer, _
                                      ByVal SNHost As String, _
                                      ByVal SNFacebookText As String, ByVal SNFacebookSubmitted As Boolean, _
                                      ByVal SNFacebookSubmitPending As Boolean, _
                                      ByVal SNFacebookSubmittedTo As String, ByVal SNFacebookSubmitByProfile As Boolean, _
                                      ByVal SNTwitterText As String, ByVal SNTwitterSubmitted As Boolean, ByVal SNTwitterSubmitPending As Boolean, ByVal ContentTypeID As Integer, ByVal RalroRioModuleID As Integer, ByVal MainCategoryID As Integer, ByVal Locale As String, _
                                      ByVal _ExtensionString1 As String, ByVal _ExtensionString2 As String, ByVal _ExtensionString3 As String, ByVal _ExtensionString4 As String, ByVal _ExtensionString5 As String, ByVal _ExtensionString6 As String, ByVal _ExtensionString7 As String, ByVal _ExtensionString8 As String, ByVal _ExtensionString9 As String, ByVal _ExtensionString10 As String, _
                                      ByVal _ExtensionDate1 As DateTime, ByVal _ExtensionDate2 As DateTime, ByVal _ExtensionDate3 As DateTime, ByVal _ExtensionDate4 As DateTime, ByVal _ExtensionDate5 As DateTime, _
                                      ByVal _ExtensionBool1 As Boolean, ByVal _ExtensionBool2 As Boolean, ByVal _ExtensionBool3 As Boolean, ByVal _ExtensionBool4 As Boolean, ByVal _ExtensionBool5 As Boolean, _
                                      ByVal _ExtensionBigString1 As String, ByVal _ExtensionBigString2 As String, ByVal _ExtensionBigString3 As String, ByVal _ExtensionBigString4 As String, ByVal _ExtensionBigString5 As String, _
                                      ByVal _ExtensionInteger1 As Integer, ByVal _ExtensionInteger2 As Integer, ByVal _ExtensionInteger3 As Integer, ByVal _ExtensionInteger4 As Integer, ByVal _ExtensionInteger5 As Integer, _
                                      ByVal SiblingID As Integer) As Integer

            ' Values are held as Object so a date can be swapped for SqlDateTime.Null, which the
            ' procedure receives as NULL.
            Dim _ExtensionDate1Value As Object = _ExtensionDate1
            ' #1/2/0001# is midnight at the end of the day DateTime.MinValue falls on, so only an
            ' unset DateTime or another value on that same day becomes NULL; any later date is
            ' sent unchanged.
            If _ExtensionDate1 < #1/2/0001# Then 'I cannot pass dates in VB until 1 / 2/0001
                _ExtensionDate1Value = System.Data.SqlTypes.SqlDateTime.Null
            End If
            ' Same rule for the second extension date.
            Dim _ExtensionDate2Value As Object = _ExtensionDate2
            If _ExtensionDate2 < #1/2/0001# Then 'I cannot pass dates in VB until 1 / 2/0001
                _ExtensionDate2Value = System.Data.SqlTypes.SqlDateTime.Null
            End If
            ' Same rule for the third extension date.
            Dim _ExtensionDate3Value As Object = _ExtensionDate3
            If _ExtensionDate3 < #1/2/0001# Then 'I cannot pass dates in VB until 1 / 2/0001
                _ExtensionDate3Value = System.Data.SqlTypes.SqlDateTime.Null
            End If
            ' Same rule for the fourth extension date.
            Dim _ExtensionDate4Value As Object = _ExtensionDate4
            If _ExtensionDate4 < #1/2/0001# Then 'I cannot pass dates in VB until 1 / 2/0001
                _ExtensionDate4Value = System.Data.SqlTypes.SqlDateTime.Null
            End If
            ' Same rule for the fifth extension date.
            Dim _ExtensionDate5Value As Object = _ExtensionDate5
            If _ExtensionDate5 < #1/2/0001# Then 'I cannot pass dates in VB until 1 / 2/0001
                _ExtensionDate5Value = System.Data.SqlTypes.SqlDateTime.Null
            End If

            ' Only the five extension dates get the NULL substitution; CreatedDate, PublishDate,
            ' ExpireDate, LastModifiedDate and LastCalloutInjectDate are sent as they arrive.
            Dim ArticleID As Integer
            ' The ninety-five values bind by position; adding a column means inserting its value
            ' at the matching place here, in the all-locales overload and in UpdateArticle_.
            Dim dr As IDataReader = SqlHelper.ExecuteReader(ConnectionString, _
                                        GetFullyQualifiedName("PF_Publish_Article_Insert"), _
                                        PortalID, CreatedByUserID, CurrentOwnerUserID, _
                                        CreatedDate, Title, SubTitle, Description, _
                                      Approved, Featured, ArticleText, ArticleTextOptions, PostedArticleText, _
                                       NonHtmlContent, NonHtmlContentOption, ImageFile, NumberOfViews, _
                                       ModuleID, PublishedByUserID, PublishDate, ExpireDate, LastModifiedDate, _
                                       SearchKeyWords, DirectToPDF, PdfFileName, CustomAuthorship, Authorship, _
                                       ContributorLabel, IssueToPublishUnder, IssueIsActive, MediaType, _
                                       ActiveIssueRequired, AverageRating, _
                                       SEOModified, SEOTitle, URLTitle, _
                                        SEODescription, SEOKeywords, _
                                         CalloutEnabled, LeadGenerationEnabled, AuthorizedUserTemplate, UnauthorizedUserTemplate, _
                                         Deleted, NumberOfEmails, NumberOfComments, _
                                      DisplayRelatedArticlesType1, DisplayRelatedArticlesType2, _
                                      DisplayRelatedArticlesType3, LastCalloutInjectDate, NumberOfRecommendations, LegacyArticleID, DetailTabID, _
                                      SNHost, SNFacebookText, SNFacebookSubmitted, SNFacebookSubmitPending, _
                                      SNFacebookSubmittedTo, SNFacebookSubmitByProfile, SNTwitterText, SNTwitterSubmitted, SNTwitterSubmitPending, ContentTypeID, RalroRioModuleID, MainCategoryID, Locale, _
                                      _ExtensionString1, _ExtensionString2, _ExtensionString3, _ExtensionString4, _ExtensionString5, _ExtensionString6, _ExtensionString7, _ExtensionString8, _ExtensionString9, _ExtensionString10, _
                                      _ExtensionDate1Value, _ExtensionDate2Value, _ExtensionDate3Value, _ExtensionDate4Value, _ExtensionDate5Value, _
                                      _ExtensionBool1, _ExtensionBool2, _ExtensionBool3, _ExtensionBool4, _ExtensionBool5, _
                                      _ExtensionBigString1, _ExtensionBigString2, _ExtensionBigString3, _ExtensionBigString4, _ExtensionBigString5, _
                                      _ExtensionInteger1, _ExtensionInteger2, _ExtensionInteger3, _ExtensionInteger4, _ExtensionInteger5, _
                                      SiblingID)

            ' Default kept when the procedure returns no row.
            ArticleID = -1
            ' Only the first row is read; column 0 must be an int.
            If dr.Read Then ArticleID = dr.GetInt32(0)
            ' Closing the reader also closes the connection SqlHelper opened for it.
            dr.Close()

            Return ArticleID

        End Function

        ''' <summary>
        ''' Variant for all locales: the ninety-five values of the single-locale insert, then
        ''' AllLocales, DefaultLocale and CurrentLocale, sent to
        ''' PF_Publish_Article_InsertLocationsForAllLocales.
        ''' </summary>
        Public Overrides Function AddArticle_(ByVal PortalID As Integer, _
                                     ByVal CreatedByUserID As Integer, ByVal CurrentOwnerUserID As Integer, _
                                     ByVal CreatedDate As DateTime, _
                                     ByVal Title As String, ByVal SubTitle As String, _
                                     ByVal Description As String, ByVal Approved As Boolean, ByVal Featured As Boolean, ByVal ArticleText As String, _
                                     ByVal ArticleTextOptions As String, _
                                     ByVal PostedArticleText As String, ByVal NonHtmlContent As String, _
                                     ByVal NonHtmlContentOption As String, _
                                     ByVal ImageFile As String, ByVal NumberOfViews As Integer, ByVal ModuleID As Integer, _
                                     ByVal PublishedByUserID As Integer, ByVal PublishDate As DateTime, _
                                     ByVal ExpireDate As DateTime, ByVal LastModifiedDate As DateTime, _
                                     ByVal SearchKeyWords As String, ByVal DirectToPDF As Boolean, ByVal PdfFileName As String, _
                                     ByVal CustomAuthorship As Boolean, ByVal Authorship As String, _
                                     ByVal ContributorLabel As String, _
                                     ByVal IssueToPublishUnder As Integer, _
                                     ByVal IssueIsActive As Boolean, ByVal MediaType As Integer, ByVal ActiveIssueRequired As Boolean, _
                                     ByVal AverageRating As Decimal, ByVal SEOModified As Boolean, ByVal SEOTitle As String, _
                                     ByVal URLTitle As String, _
                                     ByVal SEODescription As String, ByVal SEOKeywords As String, _
                                    ByVal CalloutEnabled As Boolean, ByVal LeadGenerationEnabled As Boolean, _
                                      ByVal AuthorizedUserTemplate As String, ByVal UnauthorizedUserTemplate As String, _
                                      ByVal Deleted As Boolean, ByVal NumberOfEmails As Integer, ByVal NumberOfComments As Integer, _
                                     ByVal DisplayRelatedArticlesType1 As Boolean, ByVal DisplayRelatedArticlesType2 As Boolean, _
                                      ByVal DisplayRelatedArticlesType3 As Boolean, _
                                      ByVal LastCalloutInjectDate As Date, ByVal NumberOfRecommendations As Integer, _
                                      ByVal LegacyArticleID As String, ByVal DetailTabID As Integer, _
                                      ByVal SNHost As String, _
                                      ByVal SNFacebookText As String, ByVal SNFacebookSubmitted As Boolean, _
                                      ByVal SNFacebookSubmitPending As Boolean, _
                                      ByVal SNFacebookSubmittedTo As String, ByVal SNFacebookSubmitByProfile As Boolean, _
                                      ByVal SNTwitterText As String, ByVal SNTwitterSubmitted As Boolean, ByVal SNTwitterSubmitPending As Boolean, ByVal ContentTypeID As Integer, ByVal RalroRioModuleID As Integer, ByVal MainCategoryID As Integer, ByVal Locale As String, _
                                      ByVal _ExtensionString1 As String, ByVal _ExtensionString2 As String, ByVal _ExtensionString3 As String, ByVal _ExtensionString4 As String, ByVal _ExtensionString5 As String, ByVal _ExtensionString6 As String, ByVal _ExtensionString7 As String, ByVal _ExtensionString8 As String, ByVal _ExtensionString9 As String, ByVal _ExtensionString10 As String, _
                                      ByVal _ExtensionDate1 As DateTime, ByVal _ExtensionDate2 As DateTime, ByVal _ExtensionDate3 As DateTime, ByVal _ExtensionDate4 As DateTime, ByVal _ExtensionDate5 As DateTime, _
                                      ByVal _ExtensionBool1 As Boolean, ByVal _ExtensionBool2 As Boolean, ByVal _ExtensionBool3 As Boolean, ByVal _ExtensionBool4 As Boolean, ByVal _ExtensionBool5 As Boolean, _
                                      ByVal _ExtensionBigString1 As String, ByVal _ExtensionBigString2 As String, ByVal _ExtensionBigString3 As String, ByVal _ExtensionBigString4 As String, ByVal _ExtensionBigString5 As String, _
                                      ByVal _ExtensionInteger1 As Integer, ByVal _ExtensionInteger2 As Integer, ByVal _ExtensionInteger3 As Integer, ByVal _ExtensionInteger4 As Integer, ByVal _ExtensionInteger5 As Integer, _
                                      ByVal SiblingID As Integer, ByVal AllLocales As String, ByVal DefaultLocale As String, ByVal CurrentLocale As String) As Integer

            ' Same NULL substitution for the five extension dates as in the single-locale
            ' overload.
            Dim _ExtensionDate1Value As Object = _ExtensionDate1
            If _ExtensionDate1 < #1/2/0001# Then 'I cannot pass dates in VB until 1 / 2/0001
                _ExtensionDate1Value = System.Data.SqlTypes.SqlDateTime.Null
            End If
            Dim _ExtensionDate2Value As Object = _ExtensionDate2
            If _ExtensionDate2 < #1/2/0001# Then 'I cannot pass dates in VB until 1 / 2/0001
                _ExtensionDate2Value = System.Data.SqlTypes.SqlDateTime.Null
            End If
            Dim _ExtensionDate3Value As Object = _ExtensionDate3
            If _ExtensionDate3 < #1/2/0001# Then 'I cannot pass dates in VB until 1 / 2/0001
                _ExtensionDate3Value = System.Data.SqlTypes.SqlDateTime.Null
            End If
            Dim _ExtensionDate4Value As Object = _ExtensionDate4
            If _ExtensionDate4 < #1/2/0001# Then 'I cannot pass dates in VB until 1 / 2/0001
                _ExtensionDate4Value = System.Data.SqlTypes.SqlDateTime.Null
            End If
            Dim _ExtensionDate5Value As Object = _ExtensionDate5
            If _ExtensionDate5 < #1/2/0001# Then 'I cannot pass dates in VB until 1 / 2/0001
                _ExtensionDate5Value = System.Data.SqlTypes.SqlDateTime.Null
            End If

            Dim ArticleID As Integer
            ' Ninety-eight values in total; everything up to SiblingID matches the single-locale
            ' call position by position.
            Dim dr As IDataReader = SqlHelper.ExecuteReader(ConnectionString, _
                                        GetFullyQualifiedName("PF_Publish_Article_InsertLocationsForAllLocales"), _
                                        PortalID, CreatedByUserID, CurrentOwnerUserID, _
                                        CreatedDate, Title, SubTitle, Description, _
                                      Approved, Featured, ArticleText, ArticleTextOptions, PostedArticleText, _
                                       NonHtmlContent, NonHtmlContentOption, ImageFile, NumberOfViews, _
                                       ModuleID, PublishedByUserID, PublishDate, ExpireDate, LastModifiedDate, _
                                       SearchKeyWords, DirectToPDF, PdfFileName, CustomAuthorship, Authorship, _
                                       ContributorLabel, IssueToPublishUnder, IssueIsActive, MediaType, _
                                       ActiveIssueRequired, AverageRating, _
                                       SEOModified, SEOTitle, URLTitle, _
                                        SEODescription, SEOKeywords, _
                                         CalloutEnabled, LeadGenerationEnabled, AuthorizedUserTemplate, UnauthorizedUserTemplate, _
                                         Deleted, NumberOfEmails, NumberOfComments, _
                                      DisplayRelatedArticlesType1, DisplayRelatedArticlesType2, _
                                      DisplayRelatedArticlesType3, LastCalloutInjectDate, NumberOfRecommendations, LegacyArticleID, DetailTabID, _
                                      SNHost, SNFacebookText, SNFacebookSubmitted, SNFacebookSubmitPending, _
                                      SNFacebookSubmittedTo, SNFacebookSubmitByProfile, SNTwitterText, SNTwitterSubmitted, SNTwitterSubmitPending, ContentTypeID, RalroRioModuleID, MainCategoryID, Locale, _
                                      _ExtensionString1, _ExtensionString2, _ExtensionString3, _ExtensionString4, _ExtensionString5, _ExtensionString6, _ExtensionString7, _ExtensionString8, _ExtensionString9, _ExtensionString10, _
                                      _ExtensionDate1Value, _ExtensionDate2Value, _ExtensionDate3Value, _ExtensionDate4Value, _ExtensionDate5Value, _
                                      _ExtensionBool1, _ExtensionBool2, _ExtensionBool3, _ExtensionBool4, _ExtensionBool5, _
                                      _ExtensionBigString1, _ExtensionBigString2, _ExtensionBigString3, _ExtensionBigString4, _ExtensionBigString5, _
                                      _ExtensionInteger1, _ExtensionInteger2, _ExtensionInteger3, _ExtensionInteger4, _ExtensionInteger5, _
                                      SiblingID, AllLocales, DefaultLocale, CurrentLocale)

            ' Default kept when the procedure returns no row.
            ArticleID = -1
            ' First row, column 0, read as an int.
            If dr.Read Then ArticleID = dr.GetInt32(0)
            dr.Close()

            Return ArticleID

        End Function

#End Region

#Region "UpdateArticle_"

        ''' <summary>
        ''' Updates an article with eighty-six positional values; ArticleID leads and
        ''' RequiredAuthorizationForList sits between ContentTypeID and Locale.
        ''' </summary>
        Public Overrides Sub UpdateArticle_(ByVal ArticleID As Integer, _
                                            ByVal PortalID As Integer, _
                                            ByVal CreatedByUserID As Integer, ByVal CurrentOwnerUserID As Integer, _
                                            ByVal CreatedDate As DateTime, _
                                           ByVal Title As String, ByVal SubTitle As String, _
                                         ByVal Desciption As String, ByVal Approved As Boolean, ByVal Featured As Boolean, _
                                        ByVal ArticleText As String, _
                                     ByVal PostedArticleText As String, ByVal NonHtmlContent As String, _
                                     ByVal NonHtmlContentOption As String, _
                                      ByVal ImageFile As String, ByVal NumberOfViews As Integer, _
                                       ByVal ModuleID As Integer, _
                                       ByVal PublishedByUserID As Integer, ByVal PublishDate As DateTime, _
                                       ByVal ExpireDate As DateTime, ByVal LastModifiedDate As DateTime, _
                                      ByVal SearchKeyWords As String, ByVal DirectToPDF As Boolean, _
                                       ByVal PdfFileName As String, _
                                      ByVal CustomAuthorship As Boolean, ByVal Authorship As String, _
                                      ByVal ContributorLabel As String, _
                                      ByVal IssueToPublishUnder As Integer, ByVal MediaType As Integer, ByVal ActiveIssueRequired As Boolean, _
                                      ByVal AverageRating As Decimal, ByVal SEOModified As Boolean, ByVal SEOTitle As String, _
                                      ByVal URLTitle As String, _
                                      ByVal SEODescription As String, ByVal SEOKeywords As String, _
                                      ByVal CalloutEnabled As Boolean, ByVal LeadGenerationEnabled As Boolean, _
                                      ByVal AuthorizedUserTemplate As String, ByVal UnauthorizedUserTemplate As String, _
                                       ByVal Deleted As Boolean, ByVal LastCalloutInjectDate As Date, ByVal DetailTabID As Integer, _
                                      ByVal SNHost As String, _
                                      ByVal SNFacebookText As String, ByVal SNFacebookSubmitted As Boolean, _
                                      ByVal SNFacebookSubmitPending As Boolean, _
                                      ByVal SNFacebookSubmittedTo As String, ByVal SNFacebookSubmitByProfile As Boolean, _
                                      ByVal SNTwitterText As String, ByVal SNTwitterSubmitted As Boolean, ByVal SNTwitterSubmitPending As Boolean, ByVal ContentTypeID As Integer, ByVal RequiredAuthorizationForList As Boolean, _
                                      ByVal Locale As String, _
                                      ByVal _ExtensionString1 As String, ByVal _ExtensionString2 As String, ByVal _ExtensionString3 As String, ByVal _ExtensionString4 As String, ByVal _ExtensionString5 As String, ByVal _ExtensionString6 As String, ByVal _ExtensionString7 As String, ByVal _ExtensionString8 As String, ByVal _ExtensionString9 As String, ByVal _ExtensionString10 As String, _
                                      ByVal _ExtensionDate1 As DateTime, ByVal _ExtensionDate2 As DateTime, ByVal _ExtensionDate3 As DateTime, ByVal _ExtensionDate4 As DateTime, ByVal _ExtensionDate5 As DateTime, _
                                      ByVal _ExtensionBool1 As Boolean, ByVal _ExtensionBool2 As Boolean, ByVal _ExtensionBool3 As Boolean, ByVal _ExtensionBool4 As Boolean, ByVal _ExtensionBool5 As Boolean, _
                                      ByVal _ExtensionBigString1 As String, ByVal _ExtensionBigString2 As String, ByVal _ExtensionBigString3 As String, ByVal _ExtensionBigString4 As String, ByVal _ExtensionBigString5 As String, _
                                      ByVal _ExtensionInteger1 As Integer, ByVal _ExtensionInteger2 As Integer, ByVal _ExtensionInteger3 As Integer, ByVal _ExtensionInteger4 As Integer, ByVal _ExtensionInteger5 As Integer, _
                                      ByVal SiblingID As Integer)

            ' Same NULL substitution for the five extension dates as in AddArticle_.
            Dim _ExtensionDate1Value As Object = _ExtensionDate1
            If _ExtensionDate1 < #1/2/0001# Then 'I cannot pass dates in VB until 1 / 2/0001
                _ExtensionDate1Value = System.Data.SqlTypes.SqlDateTime.Null
            End If
            Dim _ExtensionDate2Value As Object = _ExtensionDate2
            If _ExtensionDate2 < #1/2/0001# Then 'I cannot pass dates in VB until 1 / 2/0001
                _ExtensionDate2Value = System.Data.SqlTypes.SqlDateTime.Null
            End If
            Dim _ExtensionDate3Value As Object = _ExtensionDate3
            If _ExtensionDate3 < #1/2/0001# Then 'I cannot pass dates in VB until 1 / 2/0001
                _ExtensionDate3Value = System.Data.SqlTypes.SqlDateTime.Null
            End If
            Dim _ExtensionDate4Value As Object = _ExtensionDate4
            If _ExtensionDate4 < #1/2/0001# Then 'I cannot pass dates in VB until 1 / 2/0001
                _ExtensionDate4Value = System.Data.SqlTypes.SqlDateTime.Null
            End If
            Dim _ExtensionDate5Value As Object = _ExtensionDate5
            If _ExtensionDate5 < #1/2/0001# Then 'I cannot pass dates in VB until 1 / 2/0001
                _ExtensionDate5Value = System.Data.SqlTypes.SqlDateTime.Null
            End If

            ' The update list omits ArticleTextOptions, IssueIsActive, NumberOfEmails,
            ' NumberOfComments, the three DisplayRelatedArticles flags, NumberOfRecommendations,
            ' LegacyArticleID, RalroRioModuleID and MainCategoryID, so argument positions differ
            ' from AddArticle_ and cannot be copied across.
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_Update"), _
                                       ArticleID, _
                                        PortalID, CreatedByUserID, CurrentOwnerUserID, _
                                        CreatedDate, Title, SubTitle, Desciption, _
                                      Approved, Featured, ArticleText, PostedArticleText, _
                                       NonHtmlContent, NonHtmlContentOption, ImageFile, NumberOfViews, _
                                       ModuleID, PublishedByUserID, PublishDate, ExpireDate, LastModifiedDate, _
                                       SearchKeyWords, DirectToPDF, PdfFileName, CustomAuthorship, Authorship, _
                                       ContributorLabel, IssueToPublishUnder, MediaType, _
                                       ActiveIssueRequired, AverageRating, _
                                       SEOModified, SEOTitle, URLTitle, _
                                        SEODescription, SEOKeywords, _
                                         CalloutEnabled, LeadGenerationEnabled, AuthorizedUserTemplate, _
                                         UnauthorizedUserTemplate, _
                                          Deleted, LastCalloutInjectDate, DetailTabID, _
                                      SNHost, SNFacebookText, SNFacebookSubmitted, SNFacebookSubmitPending, _
                                      SNFacebookSubmittedTo, SNFacebookSubmitByProfile, SNTwitterText, SNTwitterSubmitted, SNTwitterSubmitPending, ContentTypeID, RequiredAuthorizationForList, Locale, _
                                      _ExtensionString1, _ExtensionString2, _ExtensionString3, _ExtensionString4, _ExtensionString5, _ExtensionString6, _ExtensionString7, _ExtensionString8, _ExtensionString9, _ExtensionString10, _
                                      _ExtensionDate1Value, _ExtensionDate2Value, _ExtensionDate3Value, _ExtensionDate4Value, _ExtensionDate5Value, _
                                      _ExtensionBool1, _ExtensionBool2, _ExtensionBool3, _ExtensionBool4, _ExtensionBool5, _
                                      _ExtensionBigString1, _ExtensionBigString2, _ExtensionBigString3, _ExtensionBigString4, _ExtensionBigString5, _
                                      _ExtensionInteger1, _ExtensionInteger2, _ExtensionInteger3, _ExtensionInteger4, _ExtensionInteger5, _
                                      SiblingID)

        End Sub


        ''' <summary>
        ''' Sends six values: ArticleID, both templates, DetailTabID, RequiredAuthorizationForList
        ''' and SiblingID, to the publication-tab update procedure.
        ''' </summary>
        Public Overrides Sub UpdateArticleForPublication_(ByVal ArticleID As Integer, _
                                    ByVal AuthorizedUserTemplate As String, ByVal UnauthorizedUserTemplate As String, _
                                    ByVal DetailTabID As Integer, ByVal RequiredAuthorizationForList As Boolean, ByVal SiblingID As Integer)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_UpdateForPublicationTab"), _
                                      ArticleID, AuthorizedUserTemplate, UnauthorizedUserTemplate, DetailTabID, RequiredAuthorizationForList, SiblingID)
        End Sub


#End Region

#Region "Set MainCategoryID for each article"
        ''' <summary>
        ''' Sends ArticleID, PortalID and MainCategoryID; returns nothing.
        ''' </summary>
        Public Overrides Sub UpdateArticleMainCategoryID_(ByVal ArticleID As Integer, ByVal PortalID As Integer, ByVal MainCategoryID As Integer)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_MainCategoryID_Update"), ArticleID, PortalID, MainCategoryID)
        End Sub
#End Region

#Region "UpdateArticle_Approve_ListOfArticles"
        ''' <summary>
        ''' ArticleIDs is one string sent after PortalID; the whole list goes in a single call.
        ''' </summary>
        Public Overrides Sub UpdateArticle_Approve(ByVal PortalID As Integer, ByVal ArticleIDs As String)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_ApproveListOfArticles"), _
                                                PortalID, ArticleIDs)
        End Sub
#End Region


#Region "UpdateArticle_Featured_ListOfArticles"

        ''' <summary>
        ''' ArticleIDs is one string; the same Featured value is sent for the whole list.
        ''' </summary>
        Public Overrides Sub UpdateArticle_Feature(ByVal PortalID As Integer, ByVal ArticleIDs As String, ByVal Featured As Boolean)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_UpdateFeatureListOfArticles"), _
                                                PortalID, ArticleIDs, Featured)

        End Sub

#End Region

#Region "Update Related Type Display"
        ''' <summary>
        ''' PortalID goes before ArticleID, followed by the three display flags in order.
        ''' </summary>
        Public Overrides Sub UpdateArticle_RelatedTypeDisplay(ByVal PortalID As Integer, ByVal ArticleID As Integer, _
                                                              ByVal DisplayRelatedArticlesType1 As Boolean, _
                                                              ByVal DisplayRelatedArticlesType2 As Boolean, ByVal DisplayRelatedArticlesType3 As Boolean)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_UpdateArticleRelatedTypeDisplay"), _
                                                PortalID, ArticleID, _
                                                DisplayRelatedArticlesType1, _
                                                DisplayRelatedArticlesType2, DisplayRelatedArticlesType3)

        End Sub
#End Region

#Region "Update Receiver UserID of Article"
        ''' <summary>
        ''' ArticleIDs is one string; ReceiverUserID is sent as the third value to the procedure
        ''' that updates the current owner.
        ''' </summary>
        Public Overrides Sub UpdateArticle_Receiver(ByVal PortalID As Integer, ByVal ArticleIDs As String, ByVal ReceiverUserID As Integer)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_UpdateCurrentOwnerUserID"), _
                                                PortalID, ArticleIDs, ReceiverUserID)
        End Sub
#End Region

#Region "DeleteArticle_"

        ''' <summary>
        ''' ArticleID goes before PortalID; nothing is returned.
        ''' </summary>
        Public Overrides Sub DeleteArticle_(ByVal ArticleID As Integer, ByVal PortalID As Integer)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_Delete"), _
                                                ArticleID, PortalID)
        End Sub

#End Region
#Region "Update Article NUmberOfViews"
        ''' <summary>
        ''' Sends ArticleID and PortalID; the change to the view count happens in the procedure, not
        ''' in this class.
        ''' </summary>
        Public Overrides Sub UpdateArticle_IncrementNumberOfViews(ByVal ArticleID As Integer, ByVal PortalID As Integer)

            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_IncrementNumberOfViews"), _
                                                ArticleID, PortalID)
        End Sub
#End Region

#Region "Update Article NUmberOfEmails"
        ''' <summary>
        ''' Same shape as the views increment, for the e-mail count.
        ''' </summary>
        Public Overrides Sub UpdateArticle_IncrementNumberOfEmails(ByVal ArticleID As Integer, ByVal PortalID As Integer)

            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_IncrementNumberOfEmails"), _
                                                    ArticleID, PortalID)
        End Sub
#End Region

#Region "Update Article NUmberOfRecommendations"
        ''' <summary>
        ''' Same shape as the views increment, for the recommendation count.
        ''' </summary>
        Public Overrides Sub UpdateArticle_IncrementNumberOfRecommendations(ByVal ArticleID As Integer, ByVal PortalID As Integer)

            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_IncrementNumberOfRecommendations"), _
                                                    ArticleID, PortalID)
        End Sub
#End Region

#Region "Update Article IssueDate and IssueIsActive fields when when the article issue is changed"
        ''' <summary>
        ''' PortalID goes before ArticleID; IssueDate is sent as given, with no NULL substitution.
        ''' </summary>
        Public Overrides Sub UpdateArticleIssueInfo(ByVal PortalID As Integer, ByVal ArticleID As Integer, ByVal IssueDate As DateTime, ByVal IssueIsActive As Boolean)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_UpdateArticleIssueInfo"), _
                                        PortalID, ArticleID, IssueDate, IssueIsActive)
        End Sub
#End Region

#Region "Update Articles for a specific issue when the issue data is changed"
        ''' <summary>
        ''' Same values as UpdateArticleIssueInfo but keyed by IssueID, so one call covers every
        ''' article of that issue.
        ''' </summary>
        Public Overrides Sub UpdateArticlesIssueInfo(ByVal PortalID As Integer, ByVal IssueID As Integer, ByVal IssueDate As DateTime, ByVal IssueIsActive As Boolean)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_UpdateArticlesIssueInfo"), _
                                       PortalID, IssueID, IssueDate, IssueIsActive)
        End Sub
#End Region

#Region "Upadte ImageFile"
        ''' <summary>
        ''' Sends PortalID, ArticleID and FullFilename in that order.
        ''' </summary>
        Public Overrides Sub UpdateArticleImageFile(ByVal PortalID As Integer, ByVal ArticleID As Integer, ByVal FullFilename As String)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_UpdateArticleImageFile"), _
                                                PortalID, ArticleID, FullFilename)
        End Sub

        ''' <summary>
        ''' Sends ArticleId and five search-engine values; no PortalID is part of the update.
        ''' </summary>
        Public Overrides Sub UpdateArticleSeInfo(ByVal ArticleId As Integer, ByVal SEOModified As Boolean, ByVal SEOTitle As String, ByVal URLTitle As String, ByVal SEODescription As String, ByVal SEOKeywords As String)

            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_UpdateSeInfo"), _
                                      ArticleId, SEOModified, SEOTitle, URLTitle, SEODescription, SEOKeywords)
        End Sub

#End Region

#Region "GetDateRange"
        ''' <summary>
        ''' StartDate and EndDate go first, then PortalID and Locale.
        ''' </summary>
        Public Overrides Function GetDateRange(ByVal StartDate As DateTime, ByVal EndDate As DateTime, ByVal PortalID As Integer, ByVal Locale As String) As IDataReader

            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_SelectDatesForNavigation"), StartDate, EndDate, PortalID, Locale)

        End Function
        ''' <summary>
        ''' Eight values: the two dates, PortalID, CategoryID, AuthorID, the two lists and Locale.
        ''' </summary>
        Public Overrides Function GetDateRangeForCategory(ByVal StartDate As DateTime, ByVal EndDate As DateTime, ByVal PortalID As Integer, ByVal CategoryID As Integer, ByVal AuthorID As Integer, ByVal ContentTypeIDs As String, ByVal RalroRioModuleIDs As String, ByVal Locale As String) As IDataReader

            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_SelectDatesByCategoryForNavigation"), StartDate, EndDate, PortalID, CategoryID, AuthorID, ContentTypeIDs, RalroRioModuleIDs, Locale)

        End Function
#End Region

#Region "Delete All Articles Hard No Undo"

        ''' <summary>
        ''' Sends only PortalID to PF_Publish_DeleteAllHard; nothing in this method asks for
        ''' confirmation, and the call returns nothing.
        ''' </summary>
        Public Overrides Sub DELETE_ALL_DATA_HARD_NO_UNDO(ByVal PortalID As Integer)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_DeleteAllHard"), PortalID)
        End Sub

#End Region

#Region "Update all entities to new locale"
        ''' <summary>
        ''' Sends PortalId and DefaultLocale; returns nothing.
        ''' </summary>
        Public Overrides Sub UpdateAllEntitiesLocale_(ByVal PortalId As Integer, ByVal DefaultLocale As String)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_UpdateAllEntitiesLocale"), _
                                       PortalId, DefaultLocale)
        End Sub
#End Region

#Region "AddLocationsForNewLocales_"

        ''' <summary>
        ''' Sends PortalId, the new locales string and DefaultLocale to the article procedure for
        ''' new locales.
        ''' </summary>
        Public Overrides Sub AddLocationsForNewLocales_(ByVal PortalId As Integer, ByVal NewLocaleString As String, ByVal DefaultLocale As String)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_InsertLocationsForNewLocales"), PortalId, NewLocaleString, DefaultLocale)
        End Sub

#End Region

#Region "Delete Tabs and modules for uninstall"
        ''' <summary>
        ''' TabID goes first, the DeskTopModuleIds list second and PortalID last.
        ''' </summary>
        Public Overrides Sub DeleteTabsAndModulesForUninstall_(ByVal TabID As Integer, ByVal DeskTopModuleIds As String, ByVal PortalID As Integer)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_DeleteTabsAndModulesForUninstall"), TabID, DeskTopModuleIds, PortalID)
        End Sub
#End Region

#Region "Delete license record by module type"
        ''' <summary>
        ''' The procedure name has no PF_Publish prefix but still goes through
        ''' GetFullyQualifiedName, so owner and qualifier prefixes apply; ModuleType is sent before
        ''' PortalID.
        ''' </summary>
        Public Overrides Sub DeleteLicenseByModuleType_(ByVal ModuleType As String, ByVal PortalID As Integer)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("RalroRio_License_DeleteByPortalIDandModuleType"), ModuleType, PortalID)
        End Sub
#End Region

#Region "Update all video entities to new format for manysources"

        ''' <summary>
        ''' Sends no parameter values; the procedure runs as soon as the reader is opened, and the
        ''' caller must close it.
        ''' </summary>
        Public Overrides Function UpdateAllEntitiesForVideoUpgrade() As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_VideoUpgrade_AllEntities"))
        End Function

#End Region

        ''' <summary>
        ''' Sends the source ID then the destination ID; returns nothing.
        ''' </summary>
        Public Overrides Sub AddPermissiontoRalrorioModules(ByVal SrcPortalDesktopModuleID As Integer, ByVal DestPortalDesktopModuleID As Integer)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_PUBLISH_AddPermissionsToRalrorioModules"), _
                                        SrcPortalDesktopModuleID, DestPortalDesktopModuleID)
        End Sub

#Region "PF_Publish_Article_RelatedArticle"

        ''' <summary>
        ''' Sends ArticleID and RelationshipType in that order.
        ''' </summary>
        Public Overrides Function GetArticle_RelatedArticle_sByArticleID(ByVal ArticleID As Integer, ByVal RelationshipType As Integer) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_RelatedArticle_SelectByArticleID"), ArticleID, RelationshipType)
        End Function

        ''' <summary>
        ''' RalroRioModuleID is sent after RelationshipType.
        ''' </summary>
        Public Overrides Function GetArticle_RelatedArticle_sByArticleIDForRalroRioModule(ByVal ArticleID As Integer, ByVal RelationshipType As Integer, ByVal RalroRioModuleID As Integer) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_RelatedArticle_SelectByArticleID_ForModule"), ArticleID, RelationshipType, RalroRioModuleID)
        End Function




        ''' <summary>
        ''' ArticleIDs is one string, followed by RelationshipType and RalroRioModuleID.
        ''' </summary>
        Public Overrides Function GetArticle_RelatedArticle_sByArticleIDsForRalroRioModule(ByVal ArticleIDs As String, ByVal RelationshipType As Integer, ByVal RalroRioModuleID As Integer) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_RelatedArticle_SelectByArticleIDs_ForModule"), ArticleIDs, RelationshipType, RalroRioModuleID)
        End Function



        ''' <summary>
        ''' ArticleIDs is the only value; no relationship type is part of this read.
        ''' </summary>
        Public Overrides Function GetArticle_RelatedArticle_sByArticleIDs(ByVal ArticleIDs As String) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_RelatedArticle_SelectByArticleIDs"), ArticleIDs)
        End Function

        ''' <summary>
        ''' Inserts a related-article link and returns the scalar as Integer, or -1 when it cannot
        ''' be converted.
        ''' </summary>
        Public Overrides Function AddArticle_RelatedArticle(ByVal ArticleID As Integer, ByVal RelatedArticleID As Integer, ByVal RelationshipType As Integer) As Integer

            Dim retValue As Object = SqlHelper.ExecuteScalar(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_RelatedArticle_Insert"), _
                                       ArticleID, RelatedArticleID, RelationshipType)
            Try
                ' An empty result converts to 0 rather than -1.
                Dim retValueInt As Integer = CType(retValue, Integer)
                Return retValueInt
            Catch ex As Exception
                Return -1
            End Try

        End Function

        ''' <summary>
        ''' Deletes by the link row's ID only.
        ''' </summary>
        Public Overrides Sub DeleteArticle_RelatedArticle(ByVal ID As Integer)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_RelatedArticle_Delete"), ID)
        End Sub

        ''' <summary>
        ''' Uses ExecuteNonQuery, so the result comes from the row count the server reports for the
        ''' delete.
        ''' </summary>
        Public Overrides Function DeleteArticle_RelatedArticle_ByArticleIDandRelatedArticleID(ByVal ArticleID As Integer, ByVal RelatedArticleID As Integer, ByVal RelationshipType As Integer) As Boolean

            Dim retValue = SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Article_RelatedArticle_DeleteByArticleIDandRelatedArticleID"), _
                                   ArticleID, RelatedArticleID, RelationshipType)

            Try
                ' True when that count is above zero; a count of -1, reported when row counting is
                ' off in the procedure, gives False.
                Dim retValueInt As Integer = CType(retValue, Integer)
                If retValueInt > 0 Then
                    Return True
                Else
                    Return False
                End If

            Catch ex As Exception
                Return False

            End Try

        End Function

#End Region

#Region "PF_Publish_Article_File"

        ''' <summary>
        ''' ArticleID is the only value; the caller closes the reader.
        ''' </summary>
        Public Overrides Function GetArticleFilesByArticleID(ByVal ArticleID As Integer) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_ArticleFile_SelectByArticleID"), ArticleID)
        End Function

        ''' <summary>
        ''' Single lookup by FileID.
        ''' </summary>
        Public Overrides Function GetArticleFile(ByVal FileID As Integer) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_ArticleFile_Select"), FileID)
        End Function

        ''' <summary>
        ''' Sends no parameter values; the reader covers every row the procedure selects.
        ''' </summary>
        Public Overrides Function GetRelatedArticleFiles() As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_ArticleFile_Select_All"))
        End Function

        ''' <summary>
        ''' Sends ArticleID then Type.
        ''' </summary>
        Public Overrides Function GetArticleFilesByArticleIDAndType(ByVal ArticleID As Integer, ByVal Type As Integer) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_ArticleFile_SelectByArticleIDandType"), ArticleID, Type)
        End Function

        ''' <summary>
        ''' Inserts a file record with seven values and returns the first column of the first row,
        ''' or -1 when no row is returned; DNNFileID is sent as a String.
        ''' </summary>
        Public Overrides Function AddArticleFile(ByVal ArticleID As Integer, ByVal ContentTitle As String, ByVal ContentType As Integer, ByVal Path As String, ByVal Filename As String, ByVal FullFilename As String, ByVal DNNFileID As String) As Integer
            Dim retValue As Integer = -1

            Dim dr As IDataReader = SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_ArticleFile_Insert"), _
                                       ArticleID, ContentTitle, ContentType, Path, Filename, FullFilename, DNNFileID)
            ' Column 0 must be an int; only the first row is read.
            If dr.Read Then
                retValue = dr.GetInt32(0)
            End If
            dr.Close()


            Return retValue

        End Function

        ''' <summary>
        ''' Returns True only when the scalar converts to a number above zero; an empty result
        ''' converts to 0 and so gives False.
        ''' </summary>
        Public Overrides Function DeleteArticleFile(ByVal FileID As Integer) As Boolean
            Dim retValue = SqlHelper.ExecuteScalar(ConnectionString, GetFullyQualifiedName("PF_Publish_ArticleFile_Delete"), _
                                   FileID)
            Try
                ' DBNull.Value or a non-numeric scalar throws here, and the Catch returns False.
                Dim retValueInt As Integer = CType(retValue, Integer)
                If retValueInt > 0 Then
                    Return True
                Else
                    Return False
                End If

            Catch ex As Exception
                Return False

            End Try

        End Function

#End Region

#Region "PF_Publish_Task"

        ''' <summary>
        ''' Sends ReceiverUserID, PortalID, NotCompleteOnly and Locale in that order.
        ''' </summary>
        Public Overrides Function GetInfoTasksByReceiverUserID(ByVal ReceiverUserID As Integer, ByVal PortalID As Integer, ByVal NotCompleteOnly As Boolean, ByVal Locale As String) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Task_SelectByReceiverUserID"), ReceiverUserID, PortalID, NotCompleteOnly, Locale)
        End Function

        ''' <summary>
        ''' Sends four values: ReceiverUserID, ArticleID, PortalID, NotCompleteOnly.
        ''' </summary>
        Public Overrides Function GetInfoTasksByReceiverUserIDandArticleID(ByVal ReceiverUserID As Integer, ByVal ArticleID As Integer, ByVal PortalID As Integer, ByVal NotCompleteOnly As Boolean) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Task_SelectByReceiverUserIDandArticleID"), ReceiverUserID, ArticleID, PortalID, NotCompleteOnly)
        End Function

        ''' <summary>
        ''' OrderBy and OrderDirection are forwarded as strings after NotCompleteOnly.
        ''' </summary>
        Public Overrides Function GetInfoTasksByArticleID(ByVal ArticleID As Integer, ByVal PortalID As Integer, ByVal NotCompleteOnly As Boolean, ByVal OrderBy As String, ByVal OrderDirection As String) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Task_SelectByArticleID"), ArticleID, PortalID, NotCompleteOnly, OrderBy, OrderDirection)
        End Function

        ''' <summary>
        ''' Sends three values in the order ReceiverUserID, PortalID, Type.
        ''' </summary>
        Public Overrides Function GetInfoTasksByReceiverUserIDandType(ByVal ReceiverUserID As Integer, ByVal PortalID As Integer, ByVal Type As Integer, ByVal NotCompleteOnly As Boolean) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Task_SelectByReceiverUserIDandType"), ReceiverUserID, PortalID, Type)
        End Function

        ''' <summary>
        ''' PortalID leads, then Type, NotCompleteOnly and Locale.
        ''' </summary>
        Public Overrides Function GetInfoTasksByType(ByVal PortalID As Integer, ByVal Type As Integer, ByVal NotCompleteOnly As Boolean, ByVal Locale As String) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Task_SelectByType"), PortalID, Type, NotCompleteOnly, Locale)
        End Function

        ''' <summary>
        ''' Sends TaskID, PortalID and NotCompleteOnly.
        ''' </summary>
        Public Overrides Function GetInfoTask_(ByVal TaskID As Integer, ByVal PortalID As Integer, ByVal NotCompleteOnly As Boolean) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Task_Select"), TaskID, PortalID, NotCompleteOnly)
        End Function

        ''' <summary>
        ''' Converts the scalar directly with no Try: an empty result gives 0, and DBNull.Value
        ''' raises InvalidCastException to the caller.
        ''' </summary>
        Public Overrides Function AddInfoTask_(ByVal ArticleID As Integer, ByVal PortalID As Integer, ByVal IssueID As Integer, ByVal SenderUserID As Integer, ByVal ReceiverUserID As Integer, ByVal CreatedDate As DateTime, ByVal IsHighPriority As Boolean, ByVal Title As String, ByVal Notes As String, ByVal Type As Integer, ByVal Complete As Boolean, ByVal CompleteExisting As Boolean) As Integer
            Return CType(SqlHelper.ExecuteScalar(ConnectionString, GetFullyQualifiedName("PF_Publish_Task_Insert"), _
                                       ArticleID, PortalID, IssueID, SenderUserID, ReceiverUserID, CreatedDate, IsHighPriority, Title, Notes, Type, Complete, CompleteExisting), Integer)
        End Function

        ''' <summary>
        ''' The signature has ArticleID before PortalID, but PortalID is sent second and ArticleID
        ''' third; the procedure's parameter order governs.
        ''' </summary>
        Public Overrides Sub UpdateInfoTask_(ByVal TaskID As Integer, ByVal ArticleID As Integer, ByVal PortalID As Integer, ByVal IssueID As Integer, ByVal SenderUserID As Integer, ByVal ReceiverUserID As Integer, ByVal CreatedDate As DateTime, ByVal IsHighPriority As Boolean, ByVal Title As String, ByVal Notes As String, ByVal Type As Integer, ByVal Complete As Boolean)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Task_Update"), _
                                       TaskID, PortalID, ArticleID, IssueID, SenderUserID, ReceiverUserID, CreatedDate, IsHighPriority, Title, Notes, Type, Complete)
        End Sub

        ''' <summary>
        ''' TaskIDs is one string sent after PortalID; the whole list is handled in a single call.
        ''' </summary>
        Public Overrides Sub UpdateInfoTask_CompleteListOfTasks(ByVal PortalID As Integer, ByVal TaskIDs As String)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Task_CompleteListOfTasks"), _
                                       PortalID, TaskIDs)

        End Sub

        ''' <summary>
        ''' Sends TaskID then PortalID; returns nothing.
        ''' </summary>
        Public Overrides Sub DeleteInfoTask_(ByVal TaskID As Integer, ByVal PortalID As Integer)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Task_Delete"), TaskID, PortalID)
        End Sub

#End Region

#Region "PF_Publish_TaskAttachment"

        ''' <summary>
        ''' TaskID is the only value; the caller closes the reader.
        ''' </summary>
        Public Overrides Function GetTaskAttachmentsByTaskID(ByVal TaskID As Integer) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_TaskAttachment_SelectByTaskID"), TaskID)
        End Function

        ''' <summary>
        ''' Sends six values in the order TaskID, Path, Name, Extension, Icon, Description; returns
        ''' no ID.
        ''' </summary>
        Public Overrides Sub AddInfoTaskAttachment_(ByVal TaskID As Integer, ByVal Path As String, ByVal Name As String, ByVal Extension As String, ByVal Icon As String, ByVal Description As String)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_TaskAttachment_Insert"), _
                                       TaskID, Path, Name, Extension, Icon, Description)

        End Sub

#End Region

#Region "PF_Publish_Callout"

        ''' <summary>
        ''' ArticleID is the only value sent.
        ''' </summary>
        Public Overrides Function GetCallout_sByArticleID(ByVal ArticleID As Integer) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Callout_SelectByArticleID"), ArticleID)
        End Function

        ''' <summary>
        ''' Single lookup by CalloutID.
        ''' </summary>
        Public Overrides Function GetCallout_(ByVal CalloutID As Integer) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_Callout_Select"), CalloutID)
        End Function

        ''' <summary>
        ''' Inserts a callout with seven values and returns the scalar as Integer, or -1 when the
        ''' procedure returns no row.
        ''' </summary>
        Public Overrides Function AddCallout_(ByVal ArticleID As Integer, ByVal CalloutType As Integer, ByVal Enabled As Boolean, ByVal Headline As String, ByVal CalloutText As String, ByVal Param1 As String, ByVal Param2 As String) As Integer
            Dim retVal As Object = SqlHelper.ExecuteScalar(ConnectionString, GetFullyQualifiedName("PF_Publish_Callout_Insert"), _
                                       ArticleID, CalloutType, Enabled, Headline, CalloutText, Param1, Param2)
            ' This guards only against Nothing; a DBNull.Value scalar passes the check and makes
            ' the CType below throw InvalidCastException to the caller.
            If retVal IsNot Nothing Then
                Return CType(retVal, Integer)
            Else
                Return -1
            End If

        End Function

        ''' <summary>
        ''' Sends CalloutID and the seven insert values in the same order as AddCallout_.
        ''' </summary>
        Public Overrides Sub UpdateCallout_(ByVal CalloutID As Integer, ByVal ArticleID As Integer, ByVal CalloutType As Integer, ByVal Enabled As Boolean, ByVal Headline As String, ByVal CalloutText As String, ByVal Param1 As String, ByVal Param2 As String)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Callout_Update"), _
                                       CalloutID, ArticleID, CalloutType, Enabled, Headline, CalloutText, Param1, Param2)
        End Sub

        ''' <summary>
        ''' Deletes by CalloutID only.
        ''' </summary>
        Public Overrides Sub DeleteCallout_(ByVal CalloutID As Integer)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_Callout_Delete"), CalloutID)
        End Sub

#End Region

#Region "GlobalSettings"
        ''' <summary>
        ''' Sends PortalID, SettingName and SettingValue; the value is forwarded as a string without
        ''' conversion.
        ''' </summary>
        Public Overrides Sub UpdateGlobalSettingByName(ByVal PortalID As Integer, ByVal SettingName As String, ByVal SettingValue As String)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_GlobalSettings_Update_By_Name"), _
                                                              PortalID, SettingName, SettingValue)
        End Sub

        ''' <summary>
        ''' Deletes a setting by PortalID and name.
        ''' </summary>
        Public Overrides Sub DeleteGlobalSettingByName(ByVal PortalID As Integer, ByVal SettingName As String)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_GlobalSettings_Delete_By_Name"), PortalID, SettingName)
        End Sub

        ''' <summary>
        ''' PortalID is the only value; the reader lists the portal's settings.
        ''' </summary>
        Public Overrides Function GetGlobalSettings(ByVal PortalID As Integer) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_GlobalSettings_SelectAll"), PortalID)
        End Function

        ''' <summary>
        ''' Sends PortalID then SettingName to PF_Publish_GlobalSetting_SelectByName, whose name
        ''' uses the singular form.
        ''' </summary>
        Public Overrides Function GetGlobalSettingByName(ByVal PortalID As Integer, ByVal SettingName As String) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_GlobalSetting_SelectByName"), PortalID, SettingName)
        End Function
#End Region

#Region "GlobalSettings"
        ''' <summary>
        ''' Lookup by PortalID and SettingID rather than by name.
        ''' </summary>
        Public Overrides Function GetInfoGlobalSettings_(ByVal PortalID As Integer, ByVal SettingID As Integer) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_GlobalSettings_Select"), PortalID, SettingID)
        End Function

        ''' <summary>
        ''' Inserts a setting; no ID is returned, so callers look the row up by name or ID
        ''' afterwards if they need it.
        ''' </summary>
        Public Overrides Sub AddInfoGlobalSettings_(ByVal PortalID As Integer, ByVal SettingName As String, ByVal SettingValue As String)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_GlobalSettings_Insert"), PortalID, SettingName, SettingValue)
        End Sub

        ''' <summary>
        ''' Sends PortalID, SettingID, SettingName and SettingValue, so an update can also rename
        ''' the setting.
        ''' </summary>
        Public Overrides Sub UpdateInfoGlobalSettings_(ByVal PortalID As Integer, ByVal SettingID As Integer, ByVal SettingName As String, ByVal SettingValue As String)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_GlobalSettings_Update"), _
                                       PortalID, SettingID, SettingName, SettingValue)
        End Sub

        ''' <summary>
        ''' Deletes by PortalID and SettingID.
        ''' </summary>
        Public Overrides Sub DeleteInfoGlobalSettings_(ByVal PortalID As Integer, ByVal SettingID As Integer)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_GlobalSettings_Delete"), PortalID, SettingID)
        End Sub
#End Region

#Region "Search Tracking"
        ''' <summary>
        ''' Stores one search record with six values; CategoryIDs is one string and IPAddress is
        ''' stored as given.
        ''' </summary>
        Public Overrides Sub AddTrackingRecord(ByVal Keyword As String, ByVal CategoryIDs As String, ByVal IPAddress As String, _
                                               ByVal ModuleID As Integer, ByVal PortalID As Integer, ByVal ResultsCount As Integer)

            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_SearchTracking_Insert"), _
                                                           Keyword, CategoryIDs, IPAddress, _
                                                             ModuleID, PortalID, ResultsCount)

        End Sub

#End Region

#Region "ContentTypes"

        ''' <summary>
        ''' Inserts a content type with eighteen values, VideoModuleId last, and returns the first
        ''' column of the first row, or -1 when no row is returned.
        ''' </summary>
        Public Overrides Function AddContentType_(ByVal Name As String, ByVal IconFile As String, ByVal ParentID As Integer, ByVal IsSystemGenerated As Boolean, _
                                                 ByVal PortalID As Integer, ByVal RalroRioModuleID As Integer, ByVal Locale As String, ByVal SiblingID As Integer, _
                                                 ByVal URLTitle As String, ByVal Title As String, ByVal Description As String, ByVal Keywords As String, _
                                                 ByVal HomepageTabID As Integer, ByVal HeaderTemplate As String, ByVal ListTemplate As String, ByVal DetailTabId As Integer, _
                                                  ByVal DetailTemplate As String, ByVal VideoModuleId As Integer) As Integer

            Dim retValue As Integer = -1

            Dim dr As IDataReader = SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_ContentType_Insert") _
                                                                   , Name, IconFile, ParentID, IsSystemGenerated, PortalID, RalroRioModuleID, Locale, SiblingID, URLTitle, Title, Description, Keywords, _
                                                                   HomepageTabID, HeaderTemplate, ListTemplate, DetailTabId, DetailTemplate, VideoModuleId)
            ' Only the first row is read; column 0 must be an int.
            If dr.Read Then
                retValue = dr.GetInt32(0)
            End If
            ' Closing the reader also closes its connection.
            Call dr.Close()  ' close the datareader

            Return retValue

        End Function

        ''' <summary>
        ''' In this all-locales overload the three locale strings come before VideoModuleID, not
        ''' after it as in the other all-locales inserts, so VideoModuleID is the last of twenty-one
        ''' values.
        ''' </summary>
        Public Overrides Function AddContentType_(ByVal Name As String, ByVal IconFile As String, ByVal ParentID As Integer, ByVal IsSystemGenerated As Boolean, _
                                                 ByVal PortalID As Integer, ByVal RalroRioModuleID As Integer, ByVal Locale As String, ByVal SiblingID As Integer, _
                                                 ByVal URLTitle As String, ByVal Title As String, ByVal Description As String, ByVal Keywords As String, _
                                                 ByVal HomepageTabID As Integer, ByVal HeaderTemplate As String, ByVal ListTemplate As String, ByVal DetailTabId As Integer, _
                                                  ByVal DetailTemplate As String, ByVal AllLocaleString As String, ByVal DefaultLocale As String, ByVal CurrentLocale As String, ByVal VideoModuleID As Integer) As Integer

            Dim retValue As Integer = -1

            Dim dr As IDataReader = SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_ContentType_InsertForAllLocales") _
                                                                   , Name, IconFile, ParentID, IsSystemGenerated, PortalID, RalroRioModuleID, Locale, SiblingID, URLTitle, Title, Description, Keywords, _
                                                                   HomepageTabID, HeaderTemplate, ListTemplate, DetailTabId, DetailTemplate, AllLocaleString, DefaultLocale, CurrentLocale, VideoModuleID)
            ' Same reading rule: first row, column 0, or -1.
            If dr.Read Then
                retValue = dr.GetInt32(0)
            End If
            Call dr.Close()  ' close the datareader

            Return retValue

        End Function

        ''' <summary>
        ''' Same eighteen values as AddContentType_, sent to PF_Publish_ContentType_InsertUpdate;
        ''' the returned ID is read the same way.
        ''' </summary>
        Public Overrides Function AddUpdateContentType_(ByVal Name As String, ByVal IconFile As String, ByVal ParentID As Integer, ByVal IsSystemGenerated As Boolean, _
                                             ByVal PortalID As Integer, ByVal RalroRioModuleID As Integer, ByVal Locale As String, ByVal SiblingID As Integer, _
                                             ByVal URLTitle As String, ByVal Title As String, ByVal Description As String, ByVal Keywords As String, _
                                             ByVal HomepageTabID As Integer, ByVal HeaderTemplate As String, ByVal ListTemplate As String, ByVal DetailTabId As Integer, _
                                             ByVal DetailTemplate As String, ByVal VideoModuleID As Integer) As Integer

            Dim retValue As Integer = -1

            Dim dr As IDataReader = SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_ContentType_InsertUpdate") _
                                                                   , Name, IconFile, ParentID, IsSystemGenerated, PortalID, RalroRioModuleID, Locale, SiblingID, URLTitle, Title, Description, Keywords, _
                                                                   HomepageTabID, HeaderTemplate, ListTemplate, DetailTabId, DetailTemplate, VideoModuleID)
            ' First row, column 0, or the -1 default.
            If dr.Read Then
                retValue = dr.GetInt32(0)
            End If
            Call dr.Close()  ' close the datareader

            Return retValue

        End Function

        ''' <summary>
        ''' Deletes by ContentID only.
        ''' </summary>
        Public Overrides Sub DeleteContentType_(ByVal ContentID As Integer)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_ContentType_Delete"), ContentID)
        End Sub

        ''' <summary>
        ''' Sends ContentID followed by the same eighteen values AddContentType_ sends, in the same
        ''' order.
        ''' </summary>
        Public Overrides Sub UpdateContentType_(ByVal ContentID As Integer, ByVal Name As String, ByVal IconFile As String, ByVal ParentID As Integer, ByVal IsSystemGenerated As Boolean, _
                                                ByVal PortalID As Integer, ByVal RalroRioModuleID As Integer, ByVal Locale As String, ByVal SiblingID As Integer, _
                                                ByVal URLTitle As String, ByVal Title As String, ByVal Description As String, ByVal Keywords As String, _
                                                ByVal HomepageTabID As Integer, ByVal HeaderTemplate As String, ByVal ListTemplate As String, ByVal DetailTabId As Integer, _
                                                ByVal DetailTemplate As String, ByVal VideoModuleID As Integer)

            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_ContentType_Update"), ContentID, _
                                      Name, IconFile, ParentID, IsSystemGenerated, PortalID, RalroRioModuleID, Locale, SiblingID, URLTitle, Title, Description, _
                                      Keywords, HomepageTabID, HeaderTemplate, ListTemplate, DetailTabId, DetailTemplate, VideoModuleID)

        End Sub

        ''' <summary>
        ''' Single lookup by ContentID.
        ''' </summary>
        Public Overrides Function GetContentType_(ByVal ContentID As Integer) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_ContentType_Select"), ContentID)
        End Function

        ''' <summary>
        ''' Name goes first, then PortalID and Locale.
        ''' </summary>
        Public Overrides Function GetContentType_ByName(ByVal Name As String, ByVal PortalID As Integer, ByVal Locale As String) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_ContentType_Select_By_Name"), Name, PortalID, Locale)
        End Function

        ''' <summary>
        ''' PortalID is the only value; no locale or module filter is sent.
        ''' </summary>
        Public Overrides Function GetContentTypes_(ByVal PortalID As Integer) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_ContentType_Select_All"), PortalID)
        End Function

        ''' <summary>
        ''' Sends PortalID, the RalroRioModuleIDs list and Locale.
        ''' </summary>
        Public Overrides Function GetContentTypesToModule_(ByVal PortalID As Integer, ByVal RalroRioModuleIDs As String, ByVal Locale As String) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_ContentType_Select_ToModule"), PortalID, RalroRioModuleIDs, Locale)
        End Function

#End Region

#Region "AddContentTypesForNewLocales_"

        ''' <summary>
        ''' Sends PortalID, the new locales string and DefaultLocale to the content type procedure
        ''' for new locales.
        ''' </summary>
        Public Overrides Sub AddContentTypesForNewLocales_(ByVal PortalID As Integer, ByVal NewLocaleString As String, ByVal DefaultLocale As String)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_ContentType_InsertForNewLocales"), PortalID, NewLocaleString, DefaultLocale)
        End Sub

#End Region

#Region "UpdateContentTypeSeInfo_"

        ''' <summary>
        ''' Sends ContentID and ten search-engine, template and video values; VideoModuleID is last.
        ''' </summary>
        Public Overrides Sub UpdateContentTypeSeInfo_(ByVal ContentID As Integer, ByVal Description As String, ByVal Keywords As String, ByVal URLTitle As String, _
                                               ByVal Title As String, ByVal HomepageTabID As Integer, ByVal HeaderTemplate As String, ByVal ListTemplate As String, ByVal DetailTabId As Integer, _
                                               ByVal DetailTemplate As String, ByVal VideoModuleID As Integer)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_ContentType_UpdateContentTypeSeInfo"), _
                                      ContentID, Description, Keywords, URLTitle, Title, _
                                       HomepageTabID, HeaderTemplate, ListTemplate, DetailTabId, DetailTemplate, VideoModuleID)
        End Sub

#End Region

#Region "Get All ContentTypes for locale siblings of ContentID"
        ''' <summary>
        ''' PortalID goes first and ContentID second.
        ''' </summary>
        Public Overrides Function GetAllSiblingContentTypesByContentID(ByVal PortalID As Integer, ByVal ContentID As Integer) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_ContentTypes_SelectAllSiblingContentTypesbyContentID"), PortalID, ContentID)
        End Function
#End Region

#Region "PF_Video_VideoFiles"

        ''' <summary>
        ''' Inserts a video file with thirteen values, QualityType last, and returns the first
        ''' column of the first row, or -1 when no row is returned.
        ''' </summary>
        Public Overrides Function AddVideoFile(ByVal VideoID As Integer, ByVal Path As String, ByVal Filename As String, ByVal FullFilename As String, ByVal HostedLocally As Boolean, _
                                            ByVal EmbedCode As String, ByVal HostedElsewhere As Boolean, ByVal Url As String, ByVal AmazonBucket As String, _
                                            ByVal AmazonFileName As String, ByVal HostedAmazon As Boolean, ByVal HostedOtherServer As Boolean, ByVal QualityType As Integer) As Integer

            Dim retValue As Integer = -1

            Dim dr As IDataReader = SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Video_VideoFile_Insert") _
                                                                 , VideoID, Path, Filename, FullFilename, HostedLocally, EmbedCode, HostedElsewhere, Url, AmazonBucket, AmazonFileName, _
                                                                 HostedAmazon, HostedOtherServer, QualityType)

            ' Column 0 must be an int; only the first row is read.
            If dr.Read Then
                retValue = dr.GetInt32(0)
            End If
            Call dr.Close()  ' close the datareader

            Return retValue
        End Function

        ''' <summary>
        ''' VideoID is the only value sent.
        ''' </summary>
        Public Overrides Function GetVideoFileByVideoID(ByVal VideoID As Integer) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Video_VideoFile_SelectByVideoID"), VideoID)
        End Function

        ''' <summary>
        ''' Same single value as GetVideoFileByVideoID, sent to the SelectAll procedure.
        ''' </summary>
        Public Overrides Function GetAllVideoFilesByVideoID(ByVal VideoID As Integer) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Video_VideoFile_SelectAllByVideoID"), VideoID)
        End Function

        ''' <summary>
        ''' Sends FileID followed by the thirteen insert values in the same order as AddVideoFile.
        ''' </summary>
        Public Overrides Sub UpdateVideoFile(ByVal FileID As Integer, ByVal VideoID As Integer, ByVal Path As String, ByVal Filename As String, ByVal FullFilename As String, ByVal HostedLocally As Boolean, _
                                            ByVal EmbedCode As String, ByVal HostedElsewhere As Boolean, ByVal Url As String, ByVal AmazonBucket As String, _
                                            ByVal AmazonFileName As String, ByVal HostedAmazon As Boolean, ByVal HostedOtherServer As Boolean, ByVal QualityType As Integer)
            ' The row is matched by FileID; VideoID is sent as an ordinary value in second place.
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Video_VideoFile_UpdateByFileID"), _
                                       FileID, VideoID, Path, Filename, FullFilename, _
                                        HostedLocally, EmbedCode, HostedElsewhere, Url, AmazonBucket, AmazonFileName, _
                                                                 HostedAmazon, HostedOtherServer, QualityType)
        End Sub

        ''' <summary>
        ''' Removes every file row of the video in one call; nothing is returned.
        ''' </summary>
        Public Overrides Sub DeleteVideoFilesByVideoID(ByVal VideoID As Integer)
            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Video_VideoFile_DeleteByVideoID"), VideoID)
        End Sub

#End Region

#Region "NotFoundMessage"

        ''' <summary>
        ''' Sends PortalID, Locale and DefaultLocale, in that order.
        ''' </summary>
        Public Overrides Function GetNotFoundMessage_s(ByVal PortalID As Integer, ByVal Locale As String, ByVal DefaultLocale As String) As IDataReader
            Return SqlHelper.ExecuteReader(ConnectionString, GetFullyQualifiedName("PF_Publish_NotFoundMessage_Select"), PortalID, Locale, DefaultLocale)
        End Function

        ''' <summary>
        ''' Sends MessageID, PortalID, Title, Description and Locale; returns nothing.
        ''' </summary>
        Public Overrides Sub UpdateNotFoundMessage_(ByVal MessageID As Integer, ByVal PortalID As Integer, ByVal Title As String, _
                                                   ByVal Description As String, ByVal Locale As String)

            SqlHelper.ExecuteNonQuery(ConnectionString, GetFullyQualifiedName("PF_Publish_NotFoundMessage_Update"), _
                                                        MessageID, PortalID, Title, Description, Locale)

        End Sub

#End Region
    End Class

End Namespace
