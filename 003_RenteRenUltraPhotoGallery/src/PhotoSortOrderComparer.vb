''' <summary>
''' Orders PhotoInfo objects by up to three named fields for IComparer-based sorts. Init must run
''' before sorting: until it does, every field is Nothing, no case matches, and every pair compares
''' as equal. A later field is consulted only when the earlier ones tie, and a field named
''' "disabled" ends the chain. The _descending flag reverses every level, not only the first.
''' </summary>
Public Class PhotoSortOrderComparer
    Implements IComparer

    Private _firstSortingField As String
    Private _secondSortingField As String
    Private _thirdSortingField As String
    Private _descending As Boolean

    ''' <summary>
    ''' Lowercases the names so that "CreatedDate" and "createddate" select the same case. A Nothing
    ''' argument makes ToLower throw.
    ''' </summary>
    Public Sub Init(ByVal _first As String, ByVal _second As String, ByVal _third As String, ByVal _desc As Boolean)
        _firstSortingField = _first.ToLower
        _secondSortingField = _second.ToLower
        _thirdSortingField = _third.ToLower
        _descending = _desc
    End Sub

    ''' <summary>
    ''' Example with first "title" and second "createddate": two photos with equal titles tie at 0,
    ''' so their creation dates decide. If the second field is "disabled", the 0 is returned and the
    ''' pair counts as equal.
    ''' </summary>
    Public Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements IComparer.Compare
        Dim res As Integer
        Dim photoA As PhotoInfo = CType(a, PhotoInfo)
        Dim photoB As PhotoInfo = CType(b, PhotoInfo)

        'Generate first ordering
        res = ComparePhoto(photoA, photoB, _firstSortingField)

        'If first ordering is same then generate the second order
        If res = 0 And _secondSortingField <> "disabled" Then
            res = ComparePhoto(photoA, photoB, _secondSortingField)

            'If second ordering is same then generate the third order
            If res = 0 And _thirdSortingField <> "disabled" Then
                res = ComparePhoto(photoA, photoB, _thirdSortingField)
            Else
                Return res
            End If
        Else
            Return res
        End If

        Return res
    End Function

    Private Function ComparePhoto(ByVal photoA As PhotoInfo, ByVal photoB As PhotoInfo, ByVal field As String) As Integer
        Dim res As Integer
        Dim multiplier As Integer = 1
        If _descending Then multiplier = -1

        ' An unrecognised field name matches no case, so res stays 0 and the pair ties on that
        ' field.
        Select Case field
            Case "createddate"
                res = photoA.CreatedDate.CompareTo(photoB.CreatedDate) * multiplier
                Exit Select

            Case "filename"
                res = photoA.Src.CompareTo(photoB.Src) * multiplier
                Exit Select

            Case "title"
                res = photoA.Title.CompareTo(photoB.Title) * multiplier
                Exit Select

            Case "description"
                res = photoA.Description.CompareTo(photoB.Description) * multiplier
                Exit Select


            ' Compares the digits taken from each file name. For example, "img12.jpg" against
            ' "img3.jpg" gives 12 against 3, so the first sorts after the second in ascending
            ' order. If either number is not above zero, the pair ties at 0.
            Case "numeric"
                Dim photoN1 As Integer = GetNumericPart(photoA.Src)
                Dim photoN2 As Integer = GetNumericPart(photoB.Src)

                If photoN1 > 0 And photoN2 > 0 Then
                    res = (photoN1.CompareTo(photoN2)) * multiplier
                Else
                    res = 0
                End If
                Exit Select

            Case "takendate"
                ' Date.MinValue counts as "no taken date". If either photo has it, res stays 0 and
                ' the next field decides.
                If (photoA.TakenDate <> Date.MinValue) And (photoB.TakenDate <> Date.MinValue) Then
                    res = photoA.TakenDate.CompareTo(photoB.TakenDate) * multiplier
                End If
                Exit Select

        End Select

        Return res
    End Function

    ''' <summary>
    ''' Concatenates every character that IsNumeric accepts, wherever it appears, so "a1b2.jpg"
    ''' yields "12", which is then parsed with Utility.SafeParse.
    ''' </summary>
    Private Function GetNumericPart(ByVal strFilename As String) As Integer
        Dim sNum As String = ""
        Dim strVal As String
        For i As Integer = 0 To strFilename.Length - 1
            strVal = strFilename.Substring(i, 1)
            If IsNumeric(strVal) Then
                sNum += strVal
            End If
        Next
        Return Utility.SafeParse(sNum)
    End Function
End Class
