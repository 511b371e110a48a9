''' <summary>
''' Holds two integers and a date, X, Y and Z, which the constructor sets together and which stay
''' readable and writable afterwards through plain properties with no checks.
''' </summary>
Public Class XYZInfo

#Region " Private Members "
    Private _x As Integer
    Private _y As Integer
    Private _z As System.DateTime
#End Region

#Region " Constructors "

    ''' <summary>
    ''' Assigns through the property setters, which store each value unchanged in its backing field.
    ''' </summary>
    Public Sub New(ByVal xValue As Integer, ByVal yValue As Integer, ByVal zValue As System.DateTime)
        X = xValue
        Y = yValue
        Z = zValue
    End Sub

#End Region

#Region " Public Properties "

    Public Property X() As Integer
        Get
            Return _x
        End Get
        Set(ByVal Value As Integer)
            _x = Value
        End Set
    End Property

    Public Property Y() As Integer
        Get
            Return _y
        End Get
        Set(ByVal Value As Integer)
            _y = Value
        End Set
    End Property

    Public Property Z() As Date
        Get
            Return _z
        End Get
        Set(ByVal Value As Date)
            _z = Value
        End Set
    End Property

#End Region

End Class
