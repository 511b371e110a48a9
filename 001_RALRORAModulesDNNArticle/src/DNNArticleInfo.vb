' Holds one article row and its per-article extra field values. Because the class implements
' IHydratable, CBO can call Fill to copy reader columns into the properties, with KeyID standing
' for ItemId. Extra field values are stored as XML in ExtraFields. GetExtraValue and
' SetIntExtraValue both parse that XML into the private listval list once and reuse the list after
' that, and SetIntExtraValue writes the whole list back to ExtraFields. Whichever of the two runs
' first decides what listval holds: only the stored fields, or the module's field definitions
' merged with the stored values.
Imports System
Imports System.Collections.Generic
Imports System.Data
Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities.Profile
Imports DotNetNuke.Entities.Users
Imports DotNetNuke.Entities.Portals

Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Search
Imports DotNetNuke.Services.Localization

''' <summary>
''' Implementing IHydratable lets CBO fill instances through Fill and KeyID instead of matching
''' properties by reflection.
''' </summary>
<Serializable()> _
Public Class DNNArticleInfo
    Implements DotNetNuke.Entities.Modules.IHydratable
    Private _ModuleId As Integer
    Private _ItemId As Integer
    Private _Content As String
    Private _CreatedByUser As Integer
    Private _CreatedDate As DateTime
    Private _CreatedByUserName As String
    Private _CategoryID As Integer
    Private _CategoryName As String
    Private _URL As String
    Private _Title As String
    Private _Description As String
    Private _ViewOrder As Integer
    Private _ViewRoles As String
    Private _Clicks As Integer
    Private _VoteTotal As Integer
    Private _VoteNumber As Integer
    Private _CommentNumber As Integer
    Private _CommentNumber2 As Integer
    Private _ApprovedByUser As Integer
    Private _ApprovedDate As DateTime
    Private _IsApproved As Boolean
    Private _Tags As String
    Private _ExpireDate As DateTime
    Private _SEOTitle As String
    Private _SEODescription As String
    Private _SEOTags As String
    ''' <summary>
    ''' Holds the rating as Fill read it from the database; only the Rating property applies the
    ''' factor of 100.
    ''' </summary>
    Private _Rating As Double
    Private _Featured As Boolean
    ''' <summary>
    ''' Backs both ReleatedURL and RelatedURL, so setting either one changes what both return.
    ''' </summary>
    Private _ReleatedURL As String
    Private _ExtraFields As String
    Private _PublishDate As DateTime
    Private _PortalID As Integer
    Private _ModuleTitle As String
    Private _CategoryViewRoles As String

    Private _userdisplayName As String
    Private _useremail As String
    ''' <summary>
    ''' Stays at the DotNetNuke null date until it is set, and in that case the UpdateDate getter
    ''' returns CreatedDate instead.
    ''' </summary>
    Private _updatedate As DateTime
    Private _pagenumber As Integer
    Private _RelatedEntryID As Integer

    ''' <summary>
    ''' Cached parse of the extra fields, filled on first use by GetExtraValue or SetIntExtraValue.
    ''' Assigning ExtraFields directly does not clear it, so later lookups keep using the cached
    ''' list.
    ''' </summary>
    Private listval As List(Of ExtraFieldInfo)

    Public Property PortalID() As Integer
        Get
            Return _PortalID
        End Get
        Set(ByVal value As Integer)
            _PortalID = value
        End Set
    End Property

    Public Property ModuleId() As Integer
        Get
            Return _ModuleId
        End Get
        Set(ByVal value As Integer)
            _ModuleId = value
        End Set
    End Property

    Public Property ModuleTitle() As String
        Get
            Return _ModuleTitle
        End Get
        Set(ByVal value As String)
            _ModuleTitle = value
        End Set
    End Property

    Public Property ItemId() As Integer
        Get
            Return _ItemId
        End Get
        Set(ByVal value As Integer)
            _ItemId = value
        End Set
    End Property

    Public Property Content() As String
        Get
            Return _Content
        End Get
        Set(ByVal value As String)
            _Content = value
        End Set
    End Property

    Public Property CreatedByUser() As Integer
        Get
            Return _CreatedByUser
        End Get
        Set(ByVal value As Integer)
            _CreatedByUser = value
        End Set
    End Property

    Public Property CreatedDate() As DateTime
        Get
            Return _CreatedDate
        End Get
        Set(ByVal value As DateTime)
            _CreatedDate = value
        End Set
    End Property

    Public Property ExpireDate() As DateTime
        Get
            Return _ExpireDate
        End Get
        Set(ByVal value As DateTime)
            _ExpireDate = value
        End Set
    End Property

    Public Property CreatedByUserName() As String
        Get
            Return _CreatedByUserName
        End Get
        Set(ByVal value As String)
            _CreatedByUserName = value
        End Set
    End Property

    Public Property CategoryID() As Integer
        Get
            Return _CategoryID
        End Get
        Set(ByVal value As Integer)
            _CategoryID = value
        End Set
    End Property

    Public Property CategoryName() As String
        Get
            Return _CategoryName
        End Get
        Set(ByVal value As String)
            _CategoryName = value
        End Set
    End Property

    Public Property URL() As String
        Get
            Return _URL
        End Get
        Set(ByVal value As String)
            _URL = value
        End Set
    End Property
    Public Property Title() As String
        Get
            Return _Title
        End Get
        Set(ByVal value As String)
            _Title = value
        End Set
    End Property
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            _Description = value
        End Set
    End Property
    Public Property ViewOrder() As Integer
        Get
            Return _ViewOrder
        End Get
        Set(ByVal value As Integer)
            _ViewOrder = value
        End Set
    End Property
    Public Property ViewRoles() As String
        Get
            Return _ViewRoles
        End Get
        Set(ByVal value As String)
            _ViewRoles = value
        End Set
    End Property
    Public Property Clicks() As Integer
        Get
            Return _Clicks
        End Get
        Set(ByVal value As Integer)
            _Clicks = value
        End Set
    End Property
    Public Property VoteTotal() As Integer
        Get
            Return _VoteTotal
        End Get
        Set(ByVal value As Integer)
            _VoteTotal = value
        End Set
    End Property
    Public Property VoteNumber() As Integer
        Get
            Return _VoteNumber
        End Get
        Set(ByVal value As Integer)
            _VoteNumber = value
        End Set
    End Property
    Public Property CommentNumber() As Integer
        Get
            Return _CommentNumber
        End Get
        Set(ByVal value As Integer)
            _CommentNumber = value
        End Set
    End Property
    Public Property CommentNumber2() As Integer
        Get
            Return _CommentNumber2
        End Get
        Set(ByVal value As Integer)
            _CommentNumber2 = value
        End Set
    End Property


    Public Property ApprovedByUser() As Integer
        Get
            Return _ApprovedByUser
        End Get
        Set(ByVal value As Integer)
            _ApprovedByUser = value
        End Set
    End Property

    Public Property ApprovedDate() As DateTime
        Get
            Return _ApprovedDate
        End Get
        Set(ByVal value As DateTime)
            _ApprovedDate = value
        End Set
    End Property

    Public Property IsApproved() As Boolean
        Get
            Return _IsApproved
        End Get
        Set(ByVal value As Boolean)
            _IsApproved = value
        End Set
    End Property

    Public Property Tags() As String
        Get
            Return _Tags
        End Get
        Set(ByVal value As String)
            _Tags = value
        End Set
    End Property

    Public Property SEOTitle() As String
        Get
            Return _SEOTitle
        End Get
        Set(ByVal value As String)
            _SEOTitle = value
        End Set
    End Property

    Public Property SEODescription() As String
        Get
            Return _SEODescription
        End Get
        Set(ByVal value As String)
            _SEODescription = value
        End Set
    End Property
    Public Property SEOTags() As String
        Get
            Return _SEOTags
        End Get
        Set(ByVal value As String)
            _SEOTags = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the stored value times 100, and the setter divides its input by 100.
    ''' A stored 0.85 reads back as 85, and copying Rating into another object's Rating keeps it
    ''' 85.
    ''' </summary>
    Public Property Rating() As Double
        Get
            Return _Rating * 100
        End Get
        Set(ByVal value As Double)
            _Rating = value / 100
        End Set
    End Property
    Public Property Featured() As Boolean
        Get
            Return _Featured
        End Get
        Set(ByVal value As Boolean)
            _Featured = value
        End Set
    End Property

    Public Property ReleatedURL() As String
        Get
            Return _ReleatedURL
        End Get
        Set(ByVal value As String)
            _ReleatedURL = value
        End Set
    End Property
    ''' <summary>
    ''' Shares its backing field with ReleatedURL; Fill and Clone use this name.
    ''' </summary>
    Public Property RelatedURL() As String
        Get
            Return _ReleatedURL
        End Get
        Set(ByVal value As String)
            _ReleatedURL = value
        End Set
    End Property

    Public Property ExtraFields() As String
        Get
            Return _ExtraFields
        End Get
        Set(ByVal value As String)
            _ExtraFields = value
        End Set
    End Property

    Public Property PublishDate() As DateTime
        Get
            Return _PublishDate
        End Get
        Set(ByVal value As DateTime)
            _PublishDate = value
        End Set
    End Property

    Public Property CategoryViewRoles() As String
        Get
            Return _CategoryViewRoles
        End Get
        Set(ByVal value As String)
            _CategoryViewRoles = value
        End Set
    End Property

    Public Property UserDisplayName() As String
        Get
            Return _userdisplayName
        End Get
        Set(ByVal value As String)
            _userdisplayName = value
        End Set
    End Property

    Public Property UserEmail() As String
        Get
            Return _useremail
        End Get
        Set(ByVal value As String)
            _useremail = value
        End Set
    End Property
    Public Property UpdateDate() As DateTime
        Get
            ' Null.IsNull treats the DotNetNuke null date as unset, so a record with no update
            ' time reports its creation time.
            If Null.IsNull(_updatedate) Then
                Return _CreatedDate
            Else
                Return _updatedate
            End If
        End Get
        Set(ByVal value As DateTime)
            _updatedate = value
        End Set
    End Property

    Public Property PageNumber() As Integer
        Get
            Return _pagenumber
        End Get
        Set(ByVal value As Integer)
            _pagenumber = value
        End Set
    End Property

    Public Property RelatedEntryID() As Integer
        Get
            Return _RelatedEntryID
        End Get
        Set(ByVal value As Integer)
            _RelatedEntryID = value
        End Set
    End Property

    ''' <summary>
    ''' Sets one extra field and rewrites ExtraFields. On first use it loads the module's field
    ''' definitions with ExtraFieldController.GetByModules(ModuleId) and copies into them any values
    ''' already stored, so ModuleId must be set before the call. If GetExtraValue has already filled
    ''' listval, that load and merge are skipped and only the stored fields are used.
    ''' </summary>
    Public Sub SetIntExtraValue(fieldname As String, value As String, addfieldifnotexist As Boolean)
        Dim dc As New ExtraFieldController
        If listval Is Nothing Then
            listval = dc.GetByModules(ModuleId)

            ' VB compares Nothing equal to "", so a null ExtraFields also takes this branch and
            ' the module definitions are used as loaded.
            If ExtraFields = "" Then
            Else
                Dim listval2 As List(Of ExtraFieldInfo)
                Try
                    Dim sr As New IO.StringReader(ExtraFields)
                    Dim xslz As New System.Xml.Serialization.XmlSerializer(GetType(List(Of ExtraFieldInfo)))
                    listval2 = xslz.Deserialize(sr)
                Catch ex As Exception
                    listval2 = New List(Of ExtraFieldInfo)

                End Try

                ' Stored values are matched to definitions by Tag. A definition with no stored
                ' match keeps the value GetByModules gave it, and a stored field with no
                ' definition is dropped.
                For Each i2 As ExtraFieldInfo In listval2
                    For Each i3 In listval
                        If i2.Tag = i3.Tag Then
                            i3.MyData.Val = i2.MyData.Val
                        End If
                    Next

                Next
            End If


        End If

        Dim autofill As Boolean = False
        ' The lookup uses MyData.Tag and stops at the first match, so if two fields share a tag
        ' only the first gets the value.
        For Each i As ExtraFieldInfo In listval
            If i.MyData.Tag = fieldname Then
                i.MyData.Val = value
                autofill = True
                Exit For
            End If

        Next
        ' A missing field is created only when the caller asks for it; otherwise the value is
        ' discarded, but ExtraFields is still rewritten from listval.
        If autofill = False And addfieldifnotexist = True Then
            Dim ins As New ExtraFieldInfo
            ' A new field is defined as an integer from 0 to Int32.MaxValue, titled with its tag,
            ' and passed to dc.Add with this article's ModuleId before its value is set on the
            ' cached copy.
            ins.Type = "Integer"
            ins.MyData.IsInteger = True
            ins.MyData.Tag = fieldname
            ins.MyData.MaxValue = Int32.MaxValue.ToString
            ins.MyData.MinValue = "0"
            ins.MyData.Title = fieldname
            ins.ModuleID = ModuleId
            dc.Add(ins)
            ins.MyData.Val = value
            listval.Add(ins)

        End If
        ' The whole list is serialized, not just the changed field, so afterwards ExtraFields
        ' holds every entry in listval.
        ExtraFields = GetContent(listval)

    End Sub

    ''' <summary>
    ''' Serializes obj with an XmlSerializer built for its runtime type. For List(Of ExtraFieldInfo)
    ''' this gives the format that GetExtraValue and SetIntExtraValue deserialize.
    ''' </summary>
    Private Function GetContent(obj As Object) As String
        Dim xslz As New System.Xml.Serialization.XmlSerializer(obj.GetType)
        Dim strWriter As New System.Text.StringBuilder()
        Dim strXMLWriter As New IO.StringWriter(strWriter)
        xslz.Serialize(strXMLWriter, obj)
        Dim str As String = strWriter.ToString
        Return str
    End Function


    ''' <summary>
    ''' Returns the value of the first extra field whose MyData.Tag equals fieldname. It returns an
    ''' empty string when ExtraFields is empty or Nothing, cannot be parsed, or has no such field.
    ''' The XML is parsed only once, and later calls search the cached listval.
    ''' </summary>
    Public Function GetExtraValue(fieldname As String) As String
        If ExtraFields = "" Then
        Else
            Try
                If listval Is Nothing Then
                    Dim sr As New IO.StringReader(ExtraFields)
                    Dim xslz As New System.Xml.Serialization.XmlSerializer(GetType(List(Of ExtraFieldInfo)))
                    listval = xslz.Deserialize(sr)
                End If

                If listval Is Nothing Then
                Else
                    For Each i As ExtraFieldInfo In listval
                        If i.MyData.Tag = fieldname Then
                            Return i.MyData.Val
                        End If

                    Next
                End If

                Return ""
            Catch ex As Exception
                Return ""
            End Try
        End If

        Return ""
    End Function

    Public Function DisableComment() As Boolean
        ' Only the exact string "1" disables comments; "0", "true", an empty value or a missing
        ' field all give False.
        If GetExtraValue("DisableComment") = "1" Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Copies only the editable text fields. ItemId, ModuleId, dates, counters, category and
    ''' approval fields keep their defaults, and the cached listval is not copied, so the clone
    ''' parses ExtraFields again when needed.
    ''' </summary>
    Public Function Clone() As DNNArticleInfo
        Dim r1 As New DNNArticleInfo
        With r1
            .Title = Title
            .Description = Description
            .Content = Content
            .ViewRoles = ViewRoles
            .SEODescription = SEODescription
            .SEOTags = SEOTags
            .SEOTitle = SEOTitle
            .ExtraFields = ExtraFields
            .URL = URL
            .RelatedURL = RelatedURL
        End With
        Return r1

    End Function

    ''' <summary>
    ''' Null.SetNull returns the column value, or the DotNetNuke null value for the property's type
    ''' when the column is DBNull. Every column named here must be present in the reader.
    ''' ModuleTitle, CategoryViewRoles, CommentNumber2 and PageNumber are never read and keep their
    ''' defaults.
    ''' </summary>
    Public Sub Fill(dr As IDataReader) Implements DotNetNuke.Entities.Modules.IHydratable.Fill

        ItemId = Convert.ToInt32(Null.SetNull(dr("ItemID"), ItemId))
        ModuleId = Convert.ToInt32(Null.SetNull(dr("ModuleId"), ModuleId))
        PortalID = Convert.ToInt32(Null.SetNull(dr("PortalID"), PortalID))
        Title = Convert.ToString(Null.SetNull(dr("Title"), Title))
        Description = Convert.ToString(Null.SetNull(dr("Description"), Description))
        Content = Convert.ToString(Null.SetNull(dr("Content"), Content))
        SEODescription = Convert.ToString(Null.SetNull(dr("SEODescription"), SEODescription))
        SEOTags = Convert.ToString(Null.SetNull(dr("SEOTags"), SEOTags))
        SEOTitle = Convert.ToString(Null.SetNull(dr("SEOTitle"), SEOTitle))
        ViewRoles = Convert.ToString(Null.SetNull(dr("ViewRoles"), ViewRoles))
        ExtraFields = Convert.ToString(Null.SetNull(dr("ExtraFields"), ExtraFields))
        URL = Convert.ToString(Null.SetNull(dr("URL"), URL))
        ' The column is spelled ReleatedURL but the property written is RelatedURL; both
        ' properties share one field.
        RelatedURL = Convert.ToString(Null.SetNull(dr("ReleatedURL"), ReleatedURL))
        UserDisplayName = Convert.ToString(Null.SetNull(dr("UserDisplayName"), UserDisplayName))

        CreatedByUser = Convert.ToInt32(Null.SetNull(dr("CreatedByUser"), CreatedByUser))

        CreatedByUserName = CType(Null.SetNull(dr("CreatedByUserName"), CreatedByUserName), String)
        UserEmail = CType(Null.SetNull(dr("UserEmail"), UserEmail), String)
        Tags = CType(Null.SetNull(dr("Tags"), Tags), String)
        CategoryName = CType(Null.SetNull(dr("CategoryName"), CategoryName), String)

        IsApproved = CType(Null.SetNull(dr("IsApproved"), IsApproved), Boolean)
        Featured = CType(Null.SetNull(dr("Featured"), Featured), Boolean)

        PublishDate = Convert.ToDateTime(Null.SetNull(dr("PublishDate"), PublishDate))
        ExpireDate = Convert.ToDateTime(Null.SetNull(dr("ExpireDate"), ExpireDate))
        ' UpdateDate is set before CreatedDate, but its getter reads _CreatedDate at call time, so
        ' a null update date still reports the creation date once Fill has finished.
        UpdateDate = Convert.ToDateTime(Null.SetNull(dr("UpdateDate"), UpdateDate))
        ApprovedDate = Convert.ToDateTime(Null.SetNull(dr("ApprovedDate"), ApprovedDate))
        CreatedDate = Convert.ToDateTime(Null.SetNull(dr("CreatedDate"), CreatedDate))


        CategoryID = Convert.ToInt32(Null.SetNull(dr("CategoryID"), CategoryID))
        ViewOrder = Convert.ToInt32(Null.SetNull(dr("ViewOrder"), ViewOrder))
        Clicks = Convert.ToInt32(Null.SetNull(dr("Clicks"), Clicks))
        VoteNumber = Convert.ToInt32(Null.SetNull(dr("VoteNumber"), VoteNumber))
        VoteTotal = Convert.ToInt32(Null.SetNull(dr("VoteTotal"), VoteTotal))
        CommentNumber = Convert.ToInt32(Null.SetNull(dr("CommentNumber"), CommentNumber))
        ApprovedByUser = Convert.ToInt32(Null.SetNull(dr("ApprovedByUser"), ApprovedByUser))

        ' Writes the field directly and skips the setter's division by 100, so a stored 0.9 later
        ' reads back as Rating 90.
        _Rating = Convert.ToDouble(Null.SetNull(dr("Rating"), _Rating))
        RelatedEntryID = Convert.ToInt32(Null.SetNull(dr("RelatedEntryID"), RelatedEntryID))

    End Sub


    ''' <summary>
    ''' The key CBO uses for IHydratable; it is an alias for ItemId, so setting either one changes
    ''' both.
    ''' </summary>
    Public Property KeyID() As Integer Implements DotNetNuke.Entities.Modules.IHydratable.KeyID
        Get
            Return ItemId
        End Get
        Set(ByVal value As Integer)
            ItemId = value
        End Set
    End Property


End Class
