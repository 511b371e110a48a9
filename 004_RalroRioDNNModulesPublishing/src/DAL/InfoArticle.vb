Imports DotNetNuke.Common.Utilities

Namespace DAL

#Region " InfoArticles Class "

   ''' <summary>
   ''' Serializable article record inheriting InfoObjectBase. Besides its own columns it carries
   ''' generic extension slots (ten strings, five dates, five booleans, five big strings, five
   ''' integers). The content-type properties further down reuse those slots under type-specific
   ''' names.
   ''' </summary>
   <System.Serializable()> _
Public Class InfoArticle
    Inherits InfoObjectBase


#Region " Private Members "
   ''' <summary>
   ''' Backs both ArticleID and the IID identifier. The parameterless constructor leaves it at 0,
   ''' while New(True) sets -1, so the two construction paths give different "unassigned" values.
   ''' </summary>
   Dim _ArticleID As Integer
   ''' <summary>
   ''' Like the user IDs below, this starts at -1 only under New(True) and is 0 otherwise.
   ''' </summary>
   Dim _PortalID As Integer
   Dim _CreatedByUserID As Integer
   Dim _CurrentOwnerUserID As Integer
   ''' <summary>
   ''' Under the parameterless constructor this stays at the default Date, the minimum value, until
   ''' a caller or loader assigns it.
   ''' </summary>
   Dim _CreatedDate As Date
   ''' <summary>
   ''' Strings stay Nothing unless New(True) runs or a setter is called, so code reading a record
   ''' built with New() must allow for Nothing.
   ''' </summary>
   Dim _Title As String
   Dim _SubTitle As String
   Dim _Description As String
   ''' <summary>
   ''' Approved, Featured and Deleted are independent flags. Nothing in this class makes one depend
   ''' on another or on the publish and expire dates.
   ''' </summary>
   Dim _Approved As Boolean
   Dim _Featured As Boolean
   ''' <summary>
   ''' ArticleText, the non-HTML content and PostedArticleText are stored separately, and no
   ''' property here derives one from another.
   ''' </summary>
   Dim _ArticleText As String
   Dim _ArticleTextOptions As String
   Dim _NonHtmlContent As String
   Dim _NonHtmlContentOption As String
   Dim _PostedArticleText As String
   Dim _ImageFile As String
   ''' <summary>
   ''' No property here increments this counter or NumberOfEmails, NumberOfComments or
   ''' NumberOfRecommendations. Callers set the whole value, and the setters accept any integer,
   ''' negatives included.
   ''' </summary>
   Dim _NumberOfViews As Integer
   Dim _ModuleID As Integer
   Dim _PublishedByUserID As Integer
   Dim _PublishDate As Date
   ''' <summary>
   ''' Nothing in this class compares ExpireDate with PublishDate, so an expiry earlier than
   ''' publication is stored as given.
   ''' </summary>
   Dim _ExpireDate As Date
   Dim _LastModifiedDate As Date
   Dim _SearchKeyWords As String
   ''' <summary>
   ''' DirectToPDF and PdfFileName are independent: setting the flag neither requires nor fills a
   ''' file name.
   ''' </summary>
   Dim _DirectToPDF As Boolean
   Dim _PdfFileName As String
   ''' <summary>
   ''' CustomAuthorship does not gate Authorship here, and both values are stored whatever the other
   ''' holds.
   ''' </summary>
   Dim _CustomAuthorship As Boolean
   Dim _Authorship As String
   Dim _ContributorLabel As String
   Dim _IssueToPublishUnder As Integer 'NA = -1 , Active Issue = -2, Date bound or specific
   ''' <summary>
   ''' IssueIsActive and ActiveIssueRequired are plain flags, and nothing here ties them to
   ''' IssueToPublishUnder.
   ''' </summary>
   Dim _IssueIsActive As Boolean
   ''' <summary>
   ''' New(True) sets -1, and the parameterless constructor leaves 0.
   ''' </summary>
   Dim _MediaType As Integer
   Dim _ActiveIssueRequired As Boolean
   ''' <summary>
   ''' Decimal keeps the running mean from UpdateAverageRating free of binary rounding, for example
   ''' an exact 3.5.
   ''' </summary>
   Dim _AverageRating As Decimal
   ''' <summary>
   ''' The SEO fields back two sets of properties, the SEO ones and the overriding Se members, so
   ''' writing through either set changes what the other returns.
   ''' </summary>
   Dim _SEOModified As Boolean
   Dim _SEOTitle As String
   Dim _URLTitle As String
   Dim _SEODescription As String
   Dim _SEOKeywords As String
   Dim _CalloutEnabled As Boolean
   Dim _LeadGenerationEnabled As Boolean
   ''' <summary>
   ''' The two templates are stored only, and no property in this class chooses between them.
   ''' </summary>
   Dim _AuthorizedUserTemplate As String
   Dim _UnauthorizedUserTemplate As String
   Dim _Deleted As Boolean
   Dim _NumberOfEmails As Integer
   Dim _NumberOfComments As Integer
   ''' <summary>
   ''' Under New(True) these three start True. Under New() or New(False) they start False, so the
   ''' result of a display check depends on which constructor ran.
   ''' </summary>
   Dim _DisplayRelatedArticlesType1 As Boolean
   Dim _DisplayRelatedArticlesType2 As Boolean
   Dim _DisplayRelatedArticlesType3 As Boolean
   ''' <summary>
   ''' New(True) stamps this with the current time, and New() leaves the minimum Date.
   ''' </summary>
   Dim _LastCalloutInjectDate As Date
   Dim _NumberOfRecommendations As Integer
   ''' <summary>
   ''' Held as text rather than an integer, so it can keep identifiers in any form.
   ''' </summary>
   Dim _LegacyArticleID As String
   ''' <summary>
   ''' Backs a property that overrides the base class member. New(True) sets -1, and New() leaves 0.
   ''' </summary>
   Dim _DetailTabID As Integer
     ''' <summary>
     ''' The social-network fields are plain values, and nothing here links the Submitted,
     ''' SubmitPending and SubmittedTo fields to one another.
     ''' </summary>
     Dim _SNHost As String
     Dim _SNFacebookText As String
     Dim _SNFacebookSubmitted As Boolean
     Dim _SNFacebookSubmitPending As Boolean
     Dim _SNFacebookSubmittedTo As String
     Dim _SNFacebookSubmitByProfile As Boolean
     Dim _SNTwitterText As String
     Dim _SNTwitterSubmitted As Boolean
     Dim _SNTwitterSubmitPending As Boolean
     ''' <summary>
     ''' This is the value the extension slot aliases depend on. It reads -1 after the parameterless
     ''' constructor or New(True), but 0 after New(False).
     ''' </summary>
     Dim _ContentTypeID As Integer
     ''' <summary>
     ''' Only the parameterless constructor sets this to -1. New(True) and New(False) both leave it
     ''' at 0.
     ''' </summary>
     Dim _RalroRioModuleID As Integer
     Dim _MainCategoryID As Integer
     ''' <summary>
     ''' Only its own property reads or writes this in this class.
     ''' </summary>
     Dim _RequiredAuthorizationForList As Boolean
     ''' <summary>
     ''' Empty under New(True) and Nothing under the other constructors.
     ''' </summary>
     Dim _Locale As String
     ''' <summary>
     ''' These generic slots take their meaning from ContentTypeID. Several named properties below
     ''' read and write the same slot, so only one content type's meaning can hold for a record at a
     ''' time.
     ''' </summary>
     Dim _ExtensionString1 As String
     Dim _ExtensionString2 As String
     Dim _ExtensionString3 As String
     Dim _ExtensionString4 As String
     Dim _ExtensionString5 As String
     Dim _ExtensionString6 As String
     Dim _ExtensionString7 As String
     Dim _ExtensionString8 As String
     Dim _ExtensionString9 As String
     Dim _ExtensionString10 As String
     Dim _ExtensionDate1 As Date
     Dim _ExtensionDate2 As Date
     Dim _ExtensionDate3 As Date
     Dim _ExtensionDate4 As Date
     Dim _ExtensionDate5 As Date
     Dim _ExtensionBool1 As Boolean
     Dim _ExtensionBool2 As Boolean
     Dim _ExtensionBool3 As Boolean
     Dim _ExtensionBool4 As Boolean
     Dim _ExtensionBool5 As Boolean
     Dim _ExtensionBigString1 As String
     Dim _ExtensionBigString2 As String
     Dim _ExtensionBigString3 As String
     Dim _ExtensionBigString4 As String
     Dim _ExtensionBigString5 As String
     Dim _ExtensionInteger1 As Integer
     Dim _ExtensionInteger2 As Integer
     Dim _ExtensionInteger3 As Integer
     Dim _ExtensionInteger4 As Integer
     Dim _ExtensionInteger5 As Integer
     ''' <summary>
     ''' -1 after the parameterless constructor or New(True), and 0 after New(False).
     ''' </summary>
     Dim _SiblingID As Integer
#End Region

   ''' <summary>
   ''' Leaves every field at its type default (Nothing strings, zero numbers, False flags, the
   ''' default Date). The exception is the four IDs below, which start at -1, the value this class
   ''' uses for "no reference".
   ''' </summary>
   Public Sub New()
      ' Only these four IDs are set here. ArticleID, PortalID and the user IDs keep 0, unlike
      ' under New(True).
      _ContentTypeID = -1
      _RalroRioModuleID = -1
      _MainCategoryID = -1
      _SiblingID = -1
   End Sub
   ''' <summary>
   ''' With initialize False nothing is assigned here, not even the four -1 IDs set by the
   ''' parameterless constructor, so ContentTypeID, MainCategoryID and SiblingID read 0. With True,
   ''' strings become empty rather than Nothing, IDs become -1 and counters 0. RalroRioModuleID and
   ''' the two SubmitPending flags are not assigned in either case and keep their defaults (0 and
   ''' False).
   ''' </summary>
   Public Sub New(ByVal initialize As Boolean)
      ' The False branch does nothing, so New(False) gives a record with every field at its type
      ' default.
      If initialize Then
         ' -1 marks an unassigned ID. It is the same value the parameterless constructor gives the
         ' four IDs it sets.
         _ArticleID = -1
         _PortalID = -1
         _CreatedByUserID = -1
         _CurrentOwnerUserID = -1
         ' Each date reads the clock separately, so the date fields set here can differ by the
         ' time between these lines.
         _CreatedDate = Date.Now
         ' Empty strings rather than Nothing let callers concatenate or measure these values
         ' without a null check.
         _Title = ""
         _SubTitle = ""
         _Description = ""
         _Approved = False
         _Featured = False
         _ArticleText = ""
         _ArticleTextOptions = ""

         _NonHtmlContent = ""
         _NonHtmlContentOption = ""
         _PostedArticleText = ""
         _ImageFile = ""
         ' Counters start at 0. Only IDs, IssueToPublishUnder and MediaType take -1.
         _NumberOfViews = 0
         _ModuleID = -1
         _PublishedByUserID = -1
         ' Publish and expire dates both start at the current time. Until ExpireDate is set, a
         ' record built this way has its expiry at or just after its publish moment.
         _PublishDate = Date.Now
         _ExpireDate = Date.Now
         _LastModifiedDate = Date.Now
         _SearchKeyWords = ""
         _DirectToPDF = False
         _PdfFileName = ""
         _CustomAuthorship = False
         _Authorship = ""
         _ContributorLabel = ""
         ' Starts at -1 rather than the type default 0 that the other constructors leave.
         _IssueToPublishUnder = -1
         _IssueIsActive = False
         ' MediaType uses the same -1 start as the IDs.
         _MediaType = -1
         _ActiveIssueRequired = False
         ' The literal is a Double that is converted to Decimal, giving an exact 0 as the starting
         ' mean.
         _AverageRating = 0.0
         _SEOModified = False
         _SEOTitle = ""
         _URLTitle = ""
         _SEODescription = ""
         _SEOKeywords = ""
         _CalloutEnabled = False
         _LeadGenerationEnabled = False
         _AuthorizedUserTemplate = ""
         _UnauthorizedUserTemplate = ""
         _Deleted = False
         _NumberOfEmails = 0
         _NumberOfComments = 0
         ' The three related-article displays start switched on, unlike the other flags here,
         ' which start False.
         _DisplayRelatedArticlesType1 = True
         _DisplayRelatedArticlesType2 = True
         _DisplayRelatedArticlesType3 = True
         ' Set to the current time like the other dates in this branch. Afterwards only the setter
         ' changes it.
         _LastCalloutInjectDate = Date.Now
         _NumberOfRecommendations = 0
         _LegacyArticleID = ""
         ' Takes the same -1 as the other IDs, through the field behind the overriding
         ' DetailTabID.
         _DetailTabID = -1
           _SNHost = ""
           _SNFacebookText = ""
           _SNFacebookSubmitted = False
           _SNFacebookSubmittedTo = ""
           _SNFacebookSubmitByProfile = False
           _SNTwitterText = ""
           _SNTwitterSubmitted = False
           ' ContentTypeID and MainCategoryID are set back to -1, matching the parameterless
           ' constructor, while RalroRioModuleID is left out of this list.
           _ContentTypeID = -1
           _MainCategoryID = -1
           _RequiredAuthorizationForList = False
           _Locale = ""
              ' Every extension string slot starts empty, including the slots no alias uses, so an
              ' alias such as LocationCountry reads "" rather than Nothing.
              _ExtensionString1 = ""
              _ExtensionString2 = ""
              _ExtensionString3 = ""
              _ExtensionString4 = ""
              _ExtensionString5 = ""
              _ExtensionString6 = ""
              _ExtensionString7 = ""
              _ExtensionString8 = ""
              _ExtensionString9 = ""
              _ExtensionString10 = ""
              ' Nothing on a value type yields its default. These dates become the minimum Date
              ' and the integers below become 0, not a null.
              _ExtensionDate1 = Nothing
              _ExtensionDate2 = Nothing
              _ExtensionDate3 = Nothing
              _ExtensionDate4 = Nothing
              _ExtensionDate5 = Nothing
              ' Extension flags start False, so EventIsRecurring reads False on a new record.
              _ExtensionBool1 = False
              _ExtensionBool2 = False
              _ExtensionBool3 = False
              _ExtensionBool4 = False
              _ExtensionBool5 = False
              ' Big string slots start empty, so the location map, website and Facebook aliases
              ' read "".
              _ExtensionBigString1 = ""
              _ExtensionBigString2 = ""
              _ExtensionBigString3 = ""
              _ExtensionBigString4 = ""
              _ExtensionBigString5 = ""
              _ExtensionInteger1 = Nothing
              _ExtensionInteger2 = Nothing
              _ExtensionInteger3 = Nothing
              _ExtensionInteger4 = Nothing
              _ExtensionInteger5 = Nothing
              ' SiblingID returns to -1, matching the parameterless constructor.
              _SiblingID = -1

      End If
   End Sub

#Region " Public Properties "

   ''' <summary>
   ''' Setting this also changes IID, which returns the same field as text.
   ''' </summary>
   Public Property ArticleID() As Integer
      Get
         Return _ArticleID
      End Get
      Set(ByVal Value As Integer)
         _ArticleID = Value
      End Set
   End Property

   Public Property PortalID() As Integer
      Get
         Return _PortalID
      End Get
      Set(ByVal Value As Integer)
         _PortalID = Value
      End Set
   End Property

   Public Property CreatedByUserID() As Integer
      Get
         Return _CreatedByUserID
      End Get
      Set(ByVal Value As Integer)
         _CreatedByUserID = Value
      End Set
   End Property

   Public Property CurrentOwnerUserID() As Integer
      Get
         Return _CurrentOwnerUserID
      End Get
      Set(ByVal Value As Integer)
         _CurrentOwnerUserID = Value
      End Set
   End Property

   Public Property CreatedDate() As Date
      Get
         Return _CreatedDate
      End Get
      Set(ByVal Value As Date)
         _CreatedDate = Value
      End Set
   End Property

   ''' <summary>
   ''' IText returns this same field, so changing the title changes the display text.
   ''' </summary>
   Public Property Title() As String
      Get
         Return _Title
      End Get
      Set(ByVal Value As String)
         _Title = Value
      End Set
   End Property

   Public Property SubTitle() As String
      Get
         Return _SubTitle
      End Get
      Set(ByVal Value As String)
         _SubTitle = Value
      End Set
   End Property

   Public Property Description() As String
      Get
         Return _Description
      End Get
      Set(ByVal Value As String)
         _Description = Value
      End Set
   End Property

   Public Property Approved() As Boolean
      Get
         Return _Approved
      End Get
      Set(ByVal Value As Boolean)
         _Approved = Value
      End Set
   End Property

  Public Property RequiredAuthorizationForList() As Boolean
    Get
      Return _RequiredAuthorizationForList
    End Get
    Set(ByVal Value As Boolean)
      _RequiredAuthorizationForList = Value
    End Set
  End Property

   Public Property Featured() As Boolean
      Get
         Return _Featured
      End Get
      Set(ByVal Value As Boolean)
         _Featured = Value
      End Set
   End Property

   Public Property ArticleText() As String
      Get
         Return _ArticleText
      End Get
      Set(ByVal Value As String)
         _ArticleText = Value
      End Set
   End Property
   Public Property ArticleTextOptions() As String
      Get
         Return _ArticleTextOptions
      End Get
      Set(ByVal Value As String)
         _ArticleTextOptions = Value
      End Set
   End Property
   Public Property NonHtmlContent() As String
      Get
         Return _NonHtmlContent
      End Get
      Set(ByVal Value As String)
         _NonHtmlContent = Value
      End Set
   End Property
   Public Property NonHtmlContentOption() As String
      Get
         Return _NonHtmlContentOption
      End Get
      Set(ByVal Value As String)
         _NonHtmlContentOption = Value
      End Set
   End Property
   Public Property PostedArticleText() As String
      Get
         Return _PostedArticleText
      End Get
      Set(ByVal Value As String)
         _PostedArticleText = Value
      End Set
   End Property

   Public Property ImageFile() As String
      Get
         Return _ImageFile
      End Get
      Set(ByVal Value As String)
         _ImageFile = Value
      End Set
   End Property

   Public Property NumberOfViews() As Integer
      Get
         Return _NumberOfViews
      End Get
      Set(ByVal Value As Integer)
         _NumberOfViews = Value
      End Set
   End Property

   Public Property ModuleID() As Integer
      Get
         Return _ModuleID
      End Get
      Set(ByVal Value As Integer)
         _ModuleID = Value
      End Set
   End Property

   Public Property PublishedByUserID() As Integer
      Get
         Return _PublishedByUserID
      End Get
      Set(ByVal Value As Integer)
         _PublishedByUserID = Value
      End Set
   End Property

   ''' <summary>
   ''' Assigned as given. Nothing here keeps it before ExpireDate.
   ''' </summary>
   Public Property PublishDate() As Date
      Get
         Return _PublishDate
      End Get
      Set(ByVal Value As Date)
         _PublishDate = Value
      End Set
   End Property

   Public Property ExpireDate() As Date
      Get
         Return _ExpireDate
      End Get
      Set(ByVal Value As Date)
         _ExpireDate = Value
      End Set
   End Property

   Public Property LastModifiedDate() As Date
      Get
         Return _LastModifiedDate
      End Get
      Set(ByVal Value As Date)
         _LastModifiedDate = Value
      End Set
   End Property

   Public Property SearchKeyWords() As String
      Get
         Return _SearchKeyWords
      End Get
      Set(ByVal Value As String)
         _SearchKeyWords = Value
      End Set
   End Property

   Public Property DirectToPDF() As Boolean
      Get
         Return _DirectToPDF
      End Get
      Set(ByVal Value As Boolean)
         _DirectToPDF = Value
      End Set
   End Property

   Public Property PdfFileName() As String
      Get
         Return _PdfFileName
      End Get
      Set(ByVal Value As String)
         _PdfFileName = Value
      End Set
   End Property

   Public Property CustomAuthorship() As Boolean
      Get
         Return _CustomAuthorship
      End Get
      Set(ByVal Value As Boolean)
         _CustomAuthorship = Value
      End Set
   End Property

   Public Property Authorship() As String
      Get
         Return _Authorship
      End Get
      Set(ByVal Value As String)
         _Authorship = Value
      End Set
   End Property

   Public Property ContributorLabel() As String
      Get
         Return _ContributorLabel
      End Get
      Set(ByVal Value As String)
         _ContributorLabel = Value
      End Set
   End Property

   ''' <summary>
   ''' Accepts any integer, and the special values noted on the field are not checked here.
   ''' </summary>
   Public Property IssueToPublishUnder() As Integer
      Get
         Return _IssueToPublishUnder
      End Get
      Set(ByVal Value As Integer)
         _IssueToPublishUnder = Value
      End Set
   End Property

   Public Property IssueIsActive() As Boolean
      Get
         Return _IssueIsActive
      End Get
      Set(ByVal Value As Boolean)
         _IssueIsActive = Value
      End Set
   End Property
   Public Property MediaType() As Integer
      Get
         Return _MediaType
      End Get
      Set(ByVal Value As Integer)
         _MediaType = Value
      End Set
   End Property
   Public Property ActiveIssueRequired() As Boolean
      Get
         Return _ActiveIssueRequired
      End Get
      Set(ByVal Value As Boolean)
         _ActiveIssueRequired = Value
      End Set
   End Property

   ''' <summary>
   ''' The getter and setter differ on negatives. Example: setting -2 stores -2, but reading returns
   ''' 0. UpdateAverageRating reads through this getter and writes through the setter.
   ''' </summary>
   Public Property AverageRating() As Decimal
      Get
         ' A negative stored average reads as 0, so callers and UpdateAverageRating only ever see
         ' a value of zero or more. The setter still stores negatives as given.
         If _AverageRating >= 0 Then
            Return _AverageRating
         Else
            Return 0
         End If
      End Get
      Set(ByVal Value As Decimal)
         _AverageRating = Value
      End Set
   End Property
   ''' <summary>
   ''' Shares its field with SeModified.
   ''' </summary>
   Public Property SEOModified() As Boolean
      Get
         Return _SEOModified
      End Get
      Set(ByVal Value As Boolean)
         _SEOModified = Value
      End Set
   End Property
   ''' <summary>
   ''' Shares its field with SeTitle.
   ''' </summary>
   Public Property SEOTitle() As String
      Get
         Return _SEOTitle
      End Get
      Set(ByVal Value As String)
         _SEOTitle = Value
      End Set
   End Property
   ''' <summary>
   ''' Shares its field with SeUrlTitle.
   ''' </summary>
   Public Property URLTitle() As String
      Get
         Return _URLTitle
      End Get
      Set(ByVal Value As String)
         _URLTitle = Value
      End Set
   End Property

   ''' <summary>
   ''' Shares its field with SeDescription.
   ''' </summary>
   Public Property SEODescription() As String
      Get
         Return _SEODescription
      End Get
      Set(ByVal Value As String)
         _SEODescription = Value
      End Set
   End Property
   ''' <summary>
   ''' Shares its field with SeKeywords.
   ''' </summary>
   Public Property SEOKeywords() As String
      Get
         Return _SEOKeywords
      End Get
      Set(ByVal Value As String)
         _SEOKeywords = Value
      End Set
   End Property
   Public Property CalloutEnabled() As Boolean
      Get
         Return _CalloutEnabled
      End Get
      Set(ByVal Value As Boolean)
         _CalloutEnabled = Value
      End Set
   End Property
   Public Property LeadGenerationEnabled() As Boolean
      Get
         Return _LeadGenerationEnabled
      End Get
      Set(ByVal Value As Boolean)
         _LeadGenerationEnabled = Value
      End Set
   End Property
   Public Property AuthorizedUserTemplate() As String
      Get
         Return _AuthorizedUserTemplate
      End Get
      Set(ByVal Value As String)
         _AuthorizedUserTemplate = Value
      End Set
   End Property
   Public Property UnauthorizedUserTemplate() As String
      Get
         Return _UnauthorizedUserTemplate
      End Get
      Set(ByVal Value As String)
         _UnauthorizedUserTemplate = Value
      End Set
   End Property
   Public Property Deleted() As Boolean
      Get
         Return _Deleted
      End Get
      Set(ByVal Value As Boolean)
         _Deleted = Value
      End Set
   End Property

   Public Property NumberOfEmails() As Integer
      Get
         Return _NumberOfEmails
      End Get
      Set(ByVal Value As Integer)
         _NumberOfEmails = Value
      End Set
   End Property
   Public Property NumberOfComments() As Integer
      Get
         Return _NumberOfComments
      End Get
      Set(ByVal Value As Integer)
         _NumberOfComments = Value
      End Set
   End Property
   Public Property DisplayRelatedArticlesType1() As Boolean
      Get
         Return _DisplayRelatedArticlesType1
      End Get
      Set(ByVal Value As Boolean)
         _DisplayRelatedArticlesType1 = Value
      End Set
   End Property
   Public Property DisplayRelatedArticlesType2() As Boolean
      Get
         Return _DisplayRelatedArticlesType2
      End Get
      Set(ByVal Value As Boolean)
         _DisplayRelatedArticlesType2 = Value
      End Set
   End Property
   Public Property DisplayRelatedArticlesType3() As Boolean
      Get
         Return _DisplayRelatedArticlesType3
      End Get
      Set(ByVal Value As Boolean)
         _DisplayRelatedArticlesType3 = Value
      End Set
   End Property
   Public Property LastCalloutInjectDate() As Date
      Get
         Return _LastCalloutInjectDate
      End Get
      Set(ByVal Value As Date)
         _LastCalloutInjectDate = Value
      End Set
   End Property
   Public Property NumberOfRecommendations() As Integer
      Get
         Return _NumberOfRecommendations
      End Get
      Set(ByVal Value As Integer)
         _NumberOfRecommendations = Value
      End Set
   End Property
   Public Property LegacyArticleID() As String
      Get
         Return _LegacyArticleID
      End Get
      Set(ByVal Value As String)
         _LegacyArticleID = Value
      End Set
   End Property
    ''' <summary>
    ''' Overrides the base class DetailTabID, and the value lives in this class's own field.
    ''' </summary>
    Public Overrides Property DetailTabID() As Integer
        Get
            Return _DetailTabID
        End Get
        Set(ByVal Value As Integer)
            _DetailTabID = Value
        End Set
    End Property

    Public Property SNHost() As String
        Get
            Return _SNHost
        End Get
        Set(ByVal value As String)
            _SNHost = value
        End Set
    End Property

    Public Property SNFacebookText() As String
        Get
            Return _SNFacebookText
        End Get
        Set(ByVal value As String)
            _SNFacebookText = value
        End Set
    End Property

    Public Property SNFacebookSubmitted() As Boolean
        Get
            Return _SNFacebookSubmitted
        End Get
        Set(ByVal value As Boolean)
            _SNFacebookSubmitted = value
        End Set
    End Property

    ''' <summary>
    ''' Neither constructor sets this, so it reads False until assigned. The same holds for
    ''' SNTwitterSubmitPending.
    ''' </summary>
    Public Property SNFacebookSubmitPending() As Boolean
        Get
            Return _SNFacebookSubmitPending
        End Get
        Set(ByVal value As Boolean)
            _SNFacebookSubmitPending = value
        End Set
    End Property

    Public Property SNFacebookSubmittedTo() As String
        Get
            Return _SNFacebookSubmittedTo
        End Get
        Set(ByVal value As String)
            _SNFacebookSubmittedTo = value
        End Set
    End Property

    Public Property SNFacebookSubmitByProfile() As Boolean
        Get
            Return _SNFacebookSubmitByProfile
        End Get
        Set(ByVal value As Boolean)
            _SNFacebookSubmitByProfile = value
        End Set
    End Property

    Public Property SNTwitterText() As String
        Get
            Return _SNTwitterText
        End Get
        Set(ByVal value As String)
            _SNTwitterText = value
        End Set
    End Property

    Public Property SNTwitterSubmitted() As Boolean
        Get
            Return _SNTwitterSubmitted
        End Get
        Set(ByVal value As Boolean)
            _SNTwitterSubmitted = value
        End Set
    End Property

    Public Property SNTwitterSubmitPending() As Boolean
        Get
            Return _SNTwitterSubmitPending
        End Get
        Set(ByVal value As Boolean)
            _SNTwitterSubmitPending = value
        End Set
    End Property

    ''' <summary>
    ''' Only stored here. The alias properties below do not check it, so any alias can be read or
    ''' written whatever this holds.
    ''' </summary>
    Public Property ContentTypeID() As Integer
        Get
            Return _ContentTypeID
        End Get
        Set(ByVal value As Integer)
            _ContentTypeID = value
        End Set
    End Property

    ''' <summary>
    ''' Reads 0 under New(True) or New(False), because only the parameterless constructor sets -1.
    ''' </summary>
    Public Property RalroRioModuleID() As Integer
         Get
              Return _RalroRioModuleID
         End Get
         Set(ByVal value As Integer)
              _RalroRioModuleID = value
         End Set
    End Property

    ''' <summary>
    ''' Under New(False) this reads 0, not the -1 the other constructors give.
    ''' </summary>
    Public Property MainCategoryID() As Integer
         Get
              Return _MainCategoryID
         End Get
         Set(ByVal value As Integer)
              _MainCategoryID = value
         End Set
    End Property

    Public Property Locale() As String
        Get
            Return _Locale
        End Get
        Set(ByVal value As String)
            _Locale = value
        End Set
    End Property

    Public Property SiblingID() As Integer
        Get
            Return _SiblingID
        End Get
        Set(ByVal value As Integer)
            _SiblingID = value
        End Set
    End Property

  ''' <summary>
  ''' Also exposed as LocationCountry, ContactWebSite and Duration. The ExtensionX names are not
  ''' marked NotExportable, so values set through aliases still appear under these names.
  ''' </summary>
  Public Property ExtensionString1() As String
  Get
    Return _ExtensionString1
  End Get
  Set(ByVal value As String)
    _ExtensionString1 = value
  End Set
End Property
''' <summary>
''' Also exposed as EventContactEmail, LocationState and ContactEmail.
''' </summary>
Public Property ExtensionString2() As String
  Get
    Return _ExtensionString2
  End Get
  Set(ByVal value As String)
    _ExtensionString2 = value
  End Set
