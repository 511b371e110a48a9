Imports System.Collections.Generic
Imports System.Xml

Namespace DAL
    ''' <summary>
    ''' Flat holder for an article's fields, plus private shared helpers that turn XML fragments
    ''' into typed lists.
    ''' </summary>
    Public Class InfoArticleDetails
#Region " Private Members "

        ''' <summary>
        ''' Holds the article's key. It stays 0 until ArticleID is set, because the property setter
        ''' is the only code in this class that writes it.
        ''' </summary>
        Private _ArticleID As Integer
        ''' <summary>
        ''' PortalID is stored as given. Nothing in this class compares it with the PortalID values
        ''' the parsers below read from each child node.
        ''' </summary>
        Private _PortalID As Integer
        ''' <summary>
        ''' The creator ID and the current owner ID are separate fields, so setting
        ''' CurrentOwnerUserID leaves CreatedByUserID unchanged.
        ''' </summary>
        Private _CreatedByUserID As Integer
        Private _CurrentOwnerUserID As Integer
        ''' <summary>
        ''' Date is a value type, so an unset date reads as Date.MinValue rather than Nothing, and
        ''' callers cannot detect it with an Is Nothing test.
        ''' </summary>
        Private _CreatedDate As Date
        Private _Title As String
        Private _SubTitle As String
        Private _Description As String
        ''' <summary>
        ''' Boolean fields such as this one start False, so a new instance reads as not approved and
        ''' not featured until the setters are used.
        ''' </summary>
        Private _Approved As Boolean
        Private _Featured As Boolean
        ''' <summary>
        ''' The three article text fields are independent. Setting ArticleText leaves
        ''' PostedArticleText and ArticleTextOptions as they were.
        ''' </summary>
        Private _ArticleText As String
        ''' <summary>
        ''' ParseRelatedArticlesXML reads no ArticleTextOptions attribute. Its nearest values go to
        ''' InfoArticle's NonHtmlContent and NonHtmlContentOption instead.
        ''' </summary>
        Private _ArticleTextOptions As String
        Private _PostedArticleText As String
        Private _ImageFile As String
        ''' <summary>
        ''' A plain Integer with no counting logic in this class. Callers replace the whole value
        ''' through the setter rather than incrementing it here.
        ''' </summary>
        Private _NumberOfViews As Integer
        ''' <summary>
        ''' ModuleID is stored without any check against PortalID, so the two can be set in any
        ''' combination.
        ''' </summary>
        Private _ModuleID As Integer
        ''' <summary>
        ''' The publisher's ID is kept apart from CreatedByUserID and CurrentOwnerUserID, and no
        ''' setter copies one into another.
        ''' </summary>
        Private _PublishedByUserID As Integer
        ''' <summary>
        ''' PublishDate, ExpireDate and LastModifiedDate are accepted in any order. The class does
        ''' not check that an expiry falls after publishing.
        ''' </summary>
        Private _PublishDate As Date
        Private _ExpireDate As Date
        Private _LastModifiedDate As Date
        ''' <summary>
        ''' Keywords are held as one string. This class does not split or normalise them.
        ''' </summary>
        Private _SearchKeyWords As String
        ''' <summary>
        ''' DirectToPDF and PdfFileName are stored separately, so the flag can be True while the
        ''' file name is still Nothing.
        ''' </summary>
        Private _DirectToPDF As Boolean
        Private _PdfFileName As String
        ''' <summary>
        ''' CustomAuthorship and Authorship are likewise independent. Setting the flag does not
        ''' clear or fill the text, and ContributorLabel is a third separate string.
        ''' </summary>
        Private _CustomAuthorship As Boolean
        Private _Authorship As String
        Private _ContributorLabel As String
        ''' <summary>
        ''' Kept as a bare Integer, with no lookup against the issues that ParseIssueXML builds.
        ''' </summary>
        Private _IssueToPublishUnder As Integer
        ''' <summary>
        ''' Stored as an Integer with no range check, so any value the setter receives is kept.
        ''' </summary>
        Private _MediaType As Integer
        Private _ActiveIssueRequired As Boolean
        ''' <summary>
        ''' Holds whatever was last set, negatives included. Only the getter clamps it.
        ''' </summary>
        Private _AverageRating As Decimal
        ''' <summary>
        ''' SEOModified is a separate flag. Setting SEOTitle, SEODescription or SEOKeywords does not
        ''' change it.
        ''' </summary>
        Private _SEOModified As Boolean
        Private _SEOTitle As String
        Private _SEODescription As String
        Private _SEOKeywords As String
        ''' <summary>
        ''' CalloutEnabled and LeadGenerationEnabled are two unrelated Booleans, both False on a new
        ''' instance.
        ''' </summary>
        Private _CalloutEnabled As Boolean
        Private _LeadGenerationEnabled As Boolean
        ''' <summary>
        ''' The two template strings are held side by side. This class does not choose between them.
        ''' </summary>
        Private _AuthorizedUserTemplate As String
        Private _UnauthorizedUserTemplate As String
        ''' <summary>
        ''' Only a flag. Setting it does not remove the object or clear any other field.
        ''' </summary>
        Private _Deleted As Boolean


