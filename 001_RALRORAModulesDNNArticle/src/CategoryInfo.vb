' Holds one category row as filled by CBO, plus its child categories and its per-language texts.
' Setting ItemID loads the category's language rows and indexes them by full language code and by
' the code's first two characters. GetTitle and GetDescription look up the full code, then the
' two-letter prefix, then fall back to the plain Title or Description. CategoryController builds
' the tree by adding to SubCategories and overwrites Title for display.
Imports DotNetNuke.Common.Utilities
Public Class CategoryInfo
    Private _itemID As Integer
    Private _moduleID As Integer
    Private _imagePath As String
    Private _title As String
    Private _description As String
    Private _viewOrder As Integer
    Private _createdDate As DateTime
    Private _createdByUser As String
    Private _parentID As Integer
    Private _level As Integer
    ''' <summary>
    ''' Starts as an empty list so children can be added without a null check; nothing in this class
    ''' fills it.
    ''' </summary>
    Private _SubCategories As ArrayList = New ArrayList
    Private _moderator As String
    Private _isAutoApprove As Boolean
    Private _isEmailNotification As Boolean
    Private _emailAddress As String
    Private _ViewRoles As String
    Private _AddRoles As String
    Private _Number As Integer

    ''' <summary>
    ''' Keys are language codes and their two-character prefixes; values are CategoryLanguageInfo
    ''' rows.
    ''' </summary>
    Private _Languages As Hashtable = New Hashtable
    Private _CategoryLink As String

    Public Sub New()

    End Sub
    ''' <summary>
    ''' Assigns through the properties, so setting ItemID here also loads the language rows.
    ''' </summary>
    Public Sub New(ByVal itemID As Integer, ByVal moduleID As Integer, ByVal imagePath As String, ByVal title As String, ByVal description As String, ByVal viewOrder As Integer, ByVal createdDate As DateTime, ByVal createdByUser As String, ByVal parentid As Integer, ByVal level As Integer)
        Me.ItemID = itemID
        Me.ModuleID = moduleID
        Me.ImagePath = imagePath
        Me.Title = title
        Me.Description = description
        Me.ViewOrder = viewOrder
        Me.CreatedDate = createdDate
        Me.CreatedByUser = createdByUser
        Me.ParentID = parentid
        Me.Level = level
    End Sub

    ''' <summary>
    ''' Exposes the same Hashtable the object uses, so changes made through it affect GetTitle and
    ''' GetDescription.
    ''' </summary>
    Public ReadOnly Property Languages() As Hashtable
        Get
            Return _Languages
        End Get
    End Property
    Public Property SubCategories() As ArrayList
        Get
            Return _SubCategories
        End Get
        Set(ByVal Value As ArrayList)
            ' Replaces the whole list; CategoryController uses this to attach children read from
            ' the database.
            _SubCategories = Value
        End Set
    End Property
    Public Property ItemID() As Integer
        Get
            Return _itemID
        End Get
        Set(ByVal Value As Integer)
            _itemID = Value

            ' Each assignment queries the language rows for the new ID, so a CBO fill costs one
            ' extra lookup per category. Keys already present are kept. With rows en-US and en-GB
            ' the keys are en-US, en-GB and en, and en points to whichever row comes first. Codes
            ' need at least two characters for the Substring call.
            Dim langController As New RALRORA.Modules.DNNArticle.CategoryLanguageController()
            Dim cLanguages As List(Of CategoryLanguageInfo) = langController.CategoryLanguageGetByCategory(_itemID)
            Dim oCatLan As CategoryLanguageInfo
            For Each oCatLan In cLanguages
                If oCatLan.Language <> "" AndAlso _Languages.Item(oCatLan.Language) Is Nothing Then
                    _Languages.Add(oCatLan.Language, oCatLan)
                End If
                If oCatLan.Language <> "" AndAlso _Languages.Item(oCatLan.Language.Substring(0, 2)) Is Nothing Then
                    _Languages.Add(oCatLan.Language.Substring(0, 2), oCatLan)
                End If
            Next
        End Set
    End Property

    Public Property ModuleID() As Integer
        Get
            Return _moduleID
        End Get
        Set(ByVal Value As Integer)
            _moduleID = Value
        End Set
    End Property

    Public Property ImagePath() As String
        Get
            Return _imagePath
        End Get
        Set(ByVal Value As String)
            _imagePath = Value
        End Set
    End Property

    Public Property Title() As String
        Get
            Return _title
        End Get
        Set(ByVal Value As String)
            _title = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return _description
        End Get
        Set(ByVal Value As String)
            _description = Value
        End Set
    End Property

    Public Property ViewOrder() As Integer
        Get
            Return _viewOrder
        End Get
        Set(ByVal Value As Integer)
            _viewOrder = Value
        End Set
    End Property

    Public Property CreatedDate() As DateTime
        Get
            Return _createdDate
        End Get
        Set(ByVal Value As DateTime)
            _createdDate = Value
        End Set
    End Property

    Public Property CreatedByUser() As String
        Get
            Return _createdByUser
        End Get
        Set(ByVal Value As String)
            _createdByUser = Value
        End Set
    End Property

    ''' <summary>
    ''' CategoryController treats a value below zero as a root and a value above zero as the
    ''' parent's ItemID.
    ''' </summary>
    Public Property ParentID() As Integer
        Get
            Return _parentID
        End Get
        Set(ByVal Value As Integer)
            _parentID = Value
        End Set
    End Property

    ''' <summary>
    ''' When categories are moved, CategoryController sets this to the parent's Level plus one.
    ''' </summary>
    Public Property [Level]() As Integer
        Get
            Return _level
        End Get
        Set(ByVal Value As Integer)
            _level = Value
        End Set
    End Property
    Public Property Moderator() As String
        Get
            Return _moderator
        End Get
        Set(ByVal Value As String)
            _moderator = Value
        End Set
    End Property
    Public Property IsAutoApprove() As Boolean
        Get
            Return _isAutoApprove
        End Get
        Set(ByVal Value As Boolean)
            _isAutoApprove = Value
        End Set
    End Property
    Public Property IsEmailNotification() As Boolean
        Get
            Return _isEmailNotification
        End Get
        Set(ByVal Value As Boolean)
            _isEmailNotification = Value
        End Set
    End Property
    Public Property EmailAddress() As String
        Get
            Return _emailAddress
        End Get
        Set(ByVal Value As String)
            _emailAddress = Value
        End Set
    End Property

    ''' <summary>
    ''' An empty value means CategoryController does no role check; otherwise the string goes to
    ''' PortalSecurity.IsInRoles.
    ''' </summary>
    Public Property ViewRoles() As String
        Get
            Return _ViewRoles
        End Get
        Set(ByVal Value As String)
            _ViewRoles = Value
        End Set
    End Property
    Public Property AddRoles() As String
        Get
            Return _AddRoles
        End Get
        Set(ByVal Value As String)
            _AddRoles = Value
        End Set
    End Property
    Public Property Number() As Integer
        Get
            Return _Number
        End Get
        Set(ByVal Value As Integer)
            ' DotNetNuke's null integer, as read from an empty column, is stored as 0.
            If Null.IsNull(Value) Then
                _Number = 0
            Else
                _Number = Value
            End If
        End Set
    End Property

    Public Property CategoryLink() As String
        Get
            Return _CategoryLink
        End Get
        Set(ByVal Value As String)
            _CategoryLink = Value
        End Set
    End Property

    ''' <summary>The page that lists the category's articles (the module's page with ?ArticleCategory).</summary>
    Public ReadOnly Property htmlUrl() As String
        Get
            ' The tab is found from the module ID; smid and ArticleCategory are passed as query
            ' parameters.
            Return DotNetNuke.Common.Globals.NavigateURL(pubModule.GetTabIDByModuleId(ModuleID), "", "smid=" & ModuleID.ToString, "ArticleCategory=" & ItemID.ToString)
        End Get
    End Property

    ''' <summary>The category's RSS feed.</summary>
    Public ReadOnly Property rssUrl() As String
        Get
            ' ResolveUrl turns the ~ path into one under the application root; the tab is looked
            ' up from the module ID, as in htmlUrl.
            Return DotNetNuke.Common.Globals.ResolveUrl("~/DesktopModules/DNNArticle/DNNArticleRSS.aspx?moduleid=" & ModuleID.ToString & "&tabid=" & pubModule.GetTabIDByModuleId(ModuleID).ToString & "&categoryid=" & ItemID.ToString)
        End Get
    End Property

    ''' <summary>
    ''' Looks up the full code, then its first two characters, then falls back to Title. With keys
    ''' en-US and en, en-AU gets the en row's title. language needs at least two characters, or
    ''' Substring throws. Title may already hold display prefixes set by CategoryController.
    ''' </summary>
    Public Function GetTitle(ByVal language As String) As String
        Dim oLTitle As String
        If _Languages.Item(language) Is Nothing = False Then
            oLTitle = CType(_Languages.Item(language), CategoryLanguageInfo).Title
        ElseIf _Languages.Item(language.Substring(0, 2)) Is Nothing = False Then
            oLTitle = CType(_Languages.Item(language.Substring(0, 2)), CategoryLanguageInfo).Title
        Else
            oLTitle = Title
        End If
        Return oLTitle
    End Function
    ''' <summary>
    ''' Uses the same lookup order as GetTitle, falling back to Description.
    ''' </summary>
    Public Function GetDescription(ByVal language As String) As String
        Dim oDescription As String
        If _Languages.Item(language) Is Nothing = False Then
            oDescription = CType(_Languages.Item(language), CategoryLanguageInfo).Description
        ElseIf _Languages.Item(language.Substring(0, 2)) Is Nothing = False Then
            oDescription = CType(_Languages.Item(language.Substring(0, 2)), CategoryLanguageInfo).Description
        Else
            oDescription = Description
        End If
        Return oDescription
    End Function
End Class
