' Holds one gallery item's data (album, text, file paths, thumbnail size, dates, location, rating
' totals, media and resource details, storage keys) and derives display-ready values from it. Most
' members are plain field-backed properties. The read-only ones (SafeTitle, SafeLink,
' GPSCoordinates, SafeTakenDate, DisplayDescription, TagStringForEdit) compute their output from
' those fields on every read. Tags is the one member with lazy state: it fills _tags from
' TagController on first read, and the TagString setter replaces that list and raises TagChanged.
' Set ItemId before Tags, TagString or TagStringForEdit is first read.
Imports System
Imports DotNetNuke.Services.FileSystem

Public Class PhotoInfo

    Private _itemId As Integer
    Private _albumId As Integer
    Private _title As String
    Private _description As String
    Private _link As String
    Private _src As String
    Private _approved As Boolean
    Private _createdByUser As Integer
    Private _createdDate As DateTime
    Private _lastModifiedDate As DateTime
    Private _sortOrder As Integer
    Private _tnWidth As Integer
    Private _tnHeight As Integer
    Private _exifDescription As String
    Private _takenDate As DateTime
    Private _tnSrc As String
    ''' <summary>
    ''' Decimal.MinValue acts as an unset marker for this field, _GPSLongitude and _averageRating.
    ''' Their getters report it as 0.
    ''' </summary>
    Private _GPSLatitude As Decimal
    Private _GPSLongitude As Decimal
    Private _averageRating As Decimal
    Private _totalRatings As Integer
    Private _reviews As ArrayList
    Private _aws_Bucket As String
    Private _aws_PhotoKey As String     'as the key for full size photo
    Private _aws_ThumbKey As String     'as the key for thumbnail
    Private _mediaType As Integer
    Private _mediaWidth As Integer
    Private _mediaHeight As Integer
    Private _htmlContent As String
    Private _resName As String              'the name as it appears in the file system
    Private _resSize As Integer             'the size of the resource
    Private _resOriginalName As String      'the original name of the file
    Private _resContentType As String       'the original content type
    Private _resPrice As Decimal
    Private _resCreatedDate As DateTime     'the date that the resource was uploaded
    Private _resDownloads As Integer
    Private _aws_resKey As String           'as the key for resource
    ''' <summary>
    ''' Stays Nothing until the Tags getter loads it or the TagString setter rebuilds it. Once
    ''' filled it is never reloaded, even if ItemId changes later.
    ''' </summary>
    Private _tags As ArrayList
    ''' <summary>
    ''' Set by the TagString setter whenever the list is rebuilt. Only the TagChanged property
    ''' setter clears it again.
    ''' </summary>
    Private _tagChanged As Boolean

#Region " Constructors "

    Public Sub New()
    End Sub

    ' constructor
    Public Sub New(ByVal itemId As Integer, ByVal albumId As Integer, ByVal title As String, ByVal description As String, ByVal link As String, ByVal src As String, ByVal createdByUser As Integer, ByVal createdDate As DateTime, ByVal lastModifiedDate As DateTime, ByVal sortOrder As Integer, ByVal tnWidth As Integer, ByVal tnHeight As Integer, ByVal takenDate As DateTime)

        ' Assigns through the properties, which only store the values. Fields not passed in
        ' (Approved, TnSrc, GPS, ratings, media, resource and AWS fields) keep type defaults, so
        ' the GPS fields start at 0 rather than the MinValue marker.
        Me.ItemId = itemId
        Me.AlbumId = albumId
        Me.Title = title
        Me.Description = description
        Me.Link = link
        Me.Src = src
        Me.CreatedByUser = createdByUser
        Me.CreatedDate = createdDate
        Me.LastModifiedDate = lastModifiedDate
        Me.SortOrder = sortOrder
        Me.TnWidth = tnWidth
        Me.TnHeight = tnHeight
        Me.TakenDate = takenDate

    End Sub

#End Region

#Region " Properties "

    Public Property ItemId() As Integer
        Get
            Return _itemId
        End Get
        Set(ByVal Value As Integer)
            _itemId = Value
        End Set
    End Property

    Public Property AlbumId() As Integer
        Get
            Return _albumId
        End Get
        Set(ByVal Value As Integer)
            _albumId = Value
        End Set
    End Property

    Public Property Title() As String
        Get
            Return _title
        End Get
        Set(ByVal Value As String)
            _title = Value
        End Set
    End Property

    Public ReadOnly Property SafeTitle() As String
        Get
            ' Only one kind of quote is handled per read. If the title holds a double quote, each
            ' one is escaped as \" and single quotes are left as they are; otherwise each single
            ' quote becomes [SQM]. Example: My "Cat"'s gives My \"Cat\"'s, while Tom's gives
            ' Tom[SQM]s. _title must be set, because IndexOf is called on it.
            If _title.IndexOf("""") >= 0 Then
                Return _title.Replace("""", "\""")
            Else
                If _title.IndexOf("'") >= 0 Then
                    Return _title.Replace("'", "[SQM]")
                Else
                    Return _title
                End If
            End If
        End Get
    End Property

    Public Property Description() As String
        Get
            ' In VB, Nothing and "" both compare equal to "", so either one yields "". Any other
            ' text has its CRLF line breaks collapsed to LF.
            If (_description <> "") Then
                Return _description.Replace(Chr(13) & Chr(10), Chr(10))
            Else
                Return ""
            End If
        End Get
        Set(ByVal Value As String)
            _description = Value
        End Set
    End Property

    Public Property Link() As String
        Get
            Return _link
        End Get
        Set(ByVal Value As String)
            _link = Value
        End Set
    End Property

    Public Property Src() As String
        Get
            Return _src
        End Get
        Set(ByVal Value As String)
            _src = Value
        End Set
    End Property

    Public Property Approved() As Boolean
        Get
            Return _approved
        End Get
        Set(ByVal Value As Boolean)
            _approved = Value
        End Set
    End Property

    Public Property CreatedByUser() As Integer
        Get
            Return _createdByUser
        End Get
        Set(ByVal Value As Integer)
            _createdByUser = Value
        End Set
    End Property

    Public Property CreatedDate() As DateTime
        Get
            Return _createdDate
        End Get
        Set(ByVal Value As DateTime)
            _createdDate = Value
        End Set
    End Property

    Public Property LastModifiedDate() As DateTime
        Get
            Return _lastModifiedDate
        End Get
        Set(ByVal Value As DateTime)
            _lastModifiedDate = Value
        End Set
    End Property

    Public Property SortOrder() As Integer
        Get
            Return _sortOrder
        End Get
        Set(ByVal Value As Integer)
            _sortOrder = Value
        End Set
    End Property

    Public Property TnWidth() As Integer
        Get
            Return _tnWidth
        End Get
        Set(ByVal Value As Integer)
            _tnWidth = Value
        End Set
    End Property

    Public Property TnHeight() As Integer
        Get
            Return _tnHeight
        End Get
        Set(ByVal Value As Integer)
            _tnHeight = Value
        End Set
    End Property

    Public Property TakenDate() As DateTime
        Get
            Return _takenDate
        End Get
        Set(ByVal Value As DateTime)
            _takenDate = Value
        End Set
    End Property

    Public Property TnSrc() As String
        Get
            Return _tnSrc
        End Get
        Set(ByVal Value As String)
            _tnSrc = Value
        End Set
    End Property

    Public Property GPSLatitude() As Decimal
        Get
            ' The unset marker is hidden from callers, who see 0 instead.
            If _GPSLatitude = Decimal.MinValue Then
                Return 0
            Else
                Return _GPSLatitude
            End If
        End Get
        Set(ByVal value As Decimal)
            _GPSLatitude = value
        End Set
    End Property

    Public Property GPSLongitude() As Decimal
        Get
            If _GPSLongitude = Decimal.MinValue Then
                Return 0
            Else
                Return _GPSLongitude
            End If
        End Get
        Set(ByVal value As Decimal)
            _GPSLongitude = value
        End Set
    End Property

    Public Property AverageRating() As Decimal
        Get
            If _averageRating = Decimal.MinValue Then
                Return 0
            Else
                Return _averageRating
            End If
        End Get
        Set(ByVal value As Decimal)
            _averageRating = value
        End Set
    End Property

    Public Property TotalRatings() As Integer
        Get
            ' Negative counts are reported as 0.
            If _totalRatings < 0 Then
                Return 0
            Else
                Return _totalRatings
            End If
        End Get
        Set(ByVal value As Integer)
            _totalRatings = value
        End Set
    End Property

    Public ReadOnly Property GPSCoordinates() As String
        Get
            Dim result As String
            ' A 0 in either coordinate counts as no location, so a point exactly on the equator or
            ' the prime meridian also gives "". Otherwise each absolute value is followed by a
            ' hemisphere letter: latitude -33.5 and longitude 151.25 give "33.5 S, 151.25 E".
            ' Decimal.ToString follows the current culture, so the decimal separator can vary.
            If (GPSLatitude = 0 Or GPSLongitude = 0) Then
                Return ""
            Else
                result = Math.Abs(GPSLatitude).ToString & " "
                If (GPSLatitude < 0) Then
                    result = result & "S"
                Else
                    result = result & "N"
                End If
                result = result & ", " & Math.Abs(GPSLongitude).ToString & " "
                If (GPSLongitude < 0) Then
                    result = result & "W"
                Else
                    result = result & "E"
                End If
                Return result
            End If
        End Get
    End Property

    Public ReadOnly Property SafeLink() As String
        Get
            ' Resolves _link in four ways. Empty gives "". An all-numeric value is turned into a
            ' page URL through NavigateURL. "FileID=n" looks up file n in the current portal and
            ' yields the portal home directory plus folder plus file name, or "" when no such file
            ' exists. Any other text is returned unchanged.
            If _link = "" Then
                Return ""
            ElseIf IsNumeric(_link) Then
                Return DotNetNuke.Common.Globals.NavigateURL(Integer.Parse(_link))
            ElseIf Left(_link, 7) = "FileID=" Then
                Dim objPortalSettings As DotNetNuke.Entities.Portals.PortalSettings = DotNetNuke.Entities.Portals.PortalController.GetCurrentPortalSettings()
                Dim objFileController As New FileController
                ' The id is the text after the 7-character "FileID=" prefix, so "FileID=42" looks
                ' up file 42.
                Dim fileId As Integer = Utility.SafeParse(_link.Substring(7))
                Dim fileInfo As FileInfo = objFileController.GetFileById(fileId, objPortalSettings.PortalId)
                If fileInfo Is Nothing Then Return ""
                Dim href As String = objPortalSettings.HomeDirectory & fileInfo.Folder & fileInfo.FileName
                Return href
            Else
                Return _link
            End If
        End Get
    End Property

    Public ReadOnly Property SafeTakenDate() As DateTime
        Get
            ' Nothing compares equal to the default DateTime, so an unset taken date falls back to
            ' the creation date.
            If _takenDate = Nothing Then
                Return _createdDate
            Else
                Return _takenDate
            End If
        End Get
    End Property

    Public ReadOnly Property DisplayDescription() As String
        Get
            ' _exifDescription acts as a template. Empty or Nothing shows the plain description.
            ' If it contains [DESCRIPTION], that marker is replaced by the description: "Sunset -
            ' [DESCRIPTION]" with "At the lake" gives "Sunset - At the lake". Otherwise the EXIF
            ' text replaces the description entirely. The raw fields are used here, so CRLF breaks
            ' are not normalized as they are in Description.
            If _exifDescription = "" Then
                Return _description
            ElseIf _exifDescription.IndexOf("[DESCRIPTION]") >= 0 Then
                Return _exifDescription.Replace("[DESCRIPTION]", _description)
            Else
                Return _exifDescription
            End If
        End Get
    End Property

    Public ReadOnly Property Tags() As ArrayList
        Get
            ' The first read loads this photo's tags by _itemId and caches them in _tags. Later
            ' reads return the same list object.
            If _tags Is Nothing Then
                _tags = TagController.ListByPhoto(_itemId)
            End If
            Return _tags
        End Get
    End Property

    Public Property TagChanged() As Boolean
        Get
            Return _tagChanged
        End Get
        Set(ByVal value As Boolean)
            _tagChanged = value
        End Set
    End Property

    Public Property TagString() As String
        Get
            Dim result As String = ""
            ' Joins the tag texts with ", " in list order and leaves commas inside a tag
            ' unescaped, unlike TagStringForEdit. Reading this can trigger the lazy load in Tags.
            For i As Integer = 0 To Tags.Count - 1
                Dim tagObj As TagInfo = CType(Tags(i), TagInfo)
                If result <> "" Then result &= ", "
                result &= tagObj.Tag
            Next
            Return result
        End Get
        Set(ByVal value As String)
            ' Nothing becomes "". Splitting "" yields one empty segment, which the length rule
            ' drops, so the result is an empty list.
            If value = Nothing Then value = ""
            ' Returns early when the unescaped input already equals the current joined text,
            ' leaving _tags and TagChanged untouched. The match is exact, so "red,blue" against
            ' the stored "red, blue" still rebuilds the list.
            If value.Replace("\,", ",") = TagString Then Exit Property
            ' Escaped commas are hidden behind a marker so the split on "," keeps them inside
            ' their segment. The marker turns back into ",", so the stored tag holds a plain
            ' comma.
            Dim temp As String = value.Replace("\,", "[SPACE]")
            Dim segments As String() = temp.Split(","c)
            ' The old list is discarded along with any loaded TagInfo fields such as ItemId. The
            ' new TagInfo objects carry only Tag.
            _tags = New ArrayList()
            For i As Integer = 0 To segments.Length - 1
                Dim tagObj As New TagInfo()
                Dim tagText As String
                If segments(i).IndexOf("[SPACE]") >= 0 Then
                    tagText = segments(i).Replace("[SPACE]", ",")
                Else
                    tagText = segments(i)
                End If
                tagObj.Tag = tagText.Trim()
                ' Tags shorter than two characters after trimming are dropped; duplicates are
                ' kept. "red, a, b\,c" gives "red" and "b,c". An empty value clears all tags.
                If tagObj.Tag.Length >= 2 Then _tags.Add(tagObj)
            Next
            ' Raised on every rebuild, even when trimming leaves the same tags as before.
            _tagChanged = True
        End Set
    End Property

    Public ReadOnly Property TagStringForEdit() As String
        Get
            Dim result As String = ""
            For i As Integer = 0 To Tags.Count - 1
                Dim tagObj As TagInfo = CType(Tags(i), TagInfo)
                If result <> "" Then result &= ", "
                ' Commas inside each tag are escaped as \, so the text can go back through the
                ' TagString setter intact. Tags "b,c" and "red" give "b\,c, red", which splits
                ' back into the same two tags.
                result &= tagObj.Tag.Replace(",", "\,")
            Next
            Return result
        End Get
    End Property

#Region " Multiple Media "

    Public Property MediaType() As Integer
        Get
            Return _mediaType
        End Get
        Set(ByVal Value As Integer)
            _mediaType = Value
        End Set
    End Property

    Public Property MediaWidth() As Integer
        Get
            Return _mediaWidth
        End Get
        Set(ByVal Value As Integer)
            _mediaWidth = Value
        End Set
    End Property

    Public Property MediaHeight() As Integer
        Get
            Return _mediaHeight
        End Get
        Set(ByVal Value As Integer)
            _mediaHeight = Value
        End Set
    End Property

    Public Property HtmlContent() As String
        Get
            Return _htmlContent
        End Get
        Set(ByVal Value As String)
            _htmlContent = Value
        End Set
    End Property

#End Region

#Region " Package "

    Public Property ResName() As String
        Get
            Return _resName
        End Get
        Set(ByVal value As String)
            _resName = value
        End Set
    End Property

    Public Property ResSize() As Integer
        Get
            Return _resSize
        End Get
        Set(ByVal value As Integer)
            _resSize = value
        End Set
    End Property

    Public Property ResOriginalName() As String
        Get
            Return _resOriginalName
        End Get
        Set(ByVal value As String)
            _resOriginalName = value
        End Set
    End Property

    Public Property ResContentType() As String
        Get
            Return _resContentType
        End Get
        Set(ByVal value As String)
            _resContentType = value
        End Set
    End Property

    Public Property ResPrice() As Decimal
        Get
            Return _resPrice
        End Get
        Set(ByVal value As Decimal)
            _resPrice = value
        End Set
    End Property

    Public Property ResCreatedDate() As DateTime
        Get
            Return _resCreatedDate
        End Get
        Set(ByVal value As DateTime)
            _resCreatedDate = value
        End Set
    End Property

    Public Property ResDownloads() As Integer
        Get
            Return _resDownloads
        End Get
        Set(ByVal value As Integer)
            _resDownloads = value
        End Set
    End Property

#End Region

#Region " AWS Properties "

    Public Property AWS_ResKey() As String
        Get
            Return _aws_resKey
        End Get
        Set(ByVal Value As String)
            _aws_resKey = Value
        End Set
    End Property

    Public Property AWS_Bucket() As String
        Get
            Return _aws_Bucket
        End Get
        Set(ByVal Value As String)
            _aws_Bucket = Value
        End Set
    End Property

    Public Property AWS_PhotoKey() As String
        Get
            Return _aws_PhotoKey
        End Get
        Set(ByVal Value As String)
            _aws_PhotoKey = Value
        End Set
    End Property

    Public Property AWS_ThumbKey() As String
        Get
            Return _aws_ThumbKey
        End Get
        Set(ByVal Value As String)
            _aws_ThumbKey = Value
        End Set
    End Property

#End Region

#End Region

End Class