#End Region
#Region " Constructors "

        ''' <summary>
        ''' Leaves every field at its type default: strings Nothing, numbers 0, Booleans False,
        ''' dates at the Date default.
        ''' </summary>
        Public Sub New()


        End Sub

#End Region
#Region " Public Properties "

        ''' <summary>
        ''' Every property in this region is a plain get and set over its field, with no validation
        ''' or side effect, except AverageRating.
        ''' </summary>
        Public Property ArticleID() As Integer
            Get
                Return _ArticleID
            End Get
            Set(ByVal Value As Integer)
                _ArticleID = Value
            End Set
        End Property

        Public Property PortalID() As Integer
            Get
                Return _PortalID
            End Get
            Set(ByVal Value As Integer)
                _PortalID = Value
            End Set
        End Property
        Public Property CreatedByUserID() As Integer
            Get
                Return _CreatedByUserID
            End Get
            Set(ByVal Value As Integer)
                _CreatedByUserID = Value
            End Set
        End Property
        Public Property CurrentOwnerUserID() As Integer
            Get
                Return _CurrentOwnerUserID
            End Get
            Set(ByVal Value As Integer)
                _CurrentOwnerUserID = Value
            End Set
        End Property
        Public Property CreatedDate() As Date
            Get
                Return _CreatedDate
            End Get
            Set(ByVal Value As Date)
                _CreatedDate = Value
            End Set
        End Property
        Public Property Title() As String
            Get
                Return _Title
            End Get
            Set(ByVal Value As String)
                _Title = Value
            End Set
        End Property
        Public Property SubTitle() As String
            Get
                Return _SubTitle
            End Get
            Set(ByVal Value As String)
                _SubTitle = Value
            End Set
        End Property
        Public Property Description() As String
            Get
                Return _Description
            End Get
            Set(ByVal Value As String)
                _Description = Value
            End Set
        End Property
        Public Property Approved() As Boolean
            Get
                Return _Approved
            End Get
            Set(ByVal Value As Boolean)
                _Approved = Value
            End Set
        End Property
        Public Property Featured() As Boolean
            Get
                Return _Featured
            End Get
            Set(ByVal Value As Boolean)
                _Featured = Value
            End Set
        End Property
        Public Property ArticleText() As String
            Get
                Return _ArticleText
            End Get
            Set(ByVal Value As String)
                _ArticleText = Value
            End Set
        End Property
        Public Property ArticleTextOptions() As String
            Get
                Return _ArticleTextOptions
            End Get
            Set(ByVal Value As String)
                _ArticleTextOptions = Value
            End Set
        End Property
        Public Property PostedArticleText() As String
            Get
                Return _PostedArticleText
            End Get
            Set(ByVal Value As String)
                _PostedArticleText = Value
            End Set
        End Property
        Public Property ImageFile() As String
            Get
                Return _ImageFile
            End Get
            Set(ByVal Value As String)
                _ImageFile = Value
            End Set
        End Property
        Public Property NumberOfViews() As Integer
            Get
                Return _NumberOfViews
            End Get
            Set(ByVal Value As Integer)
                _NumberOfViews = Value
            End Set
        End Property
        Public Property ModuleID() As Integer
            Get
                Return _ModuleID
            End Get
            Set(ByVal Value As Integer)
                _ModuleID = Value
            End Set
        End Property
        Public Property PublishedByUserID() As Integer
            Get
                Return _PublishedByUserID
            End Get
            Set(ByVal Value As Integer)
                _PublishedByUserID = Value
            End Set
        End Property
        Public Property PublishDate() As Date
            Get
                Return _PublishDate
            End Get
            Set(ByVal Value As Date)
                _PublishDate = Value
            End Set
        End Property
        Public Property ExpireDate() As Date
            Get
                Return _ExpireDate
            End Get
            Set(ByVal Value As Date)
                _ExpireDate = Value
            End Set
        End Property
        Public Property LastModifiedDate() As Date
            Get
                Return _LastModifiedDate
            End Get
            Set(ByVal Value As Date)
                _LastModifiedDate = Value
            End Set
        End Property
        Public Property SearchKeyWords() As String
            Get
                Return _SearchKeyWords
            End Get
            Set(ByVal Value As String)
                _SearchKeyWords = Value
            End Set
        End Property
        Public Property DirectToPDF() As Boolean
            Get
                Return _DirectToPDF
            End Get
            Set(ByVal Value As Boolean)
                _DirectToPDF = Value
            End Set
        End Property
        Public Property PdfFileName() As String
            Get
                Return _PdfFileName
            End Get
            Set(ByVal Value As String)
                _PdfFileName = Value
            End Set
        End Property
        Public Property CustomAuthorship() As Boolean
            Get
                Return _CustomAuthorship
            End Get
            Set(ByVal Value As Boolean)
                _CustomAuthorship = Value
            End Set
        End Property
        Public Property Authorship() As String
            Get
                Return _Authorship
            End Get
            Set(ByVal Value As String)
                _Authorship = Value
            End Set
        End Property
        Public Property ContributorLabel() As String
            Get
                Return _ContributorLabel
            End Get
            Set(ByVal Value As String)
                _ContributorLabel = Value
            End Set
        End Property
        Public Property IssueToPublishUnder() As Integer
            Get
                Return _IssueToPublishUnder
            End Get
            Set(ByVal Value As Integer)
                _IssueToPublishUnder = Value
            End Set
        End Property
        Public Property MediaType() As Integer
            Get
                Return _MediaType
            End Get
            Set(ByVal Value As Integer)
                _MediaType = Value
            End Set
        End Property
        Public Property ActiveIssueRequired() As Boolean
            Get
                Return _ActiveIssueRequired
            End Get
            Set(ByVal Value As Boolean)
                _ActiveIssueRequired = Value
            End Set
        End Property
        ''' <summary>
        ''' Negative stored ratings read back as 0. For example, a stored -1 returns 0 and a stored
        ''' 3.5 returns 3.5.
        ''' </summary>
        Public Property AverageRating() As Decimal
            Get
                ' The literal 0.0 is a Double, so the Decimal is widened for the comparison. A
                ' stored 0 passes the test and comes back unchanged from this branch.
                If _AverageRating >= 0.0 Then
                    Return _AverageRating
                Else
                    ' The Integer 0 widens to Decimal on return. A stored -0.5 therefore reads as
                    ' 0 while the field still holds -0.5.
                    Return 0
                End If
            End Get
            Set(ByVal Value As Decimal)
                ' The raw value is stored, negatives included, and is only clamped when read.
                _AverageRating = Value
            End Set
        End Property
        Public Property SEOModified() As Boolean
            Get
                Return _SEOModified
            End Get
            Set(ByVal Value As Boolean)
                _SEOModified = Value
            End Set
        End Property
        Public Property SEOTitle() As String
            Get
                Return _SEOTitle
            End Get
            Set(ByVal Value As String)
                _SEOTitle = Value
            End Set
        End Property
        Public Property SEODescription() As String
            Get
                Return _SEODescription
            End Get
            Set(ByVal Value As String)
                _SEODescription = Value
            End Set
        End Property
        Public Property SEOKeywords() As String
            Get
                Return _SEOKeywords
            End Get
            Set(ByVal Value As String)
                _SEOKeywords = Value
            End Set
        End Property
        Public Property CalloutEnabled() As Boolean
            Get
                Return _CalloutEnabled
            End Get
            Set(ByVal Value As Boolean)
                _CalloutEnabled = Value
            End Set
        End Property
        Public Property LeadGenerationEnabled() As Boolean
            Get
                Return _LeadGenerationEnabled
            End Get
            Set(ByVal Value As Boolean)
                _LeadGenerationEnabled = Value
            End Set
        End Property
        Public Property AuthorizedUserTemplate() As String
            Get
                Return _AuthorizedUserTemplate
            End Get
            Set(ByVal Value As String)
                _AuthorizedUserTemplate = Value
            End Set
        End Property
        Public Property UnauthorizedUserTemplate() As String
            Get
                Return _UnauthorizedUserTemplate
            End Get
            Set(ByVal Value As String)
                _UnauthorizedUserTemplate = Value
            End Set
        End Property
        Public Property Deleted() As Boolean
            Get
                Return _Deleted
            End Get
            Set(ByVal Value As Boolean)
                _Deleted = Value
            End Set
        End Property

