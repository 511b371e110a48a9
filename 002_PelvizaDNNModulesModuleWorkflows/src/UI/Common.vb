Namespace UI

    ''' <summary>Helpers of the module's screens.</summary>
    Public Module Common

        ''' <summary>The value of an enum by its name (or number).</summary>
        Public Function GetEnum(Of T)(ByVal value As String) As T
            Return CType([Enum].Parse(GetType(T), value, True), T)
        End Function

    End Module

End Namespace
