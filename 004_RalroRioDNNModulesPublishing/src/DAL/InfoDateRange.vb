' Holds a year, a month and an article count as one entry in a grouping of articles by month. Its
' numeric identity and its text are both computed from Year and Month alone. That text also serves
' as SeUrlTitle, and assigning SeUrlTitle is ignored.
Namespace DAL
#Region " InfoDateRange Class "
Public Class InfoDateRange
	Inherits InfoObjectBase
#Region " Private Members "
    Dim _Year As Integer
    Dim _Month As Integer
    ''' <summary>
    ''' NumberOfArticles has no effect on IID or IText.
    ''' </summary>
    Dim _NumberOfArticles As Integer
#End Region

#Region " Public Properties "

    Public Property Year() As Integer
        Get
            Return _Year
        End Get
        Set(ByVal Value As Integer)
            _Year = Value
        End Set
    End Property

    Public Property Month() As Integer
        Get
            Return _Month
        End Get
        Set(ByVal Value As Integer)
            _Month = Value
        End Set
    End Property

    Public Property NumberOfArticles() As Integer
        Get
            Return _NumberOfArticles
        End Get
        Set(ByVal Value As Integer)
            _NumberOfArticles = Value
        End Set
    End Property

    ''' <summary>
    ''' Always returns IText, and the setter discards its value, so this title changes only through
    ''' Year and Month.
    ''' </summary>
    <NotExportable()> Public Overrides Property SeUrlTitle() As String
        Get
            Return IText
        End Get
        Set(ByVal Value As String)

        End Set
    End Property

#End Region


#Region "IInfoObject"
    <NotExportable()> Public Overrides ReadOnly Property IID() As String
        Get
            ' Packs year and month into one number, e.g. Year 12 and Month 7 give 1207, converted
            ' to the string "1207"; this stays unique only while Month is between 0 and 99.
            Return _Year * 100 + Month
        End Get
    End Property
    <NotExportable()> Public Overrides ReadOnly Property IText() As String
        Get
            ' Months 1 to 9 get a leading zero, e.g. Month 7 with Year 12 yields "Articles-12-07",
            ' while Month 11 yields "Articles-12-11".
            If _Month > 9 Then
                Return "Articles-" & _Year.ToString() & "-" & _Month.ToString()
            Else
                Return "Articles-" & _Year.ToString() & "-0" & _Month.ToString()
            End If
        End Get
    End Property

#End Region


End Class
#End Region
End Namespace
