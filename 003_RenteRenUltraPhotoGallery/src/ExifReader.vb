' Reads JPEG metadata from a local path or URL using the com.drew metadata library and flattens
' every directory's tags into name/value pairs in ExifMetadata. Before a pair is stored,
' ExifValueFix turns certain numeric codes into readable text. Read appends to the list without
' clearing it, so reusing one instance for several files accumulates all their entries. If the
' file cannot be opened or parsed, Read returns False and leaves the list unchanged.
Imports System.IO

Public Class ExifReader
    ''' <summary>
    ''' Created lazily by the ExifMetadata getter. Read always adds through that getter, so adding
    ''' never meets Nothing.
    ''' </summary>
    Private _exifMetadata As ArrayList

    Private Shared ReadOnly NO_UNKNOWN As String = "noUnknown"
    ''' <summary>
    ''' Used both as the placeholder value for a tag whose description cannot be read and as the
    ''' marker the noUnknown filter searches for.
    ''' </summary>
    Private Shared ReadOnly UNKNOWN As String = "Unknown"
    ''' <summary>
    ''' Shared by all instances. While it is False, Read keeps every tag, including those whose name
    ''' or value contains "Unknown".
    ''' </summary>
    Private Shared noUnknown As Boolean = False

    Public Structure ExifMetadataInfo
        Public Name As String
        Public Value As String
    End Structure

    ''' <summary>
    ''' Setting the property to Nothing is allowed; the next get replaces it with a fresh empty
    ''' list.
    ''' </summary>
    Public Property ExifMetadata() As ArrayList
        Get
            If _exifMetadata Is Nothing Then
                _exifMetadata = New ArrayList
            End If
            Return _exifMetadata
        End Get
        Set(ByVal value As ArrayList)
            _exifMetadata = value
        End Set
    End Property

    ''' <summary>
    ''' Returns False for an empty name or for metadata that could not be read. It returns True
    ''' whenever metadata was obtained, even if no tags were added.
    ''' </summary>
    Public Function Read(ByVal strFileName As String) As Boolean
        If strFileName = "" Then
            Return False
        Else
            Dim metaData As com.drew.metadata.Metadata = Nothing
            ' Utility.IsURL picks between reading a stream and reading a local file. In both
            ' branches exceptions are swallowed, so any failure leaves metaData as Nothing and
            ' Read returns False.
            If Utility.IsURL(strFileName) Then
                Try
                    metaData = com.drew.imaging.jpg.JpegMetadataReader.ReadMetadata(Utility.GetUrlStream(strFileName))
                Catch ex As Exception
                End Try
            Else
                Try
                    Dim mediaFile As FileInfo = New FileInfo(strFileName)
                    metaData = com.drew.imaging.jpg.JpegMetadataReader.ReadMetadata(mediaFile)
                Catch ex As Exception
                End Try
            End If

            If (metaData Is Nothing) Then
                Return False
            Else

                ' Walks the directories in the outer loop and each directory's tags in the inner
                ' loop, so the list order follows the library's iteration order.
                Dim iterator As System.Collections.IEnumerator = metaData.GetDirectoryIterator
                Dim directory As com.drew.metadata.Directory
                Dim tag As com.drew.metadata.Tag
                Dim value, name As String
                While iterator.MoveNext

                    directory = CType(iterator.Current, com.drew.metadata.Directory)

                    Dim iteratorTag As System.Collections.IEnumerator = directory.GetTagIterator
                    While iteratorTag.MoveNext()

                        tag = CType(iteratorTag.Current, com.drew.metadata.Tag)
                        ' The value is preset to "Unknown" so that a tag whose description throws
                        ' MetadataException is still recorded, under its name, with that
                        ' placeholder.
                        value = UNKNOWN
                        Try
                            value = tag.GetDescription
                        Catch ex As com.drew.metadata.MetadataException
                        End Try

                        name = tag.GetTagName

                        ' The filter checks the raw value before ExifValueFix runs. So a Subject
                        ' Distance of "0", which ExifValueFix later maps to "Unknown", is still
                        ' kept even when noUnknown is True.
                        If noUnknown AndAlso (name.IndexOf(UNKNOWN) >= 0 OrElse value.IndexOf(UNKNOWN) >= 0) Then

                            'this is one iteration for our application so let' s ignore it
                        Else
                            Try
                                ' A MetadataException raised while fixing or adding skips only the
                                ' current tag; the loop carries on with the next one.
                                ExifValueFix(name, value)
                                Dim item As ExifMetadataInfo = New ExifMetadataInfo
                                item.Name = name
                                item.Value = value

                                ExifMetadata.Add(item)

                            Catch ex As com.drew.metadata.MetadataException
                                ' couldn't interpret tag
                            End Try
                        End If

                        tag = Nothing
                        value = Nothing
                        name = Nothing
                    End While
                    directory = Nothing
                    iteratorTag = Nothing
                End While
                iterator = Nothing
                metaData = Nothing
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Rewrites the description in place through ByRef for a fixed set of tag names. Only exact
    ''' code strings such as "0" or "1" are mapped; other descriptions, and every tag name not
    ''' listed, pass through unchanged.
    ''' </summary>
    Private Sub ExifValueFix(ByVal strName As String, ByRef strDescription As String)

        Select Case strName

            Case "Flash"

                ' A description of the form Unknown ("n") is unwrapped and its lowest bit
                ' tested. For example, Unknown ("89") gives 89, which is odd, so
                ' "Fired"; Unknown ("16") gives "Not fired".
                If strDescription.StartsWith("Unknown ") Then
                    strDescription = strDescription.Replace("Unknown (""", "")
                    strDescription = strDescription.Replace(""")", "")

                    If Utility.SafeParse(strDescription) Mod 2 = 0 Then
                        strDescription = "Not fired"
                    Else
                        strDescription = "Fired"
                    End If

                End If

            Case "Custom Rendered"

                If strDescription = "0" Then
                    strDescription = "Normal process"

                ElseIf strDescription = "1" Then
                    strDescription = "Custom process"

                End If

            Case "Exposure Mode"

                If strDescription = "0" Then
                    strDescription = "Auto exposure"

                ElseIf strDescription = "1" Then
                    strDescription = "Manual exposure"

                ElseIf strDescription = "2" Then
                    strDescription = "Auto bracket"

                End If

            Case "Scene Capture Type"

                If strDescription = "0" Then
                    strDescription = "Standard"

                ElseIf strDescription = "1" Then
                    strDescription = "Landscape"
                ElseIf strDescription = "2" Then
                    strDescription = "Portrait"
                ElseIf strDescription = "3" Then
                    strDescription = "Night scene"

                End If

            Case "Gain Control"

                If strDescription = "0" Then
                    strDescription = "None"
                ElseIf strDescription = "1" Then
                    strDescription = "Low gain up"
                ElseIf strDescription = "2" Then
                    strDescription = "High gain up"
                ElseIf strDescription = "3" Then
                    strDescription = "Low gain down"
                ElseIf strDescription = "4" Then
                    strDescription = "High gain down"

                End If
            Case "Contrast"

                If strDescription = "0" Then
                    strDescription = "Normal"
                ElseIf strDescription = "1" Then
                    strDescription = "Soft"
                ElseIf strDescription = "2" Then
                    strDescription = "Hard"

                End If

            Case "Saturation"

                If strDescription = "0" Then
                    strDescription = "Normal"
                ElseIf strDescription = "1" Then
                    strDescription = "Low saturation"
                ElseIf strDescription = "2" Then
                    strDescription = "High saturation"

                End If

            Case "Sharpness"

                If strDescription = "0" Then
                    strDescription = "Normal"
                ElseIf strDescription = "1" Then
                    strDescription = "Soft"
                ElseIf strDescription = "2" Then
                    strDescription = "Hard"

                End If

            ' For example, a Subject Distance of "2" becomes "Close view", while "5" matches no
            ' branch and stays "5".
            Case "Subject Distance"

                If strDescription = "0" Then
                    strDescription = "Unknown"
                ElseIf strDescription = "1" Then
                    strDescription = "Macro"
                ElseIf strDescription = "2" Then
                    strDescription = "Close view"
                ElseIf strDescription = "3" Then
                    strDescription = "Distant view"

                End If

            Case Else

        End Select
    End Sub

End Class