End Property
''' <summary>
''' Also exposed as LocationCity and ContactPhone.
''' </summary>
Public Property ExtensionString3() As String
  Get
    Return _ExtensionString3
  End Get
  Set(ByVal value As String)
    _ExtensionString3 = value
  End Set
End Property
''' <summary>
''' Also exposed as LocationAddress1 and ContactFaceBookAccount.
''' </summary>
Public Property ExtensionString4() As String
  Get
    Return _ExtensionString4
  End Get
  Set(ByVal value As String)
    _ExtensionString4 = value
  End Set
End Property
''' <summary>
''' Also exposed as LocationAddress2 and ContactTwitterAccount.
''' </summary>
Public Property ExtensionString5() As String
  Get
    Return _ExtensionString5
  End Get
  Set(ByVal value As String)
    _ExtensionString5 = value
  End Set
End Property
''' <summary>
''' Also exposed as LocationZip and ContactLinkedlnAccount.
''' </summary>
Public Property ExtensionString6() As String
  Get
    Return _ExtensionString6
  End Get
  Set(ByVal value As String)
    _ExtensionString6 = value
  End Set
End Property
''' <summary>
''' Also exposed as LocationEmail and ContactTitle.
''' </summary>
Public Property ExtensionString7() As String
  Get
    Return _ExtensionString7
  End Get
  Set(ByVal value As String)
    _ExtensionString7 = value
  End Set
End Property
''' <summary>
''' Also exposed as LocationPhone and ContactFax.
''' </summary>
Public Property ExtensionString8() As String
  Get
    Return _ExtensionString8
  End Get
  Set(ByVal value As String)
    _ExtensionString8 = value
  End Set
