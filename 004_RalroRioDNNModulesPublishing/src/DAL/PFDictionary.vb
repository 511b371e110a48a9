' Extends Dictionary so it can be filled from a two-column object array in one constructor call.
Namespace DAL

    Public Class PFDictionary(Of TKey, TValue)
        Inherits Dictionary(Of TKey, TValue)

        Public Sub New(ByVal InitialValues(,) As Object)
            For i As Integer = 0 To InitialValues.GetLength(0) - 1
                ' Row i supplies key (i,0) and value (i,1); a duplicate key makes Add throw
                ' ArgumentException.
                Add(CType(InitialValues(i, 0), TKey), CType(InitialValues(i, 1), TValue))
            Next

        End Sub

    End Class

End Namespace
