' Holds one issue's row as a serializable object: identity and portal, name and date, approval and
' deletion flags, images, ownership, cover story, keywords, locale and display order, plus the tab
' IDs and templates used to show it. It derives from InfoObjectBase and overrides HomepageTabID,
' HeaderTemplate, ListTemplate, DetailTabID, DetailTemplate and SeUrlTitle with stored fields,
' because the base versions return fixed values and drop whatever is set. IID and IText give list
' code an ID string and a display text without knowing the concrete type. The Serializable mark is
' what lets IssueList keep a List(Of InfoIssue) in ViewState.
Imports System
Imports System.Web

Imports DotNetNuke
Imports DotNetNuke.Common.Utilities

Namespace DAL
''' <summary>
''' Serialization covers every field below, so a field added here must itself be of a serializable
''' type or storing issues in ViewState fails.
''' </summary>
<Serializable()> _
    Public Class InfoIssue
        Inherits InfoObjectBase

        ''' <summary>
        ''' Integer fields without an initializer start at 0, strings at Nothing and the DateTime at
        ''' its minimum value; only the module ID, URL title, sibling ID and display order fields
        ''' below are given other starting values.
        ''' </summary>
        Private _IssueID As Integer
        Private _PortalID As Integer
        Private _IssueName As String
        Private _IssueDate As DateTime
        Private _Approved As Boolean
        Private _Description As String
        Private _ThumbnailImage As String
        Private _FullSizeImage As String
        Private _IsCurrentIssue As Boolean
        Private _CreatedByUserID As Integer
        Private _CurrentOwnerUserID As Integer
        Private _Deleted As Boolean
        Private _CoverStoryArticleID As Integer
        Private _Keywords As String
        Private _HomepageTabID As Integer
        Private _HeaderTemplate As String
        Private _ListTemplate As String
        Private _DetailTabID As Integer
        Private _DetailTemplate As String
        Private _NumberOfArticles As Integer
        ''' <summary>
        ''' Starts at -1 instead of the 0 an unset Integer would hold.
        ''' </summary>
        Private _RalroRioModuleID As Integer = -1
        ''' <summary>
        ''' Empty rather than Nothing, so SeUrlTitle returns an empty string until a title is set.
        ''' </summary>
        Private _URLTitle As String = ""
        Private _Locale As String
        ''' <summary>
        ''' Starts at -1, the same default InfoTag uses for its SiblingID.
        ''' </summary>
        Private _SiblingID As Integer = -1
        ''' <summary>
        ''' A fresh issue sorts at position 1, not 0.
        ''' </summary>
        Private _DisplayOrder As Integer = 1

#Region "Properties"

        Public Property IssueID() As Integer
            Get
                Return _IssueID
            End Get
            Set(value As Integer)
                _IssueID = value
            End Set
        End Property

        Public Property PortalID() As Integer
            Get
                Return _PortalID
            End Get
            Set(value As Integer)
                _PortalID = value
            End Set
        End Property
        Public Property IssueName() As String
            Get
                Return _IssueName
            End Get
            Set(value As String)
                _IssueName = value
            End Set
        End Property
        Public Property IssueDate() As DateTime
            Get
                Return _IssueDate
            End Get
            Set(value As DateTime)
                _IssueDate = value
            End Set
        End Property
        Public Property Approved() As Boolean
            Get
                Return _Approved
            End Get
            Set(value As Boolean)
                _Approved = value
            End Set
        End Property
        Public Property Description() As String
            Get
                Return _Description
            End Get
            Set(value As String)
                _Description = value
            End Set
        End Property
        Public Property ThumbnailImage() As String
            Get
                Return _ThumbnailImage
            End Get
            Set(value As String)
                _ThumbnailImage = value
            End Set
        End Property
        Public Property FullSizeImage() As String
            Get
                Return _FullSizeImage
            End Get
            Set(value As String)
                _FullSizeImage = value
            End Set
        End Property
        Public Property IsCurrentIssue() As Boolean
            Get
                Return _IsCurrentIssue
            End Get
            Set(value As Boolean)
                _IsCurrentIssue = value
            End Set
        End Property
        Public Property CreatedByUserID() As Integer
            Get
                Return _CreatedByUserID
            End Get
            Set(value As Integer)
                _CreatedByUserID = value
            End Set
        End Property
        Public Property CurrentOwnerUserID() As Integer
            Get
                Return _CurrentOwnerUserID
            End Get
            Set(value As Integer)
                _CurrentOwnerUserID = value
            End Set
        End Property
        Public Property Deleted() As Boolean
            Get
                Return _Deleted
            End Get
            Set(value As Boolean)
                _Deleted = value
            End Set
        End Property

        Public Property CoverStoryArticleID() As Integer
            Get
                Return _CoverStoryArticleID
            End Get
            Set(value As Integer)
                _CoverStoryArticleID = value
            End Set
        End Property

        Public Property Keywords() As String
            Get
                Return _Keywords
            End Get
            Set(value As String)
                _Keywords = value
            End Set
        End Property

        Public Property Locale() As String
            Get
                Return _Locale
            End Get
            Set(value As String)
                _Locale = value
            End Set
        End Property

        Public Property SiblingID() As Integer
            Get
                Return _SiblingID
            End Get
            Set(value As Integer)
                _SiblingID = value
            End Set
        End Property

        Public Property DisplayOrder() As Integer
            Get
                Return _DisplayOrder
            End Get
            Set(value As Integer)
                _DisplayOrder = value
            End Set
        End Property

        ''' <summary>
        ''' The base getter always returns -1 and ignores its setter; this override with a backing
        ''' field makes the tab ID stored and read back, and the template and detail-tab overrides
        ''' below follow the same pattern.
        ''' </summary>
        Public Overrides Property HomepageTabID() As Integer
            Get
                Return _HomepageTabID
            End Get
            Set(value As Integer)
                _HomepageTabID = value
            End Set
        End Property

        Public Overrides Property HeaderTemplate() As String
            Get
                Return _HeaderTemplate
            End Get
            Set(value As String)
                _HeaderTemplate = value
            End Set
        End Property

        Public Overrides Property ListTemplate() As String
            Get
                Return _ListTemplate
            End Get
            Set(value As String)
                _ListTemplate = value
            End Set
        End Property

        Public Overrides Property DetailTabID() As Integer
            Get
                Return _DetailTabID
            End Get
            Set(value As Integer)
                _DetailTabID = value
            End Set
        End Property

        Public Overrides Property DetailTemplate() As String
            Get
                Return _DetailTemplate
            End Get
            Set(value As String)
                _DetailTemplate = value
            End Set
        End Property

        ''' <summary>
        ''' Excluded from export by the NotExportable attribute, as are SeUrlTitle, IID and IText.
        ''' </summary>
        <NotExportable()> _
        Public Property NumberOfArticles() As Integer
            Get
                Return _NumberOfArticles
            End Get
            Set(value As Integer)
                _NumberOfArticles = value
            End Set
        End Property

        Public Property RalroRioModuleID() As Integer
            Get
                Return _RalroRioModuleID
            End Get
            Set(value As Integer)
                _RalroRioModuleID = value
            End Set
        End Property

        ''' <summary>
        ''' Reads and writes _URLTitle; without this override the base getter would return its fixed
        ''' message string and discard any value set.
        ''' </summary>
        <NotExportable()> _
        Public Overrides Property SeUrlTitle() As String
            Get
                Return _URLTitle
            End Get
            Set(value As String)
                _URLTitle = value
            End Set
        End Property

#End Region

#Region "IItemable Interface implementation"

        ''' <summary>
        ''' Returns the issue ID as text, e.g. IssueID 42 gives "42"; an issue whose ID was never
        ''' set gives "0".
        ''' </summary>
        <NotExportable()> _
        Public Overrides ReadOnly Property IID() As String
            Get
                Return _IssueID.ToString()
            End Get
        End Property
        ''' <summary>
        ''' Returns the issue name unchanged, so it is Nothing until IssueName is set.
        ''' </summary>
        <NotExportable()> _
        Public Overrides ReadOnly Property IText() As String
            Get
                Return _IssueName
            End Get
        End Property

#End Region

    End Class

End Namespace