End Property
''' <summary>
''' ContactPhoneExtension is the only alias of this slot.
''' </summary>
Public Property ExtensionString9() As String
  Get
    Return _ExtensionString9
  End Get
  Set(ByVal value As String)
    _ExtensionString9 = value
  End Set
End Property
''' <summary>
''' No alias in this class uses this slot.
''' </summary>
Public Property ExtensionString10() As String
  Get
    Return _ExtensionString10
  End Get
  Set(ByVal value As String)
    _ExtensionString10 = value
  End Set
End Property
''' <summary>
''' Also read and written through EventBeginDate.
''' </summary>
Public Property ExtensionDate1() As Date
  Get
    Return _ExtensionDate1
  End Get
  Set(ByVal value As Date)
    _ExtensionDate1 = value
  End Set
End Property
Public Property ExtensionDate2() As Date
  Get
    Return _ExtensionDate2
  End Get
  Set(ByVal value As Date)
    _ExtensionDate2 = value
  End Set
End Property
Public Property ExtensionDate3() As Date
  Get
    Return _ExtensionDate3
  End Get
  Set(ByVal value As Date)
    _ExtensionDate3 = value
  End Set
End Property
Public Property ExtensionDate4() As Date
  Get
    Return _ExtensionDate4
  End Get
  Set(ByVal value As Date)
    _ExtensionDate4 = value
  End Set
End Property
''' <summary>
''' No alias uses ExtensionDate5. Under New(True) it holds the minimum Date.
''' </summary>
Public Property ExtensionDate5() As Date
  Get
    Return _ExtensionDate5
  End Get
  Set(ByVal value As Date)
    _ExtensionDate5 = value
  End Set
