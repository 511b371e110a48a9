Namespace DAL

    ''' <summary>
    ''' One image attached to an article. Marked Serializable and, unlike most classes here, not an
    ''' InfoObjectBase, so it has no IID, IText or search fields. The numbered Extension and General
    ''' fields are free slots whose meaning is not defined in this class.
    ''' </summary>
    <Serializable()> _
    Public Class InfoImages

        ''' <summary>
        ''' No constructor is declared, so a new instance gets the compiler's default one and every
        ''' field keeps the initial value given here. ImageID and ArticleID start at 0, like any
        ''' Integer, so 0 cannot tell an unassigned ID from one set to 0. Because the class is
        ''' Serializable, these private fields, and not the properties, are what a serializer writes
        ''' and reads back.
        ''' </summary>
        Private _ImageID As Integer
        ''' <summary>
        ''' Only the integer is held, not an article object. The class never checks that the number
        ''' matches an existing article, and changing it is all it takes to move the image to
        ''' another article.
        ''' </summary>
        Private _ArticleID As Integer
        ''' <summary>
        ''' Path and Filename start as Nothing. The class never joins, trims or checks them, so any
        ''' separators, or their absence, are kept exactly as given.
        ''' </summary>
        Private _Path As String
        Private _Filename As String
        ''' <summary>
        ''' Stored on its own, not built from Path and Filename. Setting those two leaves
        ''' FullFilename unchanged, so all three must be set together to stay consistent.
        ''' </summary>
        Private _FullFilename As String
        ''' <summary>
        ''' The caption starts as Nothing, so display code reading Caption must allow for a missing
        ''' value.
        ''' </summary>
        Private _Caption As String
        ''' <summary>
        ''' Starts False, so a freshly built image is not the default one until the flag is set.
        ''' </summary>
        Private _IsDefaultImage As Boolean
        Private _OrderIndex As Integer
        ''' <summary>
        ''' String slots start as Nothing, not as an empty string. Code reading them must allow for
        ''' Nothing; for example, ExtensionString1.Length throws until a value is assigned.
        ''' </summary>
        Private _ExtensionString1 As String = Nothing
        Private _ExtensionString2 As String = Nothing
        Private _ExtensionString3 As String = Nothing
        Private _ExtensionString4 As String = Nothing
        Private _ExtensionString5 As String = Nothing
        Private _ExtensionString6 As String = Nothing
        Private _ExtensionString7 As String = Nothing
        ''' <summary>
        ''' The big string slots also start as Nothing.
        ''' </summary>
        Private _ExtensionBigString1 As String = Nothing
        ''' <summary>
        ''' The big string slots have the same type and the same behaviour in this class as the
        ''' plain ones. No length is checked anywhere here, so any size limit is up to the code that
        ''' stores them.
        ''' </summary>
        Private _ExtensionBigString2 As String = Nothing
        Private _ExtensionBigString3 As String = Nothing
        ''' <summary>
        ''' Integer slots start at -1, not 0, so a 0 means a value was assigned.
        ''' </summary>
        Private _ExtensionInteger1 As Integer = -1
        ''' <summary>
        ''' Setting one of these slots to -1 makes it look unset again. For example, after
        ''' ExtensionInteger2 = -1, reading it back gives -1, the same as a new instance, so -1
        ''' cannot be kept as a real value.
        ''' </summary>
        Private _ExtensionInteger2 As Integer = -1
        Private _ExtensionInteger3 As Integer = -1
        ''' <summary>
        ''' Boolean slots start False, so an unset flag cannot be told apart from one set to False.
        ''' </summary>
        Private _ExtensionBool1 As Boolean = False
        Private _ExtensionBool2 As Boolean = False
        Private _ExtensionBool3 As Boolean = False
        ''' <summary>
        ''' General string slots start as Nothing, like the Extension ones.
        ''' </summary>
        Private _GeneralString1 As String = Nothing
        ''' <summary>
        ''' The General group works the same as the Extension group. The groups differ only in name
        ''' and size: the General group has seven strings, two integers and two flags, while the
        ''' Extension group has seven strings, three big strings, three integers and three flags.
        ''' </summary>
        Private _GeneralString2 As String = Nothing
        Private _GeneralString3 As String = Nothing
        Private _GeneralString4 As String = Nothing
        Private _GeneralString5 As String = Nothing
        Private _GeneralString6 As String = Nothing
        Private _GeneralString7 As String = Nothing
        ''' <summary>
        ''' General integers also start at -1.
        ''' </summary>
        Private _GeneralInteger1 As Integer = -1
        ''' <summary>
        ''' Like the Extension integers, -1 is the only way to tell that no value was assigned.
        ''' </summary>
        Private _GeneralInteger2 As Integer = -1
        ''' <summary>
        ''' General flags start False, so unset and False look the same here too.
        ''' </summary>
        Private _GeneralBool1 As Boolean = False
        Private _GeneralBool2 As Boolean = False
        ''' <summary>
        ''' Locale starts as Nothing; SiblingID starts at -1, so 0 means a value was assigned.
        ''' </summary>
        Private _Locale As String
        Private _SiblingID As Integer = -1

        ''' <summary>
        ''' This property, like every other one in the class, only reads or writes its field. There
        ''' is no validation, event or side effect, so properties can be set in any order and a
        ''' value is stored exactly as given, whether negative, zero or Nothing.
        ''' </summary>
        Public Property ImageID() As Integer
            Get
                Return _ImageID
            End Get
            Set(ByVal Value As Integer)
                _ImageID = Value
            End Set
        End Property

        ''' <summary>
        ''' Setting ArticleID updates only this object. Any saved record changes only if other code
        ''' writes the object back.
        ''' </summary>
        Public Property ArticleID() As Integer
            Get
                Return _ArticleID
            End Get
            Set(ByVal Value As Integer)
                _ArticleID = Value
            End Set
        End Property

        ''' <summary>
        ''' The value is returned as stored. Nothing here removes or adds a trailing separator
        ''' before it is joined with Filename.
        ''' </summary>
        Public Property Path() As String
            Get
                Return _Path
            End Get
            Set(ByVal Value As String)
                _Path = Value
            End Set
        End Property

        Public Property Filename() As String
            Get
                Return _Filename
            End Get
            Set(ByVal Value As String)
                _Filename = Value
            End Set
        End Property

        Public Property FullFilename() As String
            Get
                Return _FullFilename
            End Get
            Set(ByVal Value As String)
                _FullFilename = Value
            End Set
        End Property

        ''' <summary>
        ''' A getter can return Nothing, or an empty string if one was assigned. Those are two
        ''' different states that display code may need to handle separately.
        ''' </summary>
        Public Property Caption() As String
            Get
                Return _Caption
            End Get
            Set(ByVal Value As String)
                _Caption = Value
            End Set
        End Property

        ''' <summary>
        ''' Nothing here stops several images of one article from all being marked default, or none.
        ''' </summary>
        Public Property IsDefaultImage() As Boolean
            Get
                ' The getter returns the stored flag without checking it against the article's
                ' other images.
                Return _IsDefaultImage
            End Get
            Set(ByVal Value As Boolean)
                _IsDefaultImage = Value
            End Set
        End Property

        ''' <summary>
        ''' Starts at 0, and nothing here keeps indexes unique, so two images of one article can
        ''' share the same position.
        ''' </summary>
        Public Property OrderIndex() As Integer
            Get
                ' The value is not limited to any range. Negative or very large positions are kept
                ' unchanged, and any sorting by it happens elsewhere.
                Return _OrderIndex
            End Get
            Set(ByVal Value As Integer)
                _OrderIndex = Value
            End Set
        End Property

        ''' <summary>
        ''' Assigning Nothing puts the slot back in its initial state. Assigning an empty string
        ''' gives a value that is not Nothing but whose Length is 0.
        ''' </summary>
        Public Property ExtensionString1() As String
            Get
                Return _ExtensionString1
            End Get
            Set(ByVal Value As String)
                _ExtensionString1 = Value
            End Set
        End Property

        Public Property ExtensionString2() As String
            Get
                Return _ExtensionString2
            End Get
            Set(ByVal Value As String)
                _ExtensionString2 = Value
            End Set
        End Property

        Public Property ExtensionString3() As String
            Get
                Return _ExtensionString3
            End Get
            Set(ByVal Value As String)
                _ExtensionString3 = Value
            End Set
        End Property

        Public Property ExtensionString4() As String
            Get
                Return _ExtensionString4
            End Get
            Set(ByVal Value As String)
                _ExtensionString4 = Value
            End Set
        End Property

        Public Property ExtensionString5() As String
            Get
                Return _ExtensionString5
            End Get
            Set(ByVal Value As String)
                _ExtensionString5 = Value
            End Set
        End Property

        Public Property ExtensionString6() As String
            Get
                Return _ExtensionString6
            End Get
            Set(ByVal Value As String)
                _ExtensionString6 = Value
            End Set
        End Property

        Public Property ExtensionString7() As String
            Get
                Return _ExtensionString7
            End Get
            Set(ByVal Value As String)
                _ExtensionString7 = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns the stored string as is, or Nothing until a value is assigned.
        ''' </summary>
        Public Property ExtensionBigString1() As String
            Get
                Return _ExtensionBigString1
            End Get
            Set(ByVal Value As String)
                _ExtensionBigString1 = Value
            End Set
        End Property

        Public Property ExtensionBigString2() As String
            Get
                Return _ExtensionBigString2
            End Get
            Set(ByVal Value As String)
                _ExtensionBigString2 = Value
            End Set
        End Property

        Public Property ExtensionBigString3() As String
            Get
                Return _ExtensionBigString3
            End Get
            Set(ByVal Value As String)
                _ExtensionBigString3 = Value
            End Set
        End Property

        ''' <summary>
        ''' To test whether this slot holds a value, compare it with -1, not with 0. For example,
        ''' after ExtensionInteger1 = 0 the slot holds 0, which differs from -1, so a value was
        ''' assigned.
        ''' </summary>
        Public Property ExtensionInteger1() As Integer
            Get
                Return _ExtensionInteger1
            End Get
            Set(ByVal Value As Integer)
                _ExtensionInteger1 = Value
            End Set
        End Property

        Public Property ExtensionInteger2() As Integer
            Get
                Return _ExtensionInteger2
            End Get
            Set(ByVal Value As Integer)
                _ExtensionInteger2 = Value
            End Set
        End Property

        Public Property ExtensionInteger3() As Integer
            Get
                Return _ExtensionInteger3
            End Get
            Set(ByVal Value As Integer)
                _ExtensionInteger3 = Value
            End Set
        End Property

        ''' <summary>
        ''' A False read may mean the flag was never set or was set to False. Code that needs to
        ''' know which cannot find out from this class.
        ''' </summary>
        Public Property ExtensionBool1() As Boolean
            Get
                Return _ExtensionBool1
            End Get
            Set(ByVal Value As Boolean)
                _ExtensionBool1 = Value
            End Set
        End Property

        Public Property ExtensionBool2() As Boolean
            Get
                Return _ExtensionBool2
            End Get
            Set(ByVal Value As Boolean)
                _ExtensionBool2 = Value
            End Set
        End Property

        Public Property ExtensionBool3() As Boolean
            Get
                Return _ExtensionBool3
            End Get
            Set(ByVal Value As Boolean)
                _ExtensionBool3 = Value
            End Set
        End Property

        ''' <summary>
        ''' Any string is accepted as the locale. Its format is not checked, and Nothing stays
        ''' possible until a value is assigned.
        ''' </summary>
        Public Property Locale() As String
            Get
                Return _Locale
            End Get
            Set(ByVal Value As String)
                _Locale = Value
            End Set
        End Property

        ''' <summary>
        ''' Like the -1 integer slots, assigning -1 here makes SiblingID look unassigned again. Zero
        ''' and positive values count as assigned.
        ''' </summary>
        Public Property SiblingID() As Integer
            Get
                Return _SiblingID
            End Get
            Set(ByVal value As Integer)
                _SiblingID = value
            End Set
        End Property

        ''' <summary>
        ''' Behaves like the Extension strings: Nothing until set, and stored as given without
        ''' trimming or checking.
        ''' </summary>
        Public Property GeneralString1() As String
            Get
                Return _GeneralString1
            End Get
            Set(ByVal Value As String)
                _GeneralString1 = Value
            End Set
        End Property

        Public Property GeneralString2() As String
            Get
                Return _GeneralString2
            End Get
            Set(ByVal Value As String)
                _GeneralString2 = Value
            End Set
        End Property

        Public Property GeneralString3() As String
            Get
                Return _GeneralString3
            End Get
            Set(ByVal Value As String)
                _GeneralString3 = Value
            End Set
        End Property

        Public Property GeneralString4() As String
            Get
                Return _GeneralString4
            End Get
            Set(ByVal Value As String)
                _GeneralString4 = Value
            End Set
        End Property

        Public Property GeneralString5() As String
            Get
                Return _GeneralString5
            End Get
            Set(ByVal Value As String)
                _GeneralString5 = Value
            End Set
        End Property

        Public Property GeneralString6() As String
            Get
                Return _GeneralString6
            End Get
            Set(ByVal Value As String)
                _GeneralString6 = Value
            End Set
        End Property

        Public Property GeneralString7() As String
            Get
                Return _GeneralString7
            End Get
            Set(ByVal Value As String)
                _GeneralString7 = Value
            End Set
        End Property

        ''' <summary>
        ''' Reading -1 here means either never set or set back to -1, since the class keeps no
        ''' separate record of assignment.
        ''' </summary>
        Public Property GeneralInteger1() As Integer
            Get
                Return _GeneralInteger1
            End Get
            Set(ByVal Value As Integer)
                _GeneralInteger1 = Value
            End Set
        End Property

        ''' <summary>
        ''' Same as GeneralInteger1: starts at -1, and any other number counts as assigned.
        ''' </summary>
        Public Property GeneralInteger2() As Integer
            Get
                Return _GeneralInteger2
            End Get
            Set(ByVal Value As Integer)
                _GeneralInteger2 = Value
            End Set
        End Property

        ''' <summary>
        ''' Starts False. Setting it to True and then back to False leaves it the same as a new
        ''' instance.
        ''' </summary>
        Public Property GeneralBool1() As Boolean
            Get
                Return _GeneralBool1
            End Get
            Set(ByVal Value As Boolean)
                _GeneralBool1 = Value
            End Set
        End Property

        ''' <summary>
        ''' The last general flag behaves like GeneralBool1: it is plain storage with no other state
        ''' tied to it.
        ''' </summary>
        Public Property GeneralBool2() As Boolean
            Get
                Return _GeneralBool2
            End Get
            Set(ByVal Value As Boolean)
                _GeneralBool2 = Value
            End Set
        End Property

    End Class

End Namespace