#End Region
#Region "Methods"

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' This function allows us to take an XML string containing raw Authors
        ''' and return with a List of InfoAuthor Objects
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Private Shared Function ParseAuthorsXML(ByVal strXMLAuthors As String) As List(Of InfoAuthor)
            ' Same pattern as every parser below: wrap, load, read each child's attributes, and
            ' log instead of throwing.
            Dim results As New List(Of InfoAuthor)
            ' Assigned inside the Try from the wrapper's ChildNodes. These include every child
            ' node, not only elements, so an XML comment between two author elements also reaches
            ' the loop as a node. Whitespace between elements is dropped, because
            ' PreserveWhitespace is False by default.
            Dim xmlNodeLst As XmlNodeList
            ' A fresh XmlDocument on each call means calls share no parser state. The document is
            ' discarded once the list has been built.
            Dim XMLDOC As New XmlDocument
            ' With no resolver, the document does not fetch external DTDs or entities named in the
            ' fragment.
            XMLDOC.XmlResolver = Nothing
            ' results is created before the Try and returned after it. Any exception while loading
            ' or reading therefore leaves the list holding only the entries completed so far.
            Try
                ' The fragment can hold several sibling elements, which is not a well-formed
                ' document on its own. Wrapping it in the shared root makes it parse. A Nothing or
                ' empty fragment adds no children, so the list comes back empty.
                XMLDOC.LoadXml(Common.xmlRootOpeningTag + strXMLAuthors + Common.xmlRootClosingTag)
                ' Common.xmlRootTagName must name the same element that xmlRootOpeningTag opens.
                ' Otherwise SelectSingleNode gives Nothing, the next access throws, and the catch
                ' returns an empty list.
                xmlNodeLst = XMLDOC.SelectSingleNode(Common.xmlRootTagName).ChildNodes
                ' One InfoAuthor is built per child node, in document order. Duplicates are kept
                ' as separate entries.
                For Each objNode As XmlNode In xmlNodeLst
                    ' A new object for each node keeps the entries independent, so editing one
                    ' author in the returned list does not affect another.
                    Dim objInfo As New DAL.InfoAuthor
                    ' XML names are case-sensitive, so each attribute name passed to the helpers
                    ' must match the fragment's spelling exactly.
                    objInfo.AuthorID = Common.GetXMLAttributeSafeInteger(objNode, "AuthorID")
                    objInfo.Deleted = Common.GetXMLAttributeSafeBoolean(objNode, "Deleted")
                    objInfo.FirstName = Common.GetXMLAttributeSafeString(objNode, "FirstName")
                    objInfo.Image = Common.GetXMLAttributeSafeString(objNode, "Image")
                    objInfo.Label = Common.GetXMLAttributeSafeString(objNode, "Label")
                    objInfo.LastName = Common.GetXMLAttributeSafeString(objNode, "LastName")
                    objInfo.PortalID = Common.GetXMLAttributeSafeInteger(objNode, "PortalID")
                    ' Type is read as an Integer and copied as is. No mapping to named values
                    ' happens here.
                    objInfo.Type = Common.GetXMLAttributeSafeInteger(objNode, "Type")
                    ' Entries are appended as they are read. A fragment with three author elements
                    ' yields a list whose index 2 is the third element.
                    results.Add(objInfo)
                Next
            Catch ex As Exception
                ' The exception is logged and swallowed. A caller always gets a list and cannot
                ' tell a failed load from an empty fragment by the result alone.
                Common.RecordException(ex)
            End Try
            ' The returned list is not Nothing on any path, because it is created before the Try.
            Return results
        End Function ' ParseAuthorsXML

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' This function allows us to take an XML string containing raw Categories
        ''' and return with a List of InfoCategory Objects
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Private Shared Function ParseCategoriesXML(ByVal strXMLCategories As String) As List(Of InfoCategory)
            ' Follows the ParseAuthorsXML pattern. Only ID, name and portal are read for each
            ' category.
            Dim results As New List(Of InfoCategory)
            Dim xmlNodeLst As XmlNodeList
            Dim XMLDOC As New XmlDocument
            XMLDOC.XmlResolver = Nothing
            ' Wrapping in the shared root lets several sibling category elements load as one
            ' document.
            Try
                ' A fragment that starts with its own XML declaration fails here. A declaration
                ' may only open a document, and the wrapper's opening tag now comes first, so
                ' LoadXml throws and the list comes back empty.
                XMLDOC.LoadXml(Common.xmlRootOpeningTag + strXMLCategories + Common.xmlRootClosingTag)
                ' The root name is evaluated as an XPath from the document node. It therefore
                ' selects the wrapper element itself, whose children are the category elements.
                xmlNodeLst = XMLDOC.SelectSingleNode(Common.xmlRootTagName).ChildNodes
                For Each objNode As XmlNode In xmlNodeLst
                    Dim objInfo As New DAL.InfoCategory
                    ' CategoryID and PortalID go through the integer helper and CategoryName
                    ' through the string helper. Any other attributes on a category element are
                    ' ignored.
                    objInfo.CategoryID = Common.GetXMLAttributeSafeInteger(objNode, "CategoryID")
                    objInfo.CategoryName = Common.GetXMLAttributeSafeString(objNode, "CategoryName")
                    objInfo.PortalID = Common.GetXMLAttributeSafeInteger(objNode, "PortalID")
                    results.Add(objInfo)
                Next
            Catch ex As Exception
                Common.RecordException(ex)
            End Try
            Return results
        End Function ' ParseCategoriesXML


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' This function allows us to take an XML string containing raw Issues
        ''' and return with a List of InfoIssue Objects
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Private Shared Function ParseIssueXML(ByVal strXMLIssues As String) As List(Of InfoIssue)
            ' Follows the ParseAuthorsXML pattern for issues.
            Dim results As New List(Of InfoIssue)
            Dim xmlNodeLst As XmlNodeList
            Dim XMLDOC As New XmlDocument
            XMLDOC.XmlResolver = Nothing
            Try
                ' Any malformed fragment, such as an attribute value without quotes, makes LoadXml
                ' throw. The catch then logs it and returns an empty list before any issue is
                ' read.
                XMLDOC.LoadXml(Common.xmlRootOpeningTag + strXMLIssues + Common.xmlRootClosingTag)
                xmlNodeLst = XMLDOC.SelectSingleNode(Common.xmlRootTagName).ChildNodes
                For Each objNode As XmlNode In xmlNodeLst
                    Dim objInfo As New DAL.InfoIssue
                    ' Approved goes through the Boolean helper, unlike the plain CBool in
                    ' ParseImagesXML, so that helper's rules decide how the text converts.
                    objInfo.Approved = Common.GetXMLAttributeSafeBoolean(objNode, "Approved")
                    objInfo.CreatedByUserID = Common.GetXMLAttributeSafeInteger(objNode, "CreatedByUserID")
                    objInfo.CurrentOwnerUserID = Common.GetXMLAttributeSafeInteger(objNode, "CurrentOwnerUserID")
                    objInfo.Deleted = Common.GetXMLAttributeSafeBoolean(objNode, "Deleted")
                    objInfo.Description = Common.GetXMLAttributeSafeString(objNode, "Description")
                    ' FullSizeImage and ThumbnailImage are separate attributes. Neither is derived
                    ' from the other when one is missing.
                    objInfo.FullSizeImage = Common.GetXMLAttributeSafeString(objNode, "FullSizeImage")
                    ' Each issue's IsCurrentIssue is read on its own. The parser does not check
                    ' how many issues in the list have it set.
                    objInfo.IsCurrentIssue = Common.GetXMLAttributeSafeBoolean(objNode, "IsCurrentIssue")
                    ' IssueDate goes through the date helper, so its parsing rules decide how
                    ' unusual date text is handled.
                    objInfo.IssueDate = Common.GetXMLAttributeSafeDateTime(objNode, "IssueDate")
                    ' Each assignment reads its own attribute, so the order of these lines has no
                    ' effect on the values produced.
                    objInfo.IssueID = Common.GetXMLAttributeSafeInteger(objNode, "IssueID")
                    objInfo.IssueName = Common.GetXMLAttributeSafeString(objNode, "IssueName")
                    objInfo.ThumbnailImage = Common.GetXMLAttributeSafeString(objNode, "ThumbnailImage")
                    ' PortalID is copied from the node and is not compared with any caller's
                    ' portal.
                    objInfo.PortalID = Common.GetXMLAttributeSafeInteger(objNode, "PortalID")
                    results.Add(objInfo)
                Next
            Catch ex As Exception
                Common.RecordException(ex)
            End Try
            Return results
        End Function ' ParseIssueXML

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' This function allows us to take an XML string containing raw Related Articles
        ''' and return with a List of InfoArticle Objects
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Private Shared Function ParseRelatedArticlesXML(ByVal strXMLRelatedArticle As String) As List(Of InfoArticle)
            ' Follows the ParseAuthorsXML pattern. Each child becomes a full InfoArticle, so every
            ' attribute name below must match the name used when the fragment was written.
            Dim results As New List(Of InfoArticle)
            Dim xmlNodeLst As XmlNodeList
            Dim XMLDOC As New XmlDocument
            XMLDOC.XmlResolver = Nothing
            Try
                XMLDOC.LoadXml(Common.xmlRootOpeningTag + strXMLRelatedArticle + Common.xmlRootClosingTag)
                xmlNodeLst = XMLDOC.SelectSingleNode(Common.xmlRootTagName).ChildNodes
                For Each objNode As XmlNode In xmlNodeLst
                    ' Each node builds a new InfoArticle, the separate class these lists hold, not
                    ' an InfoArticleDetails like this one.
                    Dim objInfo As New DAL.InfoArticle
                    ' The assignments run in alphabetical order of attribute name, except for the
                    ' two non-HTML fields. Keeping that order makes a missing or doubled attribute
                    ' easy to spot when a field is added.
                    objInfo.ActiveIssueRequired = Common.GetXMLAttributeSafeBoolean(objNode, "ActiveIssueRequired")
                    objInfo.Approved = Common.GetXMLAttributeSafeBoolean(objNode, "Approved")
                    ' Each related article gets the ArticleID written on its own node.
                    objInfo.ArticleID = Common.GetXMLAttributeSafeInteger(objNode, "ArticleID")
                    ' ArticleText arrives as an attribute value, so any markup in it must be
                    ' escaped in the fragment. An unescaped less-than sign makes LoadXml fail for
                    ' the whole list.
                    objInfo.ArticleText = Common.GetXMLAttributeSafeString(objNode, "ArticleText")
                    ' NonHtmlContent and NonHtmlContentOption are read into InfoArticle properties
                    ' that have no like-named field in this class.
                    objInfo.NonHtmlContent = Common.GetXMLAttributeSafeString(objNode, "NonHtmlContent")
                    objInfo.NonHtmlContentOption = Common.GetXMLAttributeSafeString(objNode, "NonHtmlContentOption")
                    objInfo.AuthorizedUserTemplate = Common.GetXMLAttributeSafeString(objNode, "AuthorizedUserTemplate")
                    objInfo.Authorship = Common.GetXMLAttributeSafeString(objNode, "Authorship")
                    ' The value is assigned to InfoArticle's AverageRating, not this class's, so
                    ' the clamp in this class's getter does not apply here.
                    objInfo.AverageRating = Common.GetXMLAttributeSafeDecimal(objNode, "AverageRating")
                    objInfo.CalloutEnabled = Common.GetXMLAttributeSafeBoolean(objNode, "CalloutEnabled")
                    objInfo.ContributorLabel = Common.GetXMLAttributeSafeString(objNode, "ContributorLabel")
                    objInfo.CreatedByUserID = Common.GetXMLAttributeSafeInteger(objNode, "CreatedByUserID")
                    ' CreatedDate, ExpireDate, LastModifiedDate and PublishDate all use the same
                    ' date helper, so a change there alters all four.
                    objInfo.CreatedDate = Common.GetXMLAttributeSafeDateTime(objNode, "CreatedDate")
                    objInfo.CurrentOwnerUserID = Common.GetXMLAttributeSafeInteger(objNode, "CurrentOwnerUserID")
                    objInfo.CustomAuthorship = Common.GetXMLAttributeSafeBoolean(objNode, "CustomAuthorship")
                    objInfo.Deleted = Common.GetXMLAttributeSafeBoolean(objNode, "Deleted")
                    objInfo.Description = Common.GetXMLAttributeSafeString(objNode, "Description")
                    objInfo.DirectToPDF = Common.GetXMLAttributeSafeBoolean(objNode, "DirectToPDF")
                    objInfo.ExpireDate = Common.GetXMLAttributeSafeDateTime(objNode, "ExpireDate")
                    objInfo.Featured = Common.GetXMLAttributeSafeBoolean(objNode, "Featured")
                    objInfo.ImageFile = Common.GetXMLAttributeSafeString(objNode, "ImageFile")
                    ' IssueToPublishUnder is read as an Integer and is not checked against the
                    ' issues produced by ParseIssueXML.
                    objInfo.IssueToPublishUnder = Common.GetXMLAttributeSafeInteger(objNode, "IssueToPublishUnder")
                    objInfo.LastModifiedDate = Common.GetXMLAttributeSafeDateTime(objNode, "LastModifiedDate")
                    objInfo.LeadGenerationEnabled = Common.GetXMLAttributeSafeBoolean(objNode, "LeadGenerationEnabled")
                    objInfo.MediaType = Common.GetXMLAttributeSafeInteger(objNode, "MediaType")
                    objInfo.ModuleID = Common.GetXMLAttributeSafeInteger(objNode, "ModuleID")
                    ' NumberOfViews is the count written in the fragment. The list does not update
                    ' if views change later.
                    objInfo.NumberOfViews = Common.GetXMLAttributeSafeInteger(objNode, "NumberOfViews")
                    objInfo.PdfFileName = Common.GetXMLAttributeSafeString(objNode, "PdfFileName")
                    objInfo.PortalID = Common.GetXMLAttributeSafeInteger(objNode, "PortalID")
                    objInfo.PostedArticleText = Common.GetXMLAttributeSafeString(objNode, "PostedArticleText")
                    objInfo.PublishDate = Common.GetXMLAttributeSafeDateTime(objNode, "PublishDate")
                    objInfo.PublishedByUserID = Common.GetXMLAttributeSafeInteger(objNode, "PublishedByUserID")
                    objInfo.SearchKeyWords = Common.GetXMLAttributeSafeString(objNode, "SearchKeyWords")
                    objInfo.SEODescription = Common.GetXMLAttributeSafeString(objNode, "SEODescription")
                    objInfo.SEOKeywords = Common.GetXMLAttributeSafeString(objNode, "SEOKeywords")
                    objInfo.SEOModified = Common.GetXMLAttributeSafeBoolean(objNode, "SEOModified")
                    objInfo.SEOTitle = Common.GetXMLAttributeSafeString(objNode, "SEOTitle")
                    objInfo.SubTitle = Common.GetXMLAttributeSafeString(objNode, "SubTitle")
                    objInfo.Title = Common.GetXMLAttributeSafeString(objNode, "Title")
                    objInfo.UnauthorizedUserTemplate = Common.GetXMLAttributeSafeString(objNode, "UnauthorizedUserTemplate")
                    ' An article is added only after all forty assignments above succeed. An
                    ' exception part way through a node drops that node entirely, rather than
                    ' adding a half-filled article.
                    results.Add(objInfo)
                Next
            Catch ex As Exception
                Common.RecordException(ex)
            End Try
            Return results
        End Function ' ParseRelatedArticlesXML

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' This function allows us to take an XML string containing raw Roles
        ''' and return with a List of InfoArticleRoles Objects
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Private Shared Function ParseRolesXML(ByVal strXMLroles As String) As List(Of InfoArticleRoles)
            ' Follows the ParseAuthorsXML pattern for the roles linked to an article.
            Dim results As New List(Of InfoArticleRoles)
            Dim xmlNodeLst As XmlNodeList
            Dim XMLDOC As New XmlDocument
            XMLDOC.XmlResolver = Nothing
            Try
                XMLDOC.LoadXml(Common.xmlRootOpeningTag + strXMLroles + Common.xmlRootClosingTag)
                xmlNodeLst = XMLDOC.SelectSingleNode(Common.xmlRootTagName).ChildNodes
                For Each objNode As XmlNode In xmlNodeLst
                    ' Each InfoArticleRoles gets three Integers and one string from its node, with
                    ' no lookup against other data.
                    Dim objInfo As New DAL.InfoArticleRoles
                    objInfo.ArticleID = Common.GetXMLAttributeSafeInteger(objNode, "ArticleID")
                    ' ID is read from its own attribute and is not derived from ArticleID or
                    ' RoleID.
                    objInfo.ID = Common.GetXMLAttributeSafeInteger(objNode, "ID")
                    objInfo.RoleID = Common.GetXMLAttributeSafeInteger(objNode, "RoleID")
                    ' RoleName is copied as text and not looked up from RoleID, so the two
                    ' disagree whenever the fragment has them out of step.
                    objInfo.RoleName = Common.GetXMLAttributeSafeString(objNode, "RoleName")
                    results.Add(objInfo)
                Next
            Catch ex As Exception
                Common.RecordException(ex)
            End Try
            Return results
        End Function ' ParseRolesXML

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' This function allows us to take an XML string containing raw Tags
        ''' and return with a List of InfoTag Objects
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Private Shared Function ParseTagsXML(ByVal strXMLtags As String) As List(Of InfoTag)
            ' Follows the ParseAuthorsXML pattern for tags.
            Dim results As New List(Of InfoTag)
            Dim xmlNodeLst As XmlNodeList
            Dim XMLDOC As New XmlDocument
            XMLDOC.XmlResolver = Nothing
            Try
                XMLDOC.LoadXml(Common.xmlRootOpeningTag + strXMLtags + Common.xmlRootClosingTag)
                xmlNodeLst = XMLDOC.SelectSingleNode(Common.xmlRootTagName).ChildNodes
                For Each objNode As XmlNode In xmlNodeLst
                    Dim objInfo As New DAL.InfoTag
                    ' Name is read without trimming or case change, so "News" and "news" stay as
                    ' two separate entries.
                    objInfo.Name = Common.GetXMLAttributeSafeString(objNode, "Name")
                    objInfo.PortalID = Common.GetXMLAttributeSafeInteger(objNode, "PortalID")
                    objInfo.TagID = Common.GetXMLAttributeSafeInteger(objNode, "TagID")
                    ' Type is an Integer copied as is, with no mapping here.
                    objInfo.Type = Common.GetXMLAttributeSafeInteger(objNode, "Type")
                    results.Add(objInfo)
                Next
            Catch ex As Exception
                Common.RecordException(ex)
            End Try
            Return results
        End Function ' ParseTagsXML

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' This function allows us to take an XML string containing raw ArticleFiles
        ''' and return with a List of InfoArticleFile Objects
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Private Shared Function ParseArticleFilesXML(ByVal strXMLfiles As String) As List(Of InfoArticleFile)
            ' Follows the ParseAuthorsXML pattern for the files attached to an article.
            Dim results As New List(Of InfoArticleFile)
            Dim xmlNodeLst As XmlNodeList
            Dim XMLDOC As New XmlDocument
            XMLDOC.XmlResolver = Nothing
            Try
                XMLDOC.LoadXml(Common.xmlRootOpeningTag + strXMLfiles + Common.xmlRootClosingTag)
                xmlNodeLst = XMLDOC.SelectSingleNode(Common.xmlRootTagName).ChildNodes
                For Each objNode As XmlNode In xmlNodeLst
                    Dim objInfo As New DAL.InfoArticleFile
                    ' ArticleID comes from each file node. The parser does not check that every
                    ' file names the same article.
                    objInfo.ArticleID = Common.GetXMLAttributeSafeInteger(objNode, "ArticleID")
                    objInfo.ContentTitle = Common.GetXMLAttributeSafeString(objNode, "ContentTitle")
                    ' ContentType is read as an Integer, while ContentTitle beside it is text.
                    objInfo.ContentType = Common.GetXMLAttributeSafeInteger(objNode, "ContentType")
                    ' DNNFileID is a String on InfoArticleFile, so it is read with the string
                    ' helper and not converted to a number.
                    objInfo.DNNFileID = Common.GetXMLAttributeSafeString(objNode, "DNNFileID")
                    ' FileID and DNNFileID are separate attributes, and neither is filled from the
                    ' other.
                    objInfo.FileID = Common.GetXMLAttributeSafeInteger(objNode, "FileID")
                    objInfo.Filename = Common.GetXMLAttributeSafeString(objNode, "Filename")
                    objInfo.FullFilename = Common.GetXMLAttributeSafeString(objNode, "FullFilename")
                    ' Path, Filename and FullFilename are read separately. FullFilename is not
                    ' built from the other two here.
                    objInfo.Path = Common.GetXMLAttributeSafeString(objNode, "Path")
                    results.Add(objInfo)
                Next
            Catch ex As Exception
                Common.RecordException(ex)
            End Try
            Return results
        End Function ' ParseArticleFilesXML

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' This function allows us to take an XML string containing raw Images
        ''' and return with a List of InfoImages Objects
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Private Shared Function ParseImagesXML(ByVal strXMLimages As String) As List(Of InfoImages)
            ' Follows the ParseAuthorsXML pattern for images, except for the two casts below.
            Dim results As New List(Of InfoImages)
            Dim xmlNodeLst As XmlNodeList
            Dim XMLDOC As New XmlDocument
            XMLDOC.XmlResolver = Nothing
            Try
                XMLDOC.LoadXml(Common.xmlRootOpeningTag + strXMLimages + Common.xmlRootClosingTag)
                xmlNodeLst = XMLDOC.SelectSingleNode(Common.xmlRootTagName).ChildNodes
                For Each objNode As XmlNode In xmlNodeLst
                    Dim objInfo As New DAL.InfoImages
                    objInfo.ArticleID = Common.GetXMLAttributeSafeInteger(objNode, "ArticleID")
                    objInfo.Caption = Common.GetXMLAttributeSafeString(objNode, "Caption")
                    objInfo.Filename = Common.GetXMLAttributeSafeString(objNode, "Filename")
                    objInfo.FullFilename = Common.GetXMLAttributeSafeString(objNode, "FullFilename")
                    ' ImageID uses the integer helper, unlike OrderIndex below, which uses a
                    ' direct cast.
                    objInfo.ImageID = Common.GetXMLAttributeSafeInteger(objNode, "ImageID")
                    ' Unlike the other fields, this is a plain CBool on the attribute text. Text
                    ' that cannot convert throws, and the catch then returns only the images read
                    ' before this node.
                    objInfo.IsDefaultImage = CBool(Common.GetXMLAttributeSafeString(objNode, "IsDefaultImage"))
                    ' Plain CInt on the attribute text. Non-numeric text throws and ends the loop
                    ' the same way as IsDefaultImage above.
                    objInfo.OrderIndex = CInt(Common.GetXMLAttributeSafeString(objNode, "OrderIndex"))
                    ' Both casts above have succeeded by this point. For example, OrderIndex text
                    ' "2.5" became 2 and "3.5" became 4, because CInt rounds halves to the even
                    ' number.
                    objInfo.Path = Common.GetXMLAttributeSafeString(objNode, "Path")
                    ' An image joins the list only after both casts succeed. A node with
                    ' OrderIndex "first" is left out, and so is every node after it.
                    results.Add(objInfo)
                Next
            Catch ex As Exception
                Common.RecordException(ex)
            End Try
            Return results
        End Function ' ParseImagesXML