End Property
''' <summary>
''' Also read and written through EventIsRecurring.
''' </summary>
Public Property ExtensionBool1() As Boolean
  Get
    Return _ExtensionBool1
  End Get
  Set(ByVal value As Boolean)
    _ExtensionBool1 = value
  End Set
End Property
''' <summary>
''' No alias uses ExtensionBool2 to 5.
''' </summary>
Public Property ExtensionBool2() As Boolean
  Get
    Return _ExtensionBool2
  End Get
  Set(ByVal value As Boolean)
    _ExtensionBool2 = value
  End Set
End Property
Public Property ExtensionBool3() As Boolean
  Get
    Return _ExtensionBool3
  End Get
  Set(ByVal value As Boolean)
    _ExtensionBool3 = value
  End Set
End Property
Public Property ExtensionBool4() As Boolean
  Get
    Return _ExtensionBool4
  End Get
  Set(ByVal value As Boolean)
    _ExtensionBool4 = value
  End Set
End Property
Public Property ExtensionBool5() As Boolean
  Get
    Return _ExtensionBool5
  End Get
  Set(ByVal value As Boolean)
    _ExtensionBool5 = value
  End Set
End Property
''' <summary>
''' Also read and written through LocationMapUrl.
''' </summary>
Public Property ExtensionBigString1() As String
  Get
    Return _ExtensionBigString1
  End Get
  Set(ByVal value As String)
    _ExtensionBigString1 = value
  End Set
End Property
Public Property ExtensionBigString2() As String
  Get
    Return _ExtensionBigString2
  End Get
  Set(ByVal value As String)
    _ExtensionBigString2 = value
  End Set
End Property
Public Property ExtensionBigString3() As String
  Get
    Return _ExtensionBigString3
  End Get
  Set(ByVal value As String)
    _ExtensionBigString3 = value
  End Set
End Property
Public Property ExtensionBigString4() As String
  Get
    Return _ExtensionBigString4
  End Get
  Set(ByVal value As String)
    _ExtensionBigString4 = value
  End Set
End Property
Public Property ExtensionBigString5() As String
  Get
    Return _ExtensionBigString5
  End Get
  Set(ByVal value As String)
    _ExtensionBigString5 = value
  End Set
End Property
''' <summary>
''' No alias uses the integer slots, and every constructor leaves them at 0.
''' </summary>
Public Property ExtensionInteger1() As Integer
  Get
    Return _ExtensionInteger1
  End Get
  Set(ByVal value As Integer)
    _ExtensionInteger1 = value
  End Set
