' Holds the filter settings and content list shared by listing controls, as plain properties that
' a derived control or page sets before binding. Fields start at DNN's Null values, which mark
' them as unset, except the approved and featured flags. StartDate fills itself with the adjusted
' current time on first read. IsMultiPage is a per-row helper for data-bound templates.
Imports Pelviza.DNN.Modules.ModuleWorkflows.Business
Imports Pelviza.DNN.UI
Imports Pelviza.DNN.Services
Imports DotNetNuke.Common.Utilities

Namespace UI.Controls
    Public Class ContentListingBase
        Inherits WorkflowUserControlBase

#Region " Member vars for storing parameters "

        ''' <summary>
        ''' Nothing until a caller assigns a list; the property hands out that same instance, not a
        ''' copy.
        ''' </summary>
        Private _ContentList As List(Of ContentInfo) = Nothing

        Private _lastCreatedDate As Date = Null.NullDate
        Private _authorID As Integer = Null.NullInteger
        ''' <summary>
        ''' Nothing until assigned; the setter keeps the caller's array, so later edits to it show
        ''' through.
        ''' </summary>
        Private _categoryID() As Integer = Nothing
        Private _month As Integer = Null.NullInteger
        Private _year As Integer = Null.NullInteger

        Private _matchAll As Boolean = Null.NullBoolean
        Private _maxCount As Integer = Null.NullInteger

        ''' <summary>
        ''' Unlike the other flags, approved-only starts as True.
        ''' </summary>
        Private _showApprovedOnly As Boolean = True
        Private _showFeaturedOnly As Boolean = False
        Private _showNotFeaturedOnly As Boolean = False
        Private _startDate As Date = Null.NullDate

        Private _keywords As String = Null.NullString

#End Region


        ''' <summary>
        ''' Expects a ContentInfo data item; any other type makes DirectCast throw. Any PageCount
        ''' above zero gives True, so 1 gives True and 0 gives False.
        ''' </summary>
        Protected Function IsMultiPage(ByVal dataItem As Object) As Boolean
            Dim objContent As ContentInfo = DirectCast(dataItem, ContentInfo)
            If objContent.PageCount > 0 Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' The cast throws when the hosting module is not a ContentModuleBase.
        ''' </summary>
        Public ReadOnly Property ParentContentModuleBase() As ContentModuleBase
            Get
                Return DirectCast(ParentModuleBase, ContentModuleBase)
            End Get
        End Property

        Public Property ContentList() As List(Of ContentInfo)
            Get
                Return _ContentList
            End Get
            Set(ByVal value As List(Of ContentInfo))
                _ContentList = value
            End Set
        End Property

        Public Property AuthorID() As Integer
            Get
                Return _authorID
            End Get
            Set(ByVal Value As Integer)
                _authorID = Value
            End Set
        End Property

        Public Property CategoryID() As Integer()
            Get
                Return _categoryID
            End Get
            Set(ByVal Value As Integer())
                _categoryID = Value
            End Set
        End Property

        Public Property Month() As Integer
            Get
                Return _month
            End Get
            Set(ByVal Value As Integer)
                _month = Value
            End Set
        End Property

        Public Property Year() As Integer
            Get
                Return _year
            End Get
            Set(ByVal Value As Integer)
                _year = Value
            End Set
        End Property

        ''' <summary>
        ''' With no access modifier this property is Public, as for any VB class member.
        ''' </summary>
        Property MatchAll() As Boolean
            Get
                Return _matchAll
            End Get
            Set(ByVal Value As Boolean)
                _matchAll = Value
            End Set
        End Property

        Public Property MaxCount() As Integer
            Get
                Return _maxCount
            End Get
            Set(ByVal Value As Integer)
                _maxCount = Value
            End Set
        End Property

        Public Property ShowApprovedOnly() As Boolean
            Get
                Return _showApprovedOnly
            End Get
            Set(ByVal Value As Boolean)
                _showApprovedOnly = Value
            End Set
        End Property

        Public Property ShowFeaturedOnly() As Boolean
            Get
                Return _showFeaturedOnly
            End Get
            Set(ByVal Value As Boolean)
                _showFeaturedOnly = Value
            End Set
        End Property

        Public Property ShowNotFeaturedOnly() As Boolean
            Get
                Return _showNotFeaturedOnly
            End Get
            Set(ByVal Value As Boolean)
                _showNotFeaturedOnly = Value
            End Set
        End Property

        Public Property StartDate() As Date
            Get
                ' On the first read while unset, the adjusted server time is stored, so later
                ' reads return that same instant; assigning Null.NullDate makes the next read take
                ' a fresh time.
                If _startDate = Null.NullDate Then
                    _startDate = NukeHelper.GetAdjustedServerTime(Date.Now)
                End If
                Return _startDate
            End Get
            Set(ByVal Value As Date)
                _startDate = Value
            End Set
        End Property

        Public Property Keywords() As String
            Get
                Return _keywords
            End Get
            Set(ByVal Value As String)
                _keywords = Value
            End Set
        End Property

    End Class
End Namespace