#End Region

    End Class

    ''' <summary>
    ''' One file attached to an article, as filled by ParseArticleFilesXML. DNNFileID is held as
    ''' text, while FileID is an Integer.
    ''' </summary>
    Public Class InfoArticleFile

        ''' <summary>
        ''' Filled through the integer helper in ParseArticleFilesXML.
        ''' </summary>
        Private _FileID As Integer
        Private _ArticleID As Integer
        Private _ContentTitle As String
        Private _ContentType As Integer
        Private _Path As String
        Private _Filename As String
        Private _FullFilename As String
        ''' <summary>
        ''' Stored as text, not a number. Sorting by it compares characters, so "12" comes before
        ''' "9".
        ''' </summary>
        Private _DNNFileID As String
        ''' <summary>
        ''' Each of the eight properties in this class is a plain get and set with no validation.
        ''' </summary>
        Public Property FileID() As Integer
            Get
                Return _FileID
            End Get
            Set(ByVal value As Integer)
                _FileID = value
            End Set
        End Property
        Public Property ArticleID() As Integer
            Get
                Return _ArticleID
            End Get
            Set(ByVal value As Integer)
                _ArticleID = value
            End Set
        End Property
        Public Property ContentTitle() As String
            Get
                Return _ContentTitle
            End Get
            Set(ByVal value As String)
                _ContentTitle = value
            End Set
        End Property
        Public Property ContentType() As Integer
            Get
                Return _ContentType
            End Get
            Set(ByVal value As Integer)
                _ContentType = value
            End Set
        End Property
        Public Property Path() As String
            Get
                Return _Path
            End Get
            Set(ByVal value As String)
                _Path = value
            End Set
        End Property
        Public Property Filename() As String
            Get
                Return _Filename
            End Get
            Set(ByVal value As String)
                _Filename = value
            End Set
        End Property
        Public Property FullFilename() As String
            Get
                Return _FullFilename
            End Get
            Set(ByVal value As String)
                _FullFilename = value
            End Set
        End Property
        ''' <summary>
        ''' Any text is accepted, including values that are not digits, because nothing converts it.
        ''' </summary>
        Public Property DNNFileID() As String
            Get
                Return _DNNFileID
            End Get
            Set(ByVal value As String)
                _DNNFileID = value
            End Set
        End Property
    End Class

End Namespace