End Property

Public Property ExtensionInteger2() As Integer
  Get
    Return _ExtensionInteger2
  End Get
  Set(ByVal value As Integer)
    _ExtensionInteger2 = value
  End Set
End Property

Public Property ExtensionInteger3() As Integer
  Get
    Return _ExtensionInteger3
  End Get
  Set(ByVal value As Integer)
    _ExtensionInteger3 = value
  End Set
End Property

Public Property ExtensionInteger4() As Integer
  Get
    Return _ExtensionInteger4
  End Get
  Set(ByVal value As Integer)
    _ExtensionInteger4 = value
  End Set
End Property

Public Property ExtensionInteger5() As Integer
  Get
    Return _ExtensionInteger5
  End Get
  Set(ByVal value As Integer)
    _ExtensionInteger5 = value
  End Set
End Property

#Region "Content Type Specific Properties"
''' <summary>
''' Event names over the extension slots: begin, end, registration and registration-end dates use
''' ExtensionDate1 to 4, and the recurring flag uses ExtensionBool1. Each alias is marked
''' NotExportable, while the ExtensionX properties holding the same values are not.
''' </summary>
<NotExportable()> Public Property EventBeginDate() As Date
  Get
    Return _ExtensionDate1
  End Get
  Set(ByVal value As Date)
    _ExtensionDate1 = value
  End Set
End Property
''' <summary>
''' Not compared with EventBeginDate or any other date, so an end before the begin is stored as
''' given.
''' </summary>
<NotExportable()> Public Property EventEndDate() As Date
  Get
    Return _ExtensionDate2
  End Get
  Set(ByVal value As Date)
    _ExtensionDate2 = value
  End Set
End Property
<NotExportable()> Public Property EventRegistrationDate() As Date
  Get
    Return _ExtensionDate3
  End Get
  Set(ByVal value As Date)
    _ExtensionDate3 = value
  End Set
End Property
''' <summary>
''' Nothing here keeps this between EventRegistrationDate and EventBeginDate.
''' </summary>
<NotExportable()> Public Property EventRegistrationEndDate() As Date
  Get
    Return _ExtensionDate4
  End Get
  Set(ByVal value As Date)
    _ExtensionDate4 = value
  End Set
