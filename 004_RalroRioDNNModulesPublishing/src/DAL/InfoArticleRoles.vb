' Pairs an article ID with a role ID and a role name as plain properties. It does not inherit
' InfoObjectBase, so it has no IID or IText, and no property checks or links its values.
Namespace DAL

    Public Class InfoArticleRoles

        Private _ID As Integer
        Private _ArticleID As Integer
        Private _RoleID As Integer
        Private _RoleName As String

        Public Property ID() As Integer
            Get
                Return _ID
            End Get
            Set(ByVal Value As Integer)
                _ID = Value
            End Set
        End Property

        Public Property ArticleID() As Integer
            Get
                Return _ArticleID
            End Get
            Set(ByVal Value As Integer)
                _ArticleID = Value
            End Set
        End Property

        Public Property RoleID() As Integer
            Get
                Return _RoleID
            End Get
            Set(ByVal Value As Integer)
                _RoleID = Value
            End Set
        End Property

        ''' <summary>
        ''' RoleName is the only member marked NotExportable. Nothing here ties it to RoleID, so the
        ''' two must be set to match each other.
        ''' </summary>
        <NotExportable()> _
        Public Property RoleName() As String
            Get
                Return _RoleName
            End Get
            Set(ByVal Value As String)
                _RoleName = Value
            End Set
        End Property

    End Class

End Namespace
