#Region " Info Classes "

''' <summary>
''' One styling rule per row, with ModuleID and ItemID together identifying it for update and
''' delete.
''' </summary>
Public Class TagCSSInfo


#Region " Private Members "
    ''' <summary>
    ''' Every Integer field here starts at 0, so an object that was never filled reports 0 for the
    ''' key and both bounds.
    ''' </summary>
    Private _ModuleID As Integer
    Private _ItemID As Integer
    Private _MinNumber As Integer
    Private _MaxNumber As Integer
    ''' <summary>
    ''' Starts as Nothing rather than an empty string until a value is assigned.
    ''' </summary>
    Private _TagCSS As String

#End Region

#Region " Public Methods "
    Public Property ModuleID() As Integer
        Get
            Return _ModuleID
        End Get
        Set(ByVal Value As Integer)
            _ModuleID = Value
        End Set
    End Property
    Public Property ItemID() As Integer
        Get
            Return _ItemID
        End Get
        Set(ByVal Value As Integer)
            _ItemID = Value
        End Set
    End Property
    ''' <summary>
    ''' Stores any value as given; nothing in this class compares it with MaxNumber or rejects
    ''' negatives.
    ''' </summary>
    Public Property MinNumber() As Integer
        Get
            Return _MinNumber
        End Get
        Set(ByVal Value As Integer)
            _MinNumber = Value
        End Set
    End Property
    ''' <summary>
    ''' Also unchecked, so a MaxNumber below MinNumber is kept exactly as set.
    ''' </summary>
    Public Property MaxNumber() As Integer
        Get
            Return _MaxNumber
        End Get
        Set(ByVal Value As Integer)
            _MaxNumber = Value
        End Set
    End Property
    Public Property TagCSS() As String
        Get
            Return _TagCSS
        End Get
        Set(ByVal Value As String)
            _TagCSS = Value
        End Set
    End Property

#End Region

End Class

''' <summary>
''' Number stays 0 unless the query that fills the object returns that column; plain tag lookups
''' leave it unset.
''' </summary>
Public Class TagInfo


#Region " Private Members "
    ''' <summary>
    ''' As in TagCSSInfo, each property only reads or writes its backing field, with no validation
    ''' or side effects.
    ''' </summary>
    Private _ModuleID As Integer
    Private _Itemid As Integer
    ''' <summary>
    ''' Nothing until assigned; the setter keeps the text unchanged, with no trimming or case
    ''' folding.
    ''' </summary>
    Private _Tag As String
    Private _Number As Integer
#End Region

#Region " Public Methods "
    Public Property ModuleID() As Integer
        Get
            Return _ModuleID
        End Get
        Set(ByVal Value As Integer)
            _ModuleID = Value
        End Set
    End Property
    Public Property Itemid() As Integer
        Get
            Return _Itemid
        End Get
        Set(ByVal Value As Integer)
            _Itemid = Value
        End Set
    End Property
    Public Property Tag() As String
        Get
            Return _Tag
        End Get
        Set(ByVal Value As String)
            _Tag = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns the last value assigned, or 0 on a fresh object, so a real 0 can't be told apart
    ''' from an unset one.
    ''' </summary>
    Public Property Number() As Integer
        Get
            Return _Number
        End Get
        Set(ByVal Value As Integer)
            _Number = Value
        End Set
    End Property
#End Region

End Class
#End Region