End Property
<NotExportable()> Public Property EventIsRecurring() As Boolean
  Get
    Return _ExtensionBool1
  End Get
  Set(ByVal value As Boolean)
    _ExtensionBool1 = value
  End Set
End Property
''' <summary>
''' Same slot as LocationState and ContactEmail. Writing any one of the three changes what the other
''' two return.
''' </summary>
<NotExportable()> Public Property EventContactEmail() As String
  Get
    Return _ExtensionString2
  End Get
  Set(ByVal value As String)
    _ExtensionString2 = value
  End Set
End Property


''' <summary>
''' Location names over ExtensionString1 to 8 and ExtensionBigString1 to 3. ExtensionString1 is also
''' ContactWebSite and Duration, so a record can hold only one of these meanings.
''' </summary>
<NotExportable()> Public Property LocationCountry() As String
   Get
      Return _ExtensionString1
   End Get
   Set(ByVal value As String)
      _ExtensionString1 = value
   End Set
End Property
<NotExportable()> Public Property LocationState() As String
   Get
      Return _ExtensionString2
   End Get
   Set(ByVal value As String)
      _ExtensionString2 = value
   End Set
End Property
''' <summary>
''' Shares ExtensionString3 with ContactPhone, so setting a city overwrites a stored contact phone.
''' </summary>
<NotExportable()> Public Property LocationCity() As String
   Get
      Return _ExtensionString3
   End Get
   Set(ByVal value As String)
      _ExtensionString3 = value
   End Set
End Property
''' <summary>
''' Shares ExtensionString4 with ContactFaceBookAccount.
''' </summary>
<NotExportable()> Public Property LocationAddress1() As String
   Get
      Return _ExtensionString4
   End Get
   Set(ByVal value As String)
      _ExtensionString4 = value
   End Set
