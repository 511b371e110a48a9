''' <summary>
''' Orders items as integers for IComparer-based sorts; any item CType cannot convert to Integer
''' makes Compare throw.
''' </summary>
Public Class NumericComparer
    Implements IComparer

    Public Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements IComparer.Compare
        Dim h1 As Integer = CType(a, Integer)
        Dim h2 As Integer = CType(b, Integer)
        Return h1.CompareTo(h2)
    End Function
End Class
