#Region " Module Settings Constants "

''' <summary>
''' Keys under which this module's values are stored in the module Settings table; pages read them
''' as Settings.Item(MySettings.X) and treat a missing or empty entry as unset. The string value,
''' not the constant name, is what gets persisted, so changing a value orphans every setting already
''' saved under the old key.
''' </summary>
Public Class MySettings
    ''' <summary>
    ''' CommentManagement pages at a fixed 10 and does not read this key.
    ''' </summary>
    Public Const PageSize As String = "PageSize"
    ''' <summary>
    ''' Each value is a Const, so VB copies the string into every caller at compile time. After
    ''' changing a value, every project that refers to it must be rebuilt before it reads the new
    ''' key. EnablePage and AllowPage further down are two separate stored keys, and each has its
    ''' own value.
    ''' </summary>
    Public Const EnablePage As String = "EnablePage"
    ''' <summary>
    ''' The stored key is lowercase "template", unlike the constant name.
    ''' </summary>
    Public Const Template As String = "template"
    ''' <summary>
    ''' Appending "TypeSetting" or "FileSetting" to this value gives exactly the TopTemplate pair's
    ''' keys, e.g. "TopTemplate" &amp; "TypeSetting" = "TopTemplateTypeSetting". The same does not
    ''' hold for Template: its lowercase value gives "templateTypeSetting", which differs in case
    ''' from the stored "TemplateTypeSetting".
    ''' </summary>
    Public Const TopTemplate As String = "TopTemplate"
    ''' <summary>
    ''' Width and height are two independent entries, so each must be read and written on its own.
    ''' </summary>
    Public Const RatingImageWidth As String = "RatingImageWidth"
    Public Const RatingImageHeight As String = "RatingImageHeight"

    ''' <summary>
    ''' AllowMultiComment and AllowMultiRating are separate from AllowComment and AllowRating below,
    ''' and from DisableComment and DisableRating further down; each of these six strings names its
    ''' own entry.
    ''' </summary>
    Public Const AllowMultiComment As String = "AllowMultiComment"
    Public Const AllowMultiRating As String = "AllowMultiRating"
    Public Const AllowComment As String = "AllowComment"
    Public Const AllowRating As String = "AllowRating"

    ''' <summary>
    ''' OrderField and Order form one pair of keys. CategoryOrderField, CategoryOrder and
    ''' ArchiveOrder are different strings, each with its own stored value.
    ''' </summary>
    Public Const OrderField As String = "OrderField"
    Public Const Order As String = "Order"
    ''' <summary>
    ''' AutoApprove and AutoApproveComment are distinct keys, as are ApproveRoles and
    ''' ApproveCommentRoles. A lookup with one string does not return the entry stored under the
    ''' other.
    ''' </summary>
    Public Const AutoApprove As String = "AutoApprove"

    ''' <summary>
    ''' These three Roles keys are separate from AddUsers and ApproveUsers further down, and from
    ''' ContentManagementRoles, LayoutDesignerRoles, ShowMeToRoles and CommentRoles.
    ''' EmailSubscribeRole is the only role key in singular form.
    ''' </summary>
    Public Const AddRoles As String = "AddRoles"
    Public Const ApproveRoles As String = "ApproveRoles"
    Public Const FileViewRoles As String = "FileViewRoles"

    ''' <summary>
    ''' The stored value is "ShowAll", which differs in case from the constant; ShowALLArticles
    ''' below is a separate key.
    ''' </summary>
    Public Const ShowALL As String = "ShowAll"
    ''' <summary>
    ''' Email, IsSendEmail, EmailSubject and EmailTemplate form one group. The comment mail keys and
    ''' the approved- and new-article author mail keys use different strings and are stored apart.
    ''' </summary>
    Public Const Email As String = "Email"
    Public Const IsSendEmail As String = "IsSendEmail"
    Public Const EmailSubject As String = "EmailSubject"
    Public Const EmailTemplate As String = "EmailTemplate"
    Public Const DisplayCategory As String = "DisplayCategory"
    Public Const ViewTemplate As String = "ViewTemplate"

    ''' <summary>
    ''' SEOFriendly, AllowSEO, DisableSEO, AutoFillSEOFields and AutoUpdateSEOFields are five
    ''' distinct keys despite the shared "SEO" text.
    ''' </summary>
    Public Const SEOFriendly As String = "SEOFriendly"

    ''' <summary>
    ''' RSS keys mix casing. EnableRSS, RSSTemplate, the RSSTemplate pair and RSSPublishDate use
    ''' "RSS", while the RssChannel, RssItem and RssDisplayNumber keys use "Rss", so copy each value
    ''' exactly when typing a key by hand.
    ''' </summary>
    Public Const EnableRSS As String = "EnableRSS"
    Public Const DateFormat As String = "DateFormat"
    Public Const ViewTab As String = "ViewTab"

    Public Const ShowMoreLink As String = "ShowMoreLink"
    Public Const MoreLinkText As String = "MoreLinkText"
    Public Const MoreLinkCssClass As String = "MoreLinkCssClass"

    ''' <summary>
    ''' SelectedModule and SelectedModules further down differ by one letter and are two keys.
    ''' SelectedTagCloudModule and SubScribeModule are separate again.
    ''' </summary>
    Public Const SelectedModule As String = "SelectedModule"
    Public Const CategoriesExpanded As String = "CategoriesExpanded"
    Public Const DisplayCategoriesLines As String = "DisplayCategoriesLines"
    ''' <summary>
    ''' NodeIndent, NodeStyle and SelectedNodeStyle are separate entries from TreeNodeImage and
    ''' CategoryNodeTemplate further down.
    ''' </summary>
    Public Const NodeIndent As String = "NodeIndent"
    Public Const CollapseImageUrl As String = "CollapseImageUrl"
    Public Const ExpandImageUrl As String = "ExpandImageUrl"
    Public Const SelectedNodeStyle As String = "SelectedNodeStyle"
    Public Const NodeStyle As String = "NodeStyle"

    Public Const EnableIMC As String = "EnableIMC"
    ''' <summary>
    ''' This key is separate from ApproveCommentRoles on the next line; they are two different
    ''' stored entries.
    ''' </summary>
    Public Const AutoApproveComment As String = "AutoApproveComment"
    ''' <summary>
    ''' CommentManagement reads this key. Users in these roles may open the comment management page
    ''' even without module edit rights.
    ''' </summary>
    Public Const ApproveCommentRoles As String = "ApproveCommentRoles"
    ''' <summary>
    ''' CommentManagement renders each comment with this template. When the entry is missing or
    ''' empty, it falls back to the localized CommentTemplate.Text resource.
    ''' </summary>
    Public Const CommentTemplate As String = "CommentTemplate"
    ''' <summary>
    ''' CommentEmailAddress and CommentFromEmailAddress are distinct keys; the second is declared
    ''' much further down, outside this comment group.
    ''' </summary>
    Public Const CommentEmailAddress As String = "CommentEmailAddress"
    Public Const CommentEmailTemplate As String = "CommentEmailTemplate"
    Public Const CommentEmailSubject As String = "CommentEmailSubject"
    Public Const ExpandComment As String = "ExpandComment"
    Public Const CommentRoles As String = "CommentRoles"
    ''' <summary>
    ''' EnableCommentEmailAlert and EnableCommentEmailAlertToAuthor are separate entries. The longer
    ''' key is this one with "ToAuthor" appended, and each holds its own value.
    ''' </summary>
    Public Const EnableCommentEmailAlert As String = "EnableCommentEmailAlert"

    ''' <summary>
    ''' Each template kind has its own TypeSetting and FileSetting pair. Give new pairs values that
    ''' no other constant uses, because two constants with one value share a single stored entry
    ''' (see CSSPath).
    ''' </summary>
    Public Const TemplateTypeSetting As String = "TemplateTypeSetting"
    Public Const TemplateFileSetting As String = "TemplateFileSetting"

    Public Const TopTemplateTypeSetting As String = "TopTemplateTypeSetting"
    Public Const TopTemplateFileSetting As String = "TopTemplateFileSetting"
    ''' <summary>
    ''' TopDisplayTemplateNumber sits beside the TopTemplate pair but does not follow the
    ''' TypeSetting/FileSetting naming. It is also distinct from TopNumber.
    ''' </summary>
    Public Const TopDisplayTemplateNumber As String = "TopDisplayTemplateNumber"

    Public Const ViewTemplateTypeSetting As String = "ViewTemplateTypeSetting"
    Public Const ViewTemplateFileSetting As String = "ViewTemplateFileSetting"

    Public Const EmailTemplateTypeSetting As String = "EmailTemplateTypeSetting"
    Public Const EmailTemplateFileSetting As String = "EmailTemplateFileSetting"

    Public Const ArticleIcon As String = "ArticleIcon"
    Public Const TreeNodeImage As String = "TreeNodeImage"

    ''' <summary>
    ''' The stored key uses lowercase "in", matching the constant name;
    ''' "DisplayArticleInCategoryTree" would be a different string.
    ''' </summary>
    Public Const DisplayArticleinCategoryTree As String = "DisplayArticleinCategoryTree"
    Public Const ArticleTitleLength As String = "ArticleTitleLength"

    ''' <summary>
    ''' TopNumber, DisplayNumber, RssDisplayNumber, TagNumber and SearchIndexNumber are each their
    ''' own stored entry.
    ''' </summary>
    Public Const TopNumber As String = "TopNumber"

    ''' <summary>
    ''' RepeatColumn, RepeatLayout and RepeatDirection are general keys. The attachment and
    ''' related-article lists have their own Repeat keys further down, with different strings.
    ''' </summary>
    Public Const RepeatColumn As String = "RepeatColumn"


    ''' <summary>
    ''' The stored value keeps upper case "ALL". ShowAllCategories, with "All", is another separate
    ''' key.
    ''' </summary>
    Public Const ShowALLArticles As String = "ShowALLArticles"

    Public Const AutoFillSEOFields As String = "AutoFillSEOFields"
    Public Const SEOTitleTemplate As String = "SEOTitleTemplate"
    Public Const SEODescriptionTemplate As String = "SEODescriptionTemplate"

    ''' <summary>
    ''' AddUsers and ApproveUsers are separate from AddRoles and ApproveRoles, so user and role
    ''' lists are kept in different entries.
    ''' </summary>
    Public Const AddUsers As String = "AddUsers"
    Public Const ApproveUsers As String = "ApproveUsers"
    Public Const ShowMyArticles As String = "ShowMyArticles"

    Public Const DisplayRandom As String = "DisplayRandom"

    Public Const UploadFileDefaultPath As String = "UploadFileDefaultPath"

    ''' <summary>
    ''' SelectedPortal, MultiModules, SelectedModules and SelectedCategory are one group of keys.
    ''' ExcludeCategory and AndCategory are stored apart from SelectedCategory.
    ''' </summary>
    Public Const SelectedPortal As String = "SelectedPortal"
    Public Const MultiModules As String = "MultiModules"
    Public Const SelectedModules As String = "SelectedModules"
    Public Const SelectedCategory As String = "SelectedCategory"

    ''' <summary>
    ''' "RelatedArticleTemplate" &amp; "TypeSetting" equals this key exactly, so this pair follows
    ''' the naming of its content key, RelatedArticleTemplate.
    ''' </summary>
    Public Const RelatedArticleTemplateTypeSetting As String = "RelatedArticleTemplateTypeSetting"
    Public Const RelatedArticleTemplateFileSetting As String = "RelatedArticleTemplateFileSetting"

    Public Const RelatedArticleTemplate As String = "RelatedArticleTemplate"

    Public Const FeaturedOnly As String = "FeaturedOnly"
    Public Const CheckPermission As String = "CheckPermission"

    ''' <summary>
    ''' "RSSTemplate" &amp; "FileSetting" = "RSSTemplateFileSetting", so this pair also matches its
    ''' content key RSSTemplate.
    ''' </summary>
    Public Const RSSTemplateTypeSetting As String = "RSSTemplateTypeSetting"
    Public Const RSSTemplateFileSetting As String = "RSSTemplateFileSetting"

    Public Const RSSTemplate As String = "RSSTemplate"

    ''' <summary>
    ''' The stored string is exactly "AllUserSelecteFile", as spelled in the constant; any literal
    ''' used in its place must match it letter for letter.
    ''' </summary>
    Public Const AllUserSelecteFile As String = "AllUserSelecteFile"

    Public Const ShowArticleType As String = "ShowArticleType"

    Public Const RepeatLayout As String = "RepeatLayout"

    Public Const ArchiveListTab As String = "ArchiveListTab"

    Public Const HideAttachedFileURL As String = "HideAttachedFileURL"

    Public Const EnablePrint As String = "EnablePrint"
    ''' <summary>
    ''' ExistingArticleID and TemplateArticleID further down are different keys, each holding its
    ''' own entry.
    ''' </summary>
    Public Const ExistingArticleID As String = "ExistingArticleID"

    Public Const ViewArticleType As String = "ViewArticleType"

    ''' <summary>
    ''' SavePassinid uses lowercase "in" and "id", while UserIDPassIn is capitalized differently;
    ''' they are two different keys.
    ''' </summary>
    Public Const SavePassinid As String = "SavePassinid"

    Public Const AuthorCanEdit As String = "AuthorCanEdit"

    Public Const EditTab As String = "EditTab"

    Public Const ShowOnlyToAdmin As String = "ShowOnlyToAdmin"

    Public Const PaginationTemplate As String = "PaginationTemplate"

    Public Const ShowItemFrom As String = "ShowItemFrom"

    Public Const FeaturedFirst As String = "FeaturedFirst"

    Public Const RepeatDirection As String = "RepeatDirection"

    Public Const AllowPage As String = "AllowPage"

    Public Const AllowRelatedArticle As String = "AllowRelatedArticle"
    Public Const AllowSetPermission As String = "AllowSetPermission"
    Public Const AllowAttachment As String = "AllowAttachment"
    Public Const AllowSEO As String = "AllowSEO"
    Public Const AllowImage As String = "AllowImage"

    Public Const AllowRelatedURL As String = "AllowRelatedURL"
    Public Const AllowExtraField As String = "AllowExtraField"

    Public Const DisableSEO As String = "DisableSEO"
    Public Const DisableRating As String = "DisableRating"
    Public Const DisableComment As String = "DisableComment"
    Public Const SearchListPage As String = "SearchListPage"

    ''' <summary>
    ''' CategoryNodeTemplate, CategoryTemplate and the CategoryArticleTemplate pair are separate
    ''' names with separate entries.
    ''' </summary>
    Public Const CategoryNodeTemplate As String = "CategoryNodeTemplate"

    Public Const AttachmentTemplate As String = "AttachmentTemplate"
    Public Const SelectedTagCloudModule As String = "SelectedTagCloudModule"

    ''' <summary>
    ''' The approved-article and new-article author mail keys form two Subject/Template pairs, and
    ''' each of the four strings is its own entry.
    ''' </summary>
    Public Const ApprovedArticleEmailSubjectToAuthor As String = "ApprovedArticleEmailSubjectToAuthor"
    Public Const ApprovedArticleEmailTemplateToAuthor As String = "ApprovedArticleEmailTemplateToAuthor"

    Public Const NewArticleEmailSubjectToAuthor As String = "NewArticleEmailSubjectToAuthor"
    Public Const NewArticleEmailTemplateToAuthor As String = "NewArticleEmailTemplateToAuthor"

    Public Const FilterJavascript As String = "FilterJavascript"

    Public Const UserIDPassIn As String = "UserIDPassIn"

    'attachment setting
    Public Const AttachmentLabelText As String = "AttachmentLabelText"
    Public Const AttachmentLabelCSS As String = "AttachmentLabelCSS"
    Public Const AttachmentListCSS As String = "AttachmentListCSS"
    Public Const AttachmentListRepeatColumn As String = "AttachmentListRepeatColumn"
    Public Const AttachmentListRepeatDirection As String = "AttachmentListRepeatDirection"
    'Related Article setting
    Public Const RelatedArticleLabelCSS As String = "RelatedArticleLabelCSS"
    Public Const RelatedArticleLabelText As String = "RelatedArticleLabelText"
    ''' <summary>
    ''' Unlike AttachmentListCSS, this value has lowercase "list": "RelatedArticle" &amp; "ListCSS"
    ''' gives "RelatedArticleListCSS", which differs in case from the stored key.
    ''' </summary>
    Public Const RelatedArticlelistCSS As String = "RelatedArticlelistCSS"
    Public Const RelatedArticleListRepeatDirection As String = "RelatedArticleListRepeatDirection"
    Public Const RelatedArticleListRepeatColumn As String = "RelatedArticleListRepeatColumn"

    Public Const EnableCategoryLink As String = "EnableCategoryLink"

    ''' <summary>
    ''' FeaturedDisplayType is separate from FeaturedOnly and FeaturedFirst.
    ''' </summary>
    Public Const FeaturedDisplayType As String = "FeaturedDisplayType"
    Public Const ApprovedDisplayType As String = "ApprovedDisplayType"

    Public Const TagEnter As String = "TagEnter"

    Public Const UseMainModuleTemplate As String = "UseMainModuleTemplate"

    Public Const HideArchiveList As String = "HideArchiveList"
    ''' <summary>
    ''' ArchivePageSize is a separate key from PageSize, so the two page sizes have separate stored
    ''' values.
    ''' </summary>
    Public Const ArchivePageSize As String = "ArchivePageSize"

    Public Const SubScribeModule As String = "SubScribeModule"

    Public Const ContentManagementRoles As String = "ContentManagementRoles"

    Public Const LayoutDesignerRoles As String = "LayoutDesignerRoles"

    Public Const ShowMeToRoles As String = "ShowMeToRoles"

    Public Const DefaultContentTemplate As String = "DefaultContentTemplate"

    ''' <summary>
    ''' TagMaxNumberFontSize and TagMinNumberFontSize are separate from TagMinNumber further down,
    ''' which has no FontSize suffix.
    ''' </summary>
    Public Const TagMaxNumberFontSize As String = "TagMaxNumberFontSize"
    Public Const TagMinNumberFontSize As String = "TagMinNumberFontSize"
    Public Const TagAutoGenerateStyle As String = "TagAutoGenerateStyle"
    Public Const TagColors As String = "TagColors"
    Public Const TagOthers As String = "TagOthers"

    Public Const ArchiveOrder As String = "ArchiveOrder"

    ''' <summary>
    ''' MaxVersionNumber and AllowVersion further down are two separate keys.
    ''' </summary>
    Public Const MaxVersionNumber As String = "MaxVersionNumber"

    Public Const RssChannelTitle As String = "RssChannelTitle"
    Public Const RssChannelDescription As String = "RssChannelDescription"
    Public Const RssChannelLink As String = "RssChannelLink"
    Public Const RssChannelCopyright As String = "RssChannelCopyright"
    ''' <summary>
    ''' The persisted key ends in lowercase "webmaster", so it differs in case from the constant
    ''' name.
    ''' </summary>
    Public Const RssChannelWebmaster As String = "RssChannelwebmaster"

    Public Const RssItemTitle As String = "RssItemTitle"
    Public Const RssItemDescription As String = "RssItemDescription"
    Public Const RssItemCreator As String = "RssItemCreator"

    Public Const AllowVersion As String = "AllowVersion"

    ''' <summary>
    ''' EnableMultiLanguage, EditorOfMultiLanguage and DefaultLanguage are three keys;
    ''' DefaultLanguage has no MultiLanguage text in it.
    ''' </summary>
    Public Const EnableMultiLanguage As String = "EnableMultiLanguage"
    Public Const EditorOfMultiLanguage As String = "EditorOfMultiLanguage"
    Public Const DefaultLanguage As String = "DefaultLanguage"

    Public Const ShowAllCategories As String = "ShowAllCategories"

    Public Const RedirectPage As String = "RedirectPage"

    Public Const CommentFromEmailAddress As String = "CommentFromEmailAddress"

    Public Const BasedOnCoreSearch As String = "BasedOnCoreSearch"

    Public Const TagAltText As String = "TagAltText"

    ''' <summary>
    ''' TagAltTextOne is TagAltText with "One" appended and names its own entry.
    ''' </summary>
    Public Const TagAltTextOne As String = "TagAltTextOne"
    Public Const PopulateOnDemand As String = "PopulateOnDemand"

    Public Const RSSPublishDate As String = "RSSPublishDate"
    Public Const RssDisplayNumber As String = "RssDisplayNumber"
    Public Const AndCategory As String = "AndCategory"

    Public Const TagMinNumber As String = "TagMinNumber"

    Public Const SelectedArticleList As String = "SelectedArticleList"

    ''' <summary>
    ''' HeaderTemplate &amp; "FileSetting" gives "HeaderTemplateFileSetting", one letter short of
    ''' the stored key, whereas "FooterTemplate" &amp; "FileSetting" matches
    ''' FooterTemplateFileSetting exactly.
    ''' </summary>
    Public Const HeaderTemplate As String = "HeaderTemplate"
    Public Const FooterTemplate As String = "FooterTemplate"

    Public Const CategoryOrderField As String = "CategoryOrderField"
    Public Const CategoryOrder As String = "CategoryOrder"
    Public Const ShowExistingCategories As String = "ShowExistingCategories"

    Public Const RelatedArticleListRepeatLayout As String = "RelatedArticleListRepeatLayout"
    Public Const ShowCategoryImage As String = "ShowCategoryImage"
    Public Const Navtype As String = "Navtype"
    Public Const ShowArticleTitle As String = "ShowArticleTitle"
    ''' <summary>
    ''' FilterTags and TagFilter reverse the same two words but are distinct stored keys, as is
    ''' TagParameters.
    ''' </summary>
    Public Const FilterTags As String = "FilterTags"
    Public Const TagParameters As String = "TagParameters"
    Public Const TagNumber As String = "TagNumber"
    Public Const UserSort As String = "UserSort"
    Public Const TagFilter As String = "TagFilter"
    Public Const DisplayNumber As String = "DisplayNumber"
    Public Const NewContent As String = "NewContent"
    Public Const DisableCapchaForLoginUser As String = "DisableCapchaForLoginUser"
    Public Const ShowUserArticleOnly As String = "ShowUserArticleOnly"

    Public Const AllowShowExpiredArticle As String = "AllowShowExpiredArticle"
    ''' <summary>
    ''' Besides "template", this is the only stored key that starts with a lowercase letter; the
    ''' string matches the constant name exactly.
    ''' </summary>
    Public Const isUsingAdminSin As String = "isUsingAdminSin"
    Public Const ShowEditIcon As String = "ShowEditIcon"
    Public Const ExcludeCategory As String = "ExcludeCategory"
    Public Const ShowRelatedArticle As String = "ShowRelatedArticle"
    Public Const ViewModule As String = "ViewModule"
    Public Const ForceInitWhenPostBack As String = "ForceInitWhenPostBack"

    Public Const OptMode As String = "OptMode"
    Public Const AutoUpdateSEOFields As String = "AutoUpdateSEOFields"
    ''' <summary>
    ''' The singular and plural Replace keys differ only in number and are four separate entries.
    ''' </summary>
    Public Const ReplaceArticleWith As String = "ReplaceArticleWith"
    Public Const ReplaceArticlesWith As String = "ReplaceArticlesWith"
    Public Const ReplaceCategoryWith As String = "ReplaceCategoryWith"
    Public Const ReplaceCategoriesWith As String = "ReplaceCategoriesWith"
    Public Const HideMeIfNoRecord As String = "HideMeIfNoRecord"
    ''' <summary>
    ''' Tags is distinct from FilterTags and from every Tag-prefixed key above.
    ''' </summary>
    Public Const Tags As String = "Tags"

    Public Const IntegrateWithActiveSocial As String = "IntegrateWithActiveSocial"
    ''' <summary>
    ''' The constant name and its stored value differ. Code using GUIDCreateArticle reads and writes
    ''' the "GUIDCreateGroup" entry.
    ''' </summary>
    Public Const GUIDCreateArticle As String = "GUIDCreateGroup"
    ''' <summary>
    ''' The stored string is "ASJouralSecurity" exactly as written, so any key typed by hand must
    ''' use that spelling.
    ''' </summary>
    Public Const ASJouralSecurity As String = "ASJouralSecurity"
    Public Const SearchIndexNumber As String = "SearchIndexNumber"

    ''' <summary>
    ''' The three EmailSubscribe keys are separate from SubScribeModule, which capitalizes the S in
    ''' "Scribe".
    ''' </summary>
    Public Const EmailSubscribeRole As String = "EmailSubscribeRole"
    Public Const EmailSubscribeSubjectTemplate As String = "EmailSubscribeSubjectTemplate"
    Public Const EmailSubscribeBodyTemplate As String = "EmailSubscribeBodyTemplate"
    Public Const EnableCommentEmailAlertToAuthor As String = "EnableCommentEmailAlertToAuthor"

    ''' <summary>
    ''' ArticleListCSSFile and ArticleViewCSSFile are separate entries. Only ArticleListCSSFile
    ''' shares its value with CSSPath below.
    ''' </summary>
    Public Const ArticleListCSSFile As String = "ArticleListCSSFile"
    Public Const ArticleViewCSSFile As String = "ArticleViewCSSFile"

    ''' <summary>
    ''' This constant has the same value as ArticleListCSSFile, so both address one setting and
    ''' writing through either one overwrites the other.
    ''' </summary>
    Public Const CSSPath As String = "ArticleListCSSFile"

    ''' <summary>
    ''' "CommentTemplate" &amp; "TypeSetting" gives "CommentTemplateTypeSetting", which is not this
    ''' key. The stored string repeats "Template", so these two keys cannot be built from
    ''' CommentTemplate's value.
    ''' </summary>
    Public Const CommentTemplateTemplateTypeSetting As String = "CommentTemplateTemplateTypeSetting"
    Public Const CommentTemplateTemplateFileSetting As String = "CommentTemplateTemplateFileSetting"

    Public Const HeaderTemplateTypeSetting As String = "HeaderTemplateTypeSetting"
    ''' <summary>
    ''' The stored key ends in "Settings", unlike the other TemplateFileSetting keys. A literal
    ''' "HeaderTemplateFileSetting" would address a different entry, so always go through this
    ''' constant.
    ''' </summary>
    Public Const HeaderTemplateFileSetting As String = "HeaderTemplateFileSettings"
    Public Const FooterTemplateTypeSetting As String = "FooterTemplateTypeSetting"
    Public Const FooterTemplateFileSetting As String = "FooterTemplateFileSetting"
    ''' <summary>
    ''' "CategoryArticleTemplate" is not the value of any constant here, so this pair has no
    ''' matching content key, unlike the Top, RelatedArticle and RSS pairs.
    ''' </summary>
    Public Const CategoryArticleTemplateTypeSetting As String = "CategoryArticleTemplateTypeSetting"
    Public Const CategoryArticleTemplateFileSetting As String = "CategoryArticleTemplateFileSetting"
    Public Const CategoryTemplate As String = "CategoryTemplate"
    Public Const TemplateArticleID As String = "TemplateArticleID"

    Public Const TrackLinkClicks As String = "TrackLinkClicks"

    ''' <summary>
    ''' RefreshTrackLinkClicks is TrackLinkClicks with "Refresh" prefixed and names a separate
    ''' entry.
    ''' </summary>
    Public Const RefreshTrackLinkClicks As String = "RefreshTrackLinkClicks"

    ''' <summary>
    ''' These constants hold only the names under which the values are stored, not the values
    ''' themselves.
    ''' </summary>
    Public Const S3AccessKey As String = "S3AccessKey"

    Public Const S3SecurityKey As String = "S3SecurityKey"

    ''' <summary>
    ''' S3Bluk is stored under exactly that spelling.
    ''' </summary>
    Public Const S3Bluk As String = "S3Bluk"

    ''' <summary>
    ''' EnableS3 is a separate key from the three S3 name keys above it.
    ''' </summary>
    Public Const EnableS3 As String = "EnableS3"

    ''' <summary>
    ''' ShowContentInPage uses a capital "In", unlike DisplayArticleinCategoryTree; each key is
    ''' stored exactly as its string is written here.
    ''' </summary>
    Public Const ShowContentInPage As String = "ShowContentInPage"
End Class

#End Region