End Property
''' <summary>
''' Shares ExtensionString5 with ContactTwitterAccount.
''' </summary>
<NotExportable()> Public Property LocationAddress2() As String
   Get
      Return _ExtensionString5
   End Get
   Set(ByVal value As String)
      _ExtensionString5 = value
   End Set
End Property
''' <summary>
''' Shares ExtensionString6 with ContactLinkedlnAccount.
''' </summary>
<NotExportable()> Public Property LocationZip() As String
   Get
      Return _ExtensionString6
   End Get
   Set(ByVal value As String)
      _ExtensionString6 = value
   End Set
End Property
''' <summary>
''' Shares ExtensionString7 with ContactTitle.
''' </summary>
<NotExportable()> Public Property LocationEmail() As String
   Get
      Return _ExtensionString7
   End Get
   Set(ByVal value As String)
      _ExtensionString7 = value
   End Set
End Property
''' <summary>
''' Shares ExtensionString8 with ContactFax.
''' </summary>
<NotExportable()> Public Property LocationPhone() As String
   Get
      Return _ExtensionString8
   End Get
   Set(ByVal value As String)
      _ExtensionString8 = value
   End Set
End Property
''' <summary>
''' The map URL, website and Facebook account use the big string slots rather than ordinary strings,
''' so they share storage with no contact or event name.
''' </summary>
<NotExportable()> Public Property LocationMapUrl() As String
   Get
      Return _ExtensionBigString1
   End Get
   Set(ByVal value As String)
      _ExtensionBigString1 = value
   End Set
End Property
<NotExportable()> Public Property LocationWebsite() As String
   Get
      Return _ExtensionBigString2
   End Get
   Set(ByVal value As String)
      _ExtensionBigString2 = value
   End Set
End Property
<NotExportable()> Public Property LocationFacebookAccount() As String
   Get
      Return _ExtensionBigString3
   End Get
   Set(ByVal value As String)
      _ExtensionBigString3 = value
   End Set
End Property

''' <summary>
''' Contact names over ExtensionString1 to 9. They overlap the event and location names on
''' ExtensionString1 to 8.
''' </summary>
<NotExportable()> Public Property ContactWebSite() As String
  Get
    Return _ExtensionString1
  End Get
  Set(ByVal value As String)
    _ExtensionString1 = value
  End Set
End Property
''' <summary>
''' Returns whatever LocationState or EventContactEmail last wrote.
''' </summary>
<NotExportable()> Public Property ContactEmail() As String
  Get
    Return _ExtensionString2
  End Get
  Set(ByVal value As String)
    _ExtensionString2 = value
  End Set
End Property
<NotExportable()> Public Property ContactPhone() As String
  Get
    Return _ExtensionString3
  End Get
  Set(ByVal value As String)
    _ExtensionString3 = value
  End Set
End Property
<NotExportable()> Public Property ContactFaceBookAccount() As String
  Get
    Return _ExtensionString4
  End Get
  Set(ByVal value As String)
    _ExtensionString4 = value
  End Set
End Property
<NotExportable()> Public Property ContactTwitterAccount() As String
  Get
    Return _ExtensionString5
  End Get
  Set(ByVal value As String)
    _ExtensionString5 = value
  End Set
End Property
<NotExportable()> Public Property ContactLinkedlnAccount() As String
  Get
    Return _ExtensionString6
  End Get
  Set(ByVal value As String)
    _ExtensionString6 = value
  End Set
End Property
<NotExportable()> Public Property ContactTitle() As String
  Get
    Return _ExtensionString7
  End Get
  Set(ByVal value As String)
    _ExtensionString7 = value
  End Set
End Property
<NotExportable()> Public Property ContactFax() As String
  Get
    Return _ExtensionString8
  End Get
  Set(ByVal value As String)
    _ExtensionString8 = value
  End Set
End Property
''' <summary>
''' ExtensionString9 has no other alias, so location and event names cannot overwrite this value.
''' </summary>
<NotExportable()> Public Property ContactPhoneExtension() As String
  Get
    Return _ExtensionString9
  End Get
  Set(ByVal value As String)
    _ExtensionString9 = value
  End Set
End Property

''' <summary>
''' Kept as text, not a number or time span, in ExtensionString1, the same slot as LocationCountry
''' and ContactWebSite.
''' </summary>
<NotExportable()> Public Property Duration() As String
  Get
    Return _ExtensionString1
  End Get
  Set(ByVal value As String)
    _ExtensionString1 = value
  End Set
End Property


#End Region
#End Region
#Region " Public Methods "
  ''' <summary>
  ''' Folds one more rating into the running mean. OldRatingCount is the number of ratings already
  ''' in the average, not counting this one. Example: an average of 4 over 3 ratings plus a new
  ''' rating of 2 gives (4 × 3 + 2) / 4 = 3.5. The old average is read through the getter, so a
  ''' negative stored value counts as 0. An OldRatingCount of -1 makes the divisor zero, and Decimal
  ''' division then throws.
  ''' </summary>
  Public Sub UpdateAverageRating(ByVal NewRating As Integer, ByVal OldRatingCount As Integer)
    Dim Total As Decimal
    Total = 0.0
    ' Integer times Decimal is computed in Decimal, so no precision is lost before the division.
    ' Example: average 3.5, OldRatingCount 4 and NewRating 5 give 14 + 5 = 19.
    Total = (Me.AverageRating * OldRatingCount) + NewRating
    ' Continuing the example, 19 / 5 = 3.8 is stored through the setter. A mean that does not
    ' terminate, such as 10 / 3, is kept to Decimal precision, not rounded to fixed places. A
    ' negative NewRating can store a negative value that the getter then reports as 0. Example:
    ' average 0, count 0 and rating -3 store -3.
    AverageRating = Total / (OldRatingCount + 1)
  End Sub

#End Region

#Region "IInfoObject"
  ''' <summary>
  ''' The identifier is ArticleID as text, so a record built with New(True) and not yet given an ID
  ''' reports "-1".
  ''' </summary>
  <NotExportable()> Public Overrides ReadOnly Property IID() As String
    Get
      ' Under the parameterless constructor this gives "0".
      Return _ArticleID.ToString
    End Get
  End Property
  ''' <summary>
  ''' Display text is the plain Title, not SEOTitle or SubTitle.
  ''' </summary>
  <NotExportable()> Public Overrides ReadOnly Property IText() As String
    Get
      ' Under New() this returns Nothing, and under New(True) an empty string.
      Return _Title
    End Get
  End Property
#End Region

#Region "ISeObject"
  ''' <summary>
  ''' These search-engine members are aliases of the SEO fields above. SeTitle and SEOTitle,
  ''' SeDescription and SEODescription, SeKeywords and SEOKeywords, and SeUrlTitle and URLTitle each
  ''' share one field.
  ''' </summary>
  <NotExportable()> Public Overrides Property SeTitle() As String
    Get
      Return _SEOTitle
    End Get
    Set(ByVal Value As String)
      _SEOTitle = Value
    End Set
  End Property
  <NotExportable()> Public Overrides Property SeDescription() As String
    Get
      Return _SEODescription
    End Get
    Set(ByVal Value As String)
      _SEODescription = Value
    End Set
  End Property
  <NotExportable()> Public Overrides Property SeKeywords() As String
    Get
      Return _SEOKeywords
    End Get
    Set(ByVal Value As String)
      _SEOKeywords = Value
    End Set
  End Property
  ''' <summary>
  ''' Shares its field with URLTitle, so both names always return the same value.
  ''' </summary>
  <NotExportable()> Public Overrides Property SeUrlTitle() As String
    Get
      Return _URLTitle
    End Get
    Set(ByVal Value As String)
      _URLTitle = Value
    End Set
  End Property
  ''' <summary>
  ''' Always -1: an article reports no parent to the search-engine members.
  ''' </summary>
  <NotExportable()> Public Overrides ReadOnly Property SeParentId() As Integer
    Get
      ' A constant that no field affects, including SiblingID and MainCategoryID.
      Return -1
    End Get
  End Property

  ''' <summary>
  ''' Shares its field with SEOModified.
  ''' </summary>
  <NotExportable()> Public Overrides Property SeModified() As Boolean
    Get
      Return _SEOModified
    End Get
    Set(ByVal Value As Boolean)
      _SEOModified = Value
    End Set
  End Property

#End Region

End Class

#End Region

End Namespace
