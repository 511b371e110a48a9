' Declares the server controls of a DotNetNuke module settings page as fields of a partial class
' derived from ModuleSettingsBase, so they can be read and written from code. ASP.NET assigns each
' Protected field the control whose markup ID matches the field name, so renaming a field without
' renaming its control leaves the field Nothing at run time. WithEvents lets methods attach to
' these controls' events through Handles clauses. The fields fall into Edit, S3 storage and
' Comment groups, and each group mostly pairs a LabelControl caption with a CheckBox, TextBox or
' DropDownList input.
Imports System.Web.UI.WebControls.DataGrid
Imports DotNetNuke
Imports DotNetNuke.Common
Imports System
Imports DotNetNuke.Common.Utilities
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports DotNetNuke.Entities
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Services
Imports DotNetNuke.UI
Imports DotNetNuke.UI.Modules
Imports System.Web.UI.HtmlControls
Imports DotNetNuke.Services.Cache
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Security
Imports DotNetNuke.UI.UserControls
Imports Affirma.ThreeSharp.Wrapper.Constant
Imports DotNetNuke.Entities.Users
Imports DotNetNuke.Services.Log
Imports DotNetNuke.Services.Exceptions


Partial Public Class Settings
    Inherits DotNetNuke.Entities.Modules.ModuleSettingsBase


#Region "Web Form Designer Generated Code"


    '"""""""""""""""""""""""""""""""""""""""""""General"""""""""""""""""""""""""""""""""""""""""'

    '"""""""""""'''Secturity""""""""""""""''

    '""""""""""Template"""""""""""''


    '"""""""""""`''''''Content and Commonly Used String""""""""""""""''

    '"""""""""Detail View""""""""""""''




    '"""""""""""""""""Email Notification"""""""""""""""'


    Protected WithEvents chkLayoutDesignerRoles As CheckBoxList


    ''''Edit'''''''
    Protected WithEvents dshEdit As SectionHeadControl
    ''' <summary>
    ''' An HtmlTable is only reachable from code when the markup has a runat=server table with the
    ''' ID tblEdit; the Edit section's label and input pairs follow in this group.
    ''' </summary>
    Protected WithEvents tblEdit As HtmlTable
    Protected WithEvents lbAllowPage As LabelControl
    Protected WithEvents chkAllowPage As CheckBox
    Protected WithEvents lbTagEnter As LabelControl
    ''' <summary>
    ''' The markup ID must use the field's own spelling, cboTatEnter, not the spelling of its label,
    ''' lbTagEnter.
    ''' </summary>
    Protected WithEvents cboTatEnter As DropDownList
    Protected WithEvents lbTagNumber As LabelControl
    Protected WithEvents txtTagNumber As TextBox
    ''' <summary>
    ''' A RangeValidator fails validation when its target's value falls outside its minimum and
    ''' maximum, and it reports that through Page.IsValid on postback.
    ''' </summary>
    Protected WithEvents RangeValidator6 As RangeValidator

    ''' <summary>
    ''' Two inputs share this one label, a DropDownList and a TextBox, so both controls must keep
    ''' IDs matching these field names.
    ''' </summary>
    Protected WithEvents lbTagSpliter As LabelControl
    Protected WithEvents cboTagSpliter As DropDownList
    Protected WithEvents txtTagSpliter As TextBox
    Protected WithEvents lbAllowRelatedArticle As LabelControl
    Protected WithEvents chkAllowRelatedArticle As CheckBox
    Protected WithEvents lbAllowSetPermission As LabelControl
    Protected WithEvents chkAllowSetPermission As CheckBox
    Protected WithEvents lbAllowAttachment As LabelControl
    Protected WithEvents chkAllowAttachment As CheckBox

    Protected WithEvents lbAllUserSelecteFile As LabelControl
    Protected WithEvents chkAllUserSelecteFile As CheckBox

    Protected WithEvents lbAllowSEO As LabelControl
    Protected WithEvents chkAllowSEO As CheckBox
    Protected WithEvents lbAutoFillSEOField As LabelControl
    Protected WithEvents chkAutoFillSEOField As CheckBox
    Protected WithEvents lbAutoUpdateSEOField As LabelControl
    Protected WithEvents chkAutoUpdateSEOField As CheckBox
    Protected WithEvents lbSEOTitleTemplate As LabelControl
    Protected WithEvents txtSEOTitleTemplate As TextBox
    Protected WithEvents lbSEODescriptionTemplate As LabelControl
    Protected WithEvents txtSEODescriptionTemplate As TextBox
    Protected WithEvents lbAllowImage As LabelControl
    Protected WithEvents chkAllowImage As CheckBox
    Protected WithEvents lbAllowRelatedURL As LabelControl
    Protected WithEvents chkAllowRelatedURL As CheckBox
    Protected WithEvents lbAllowExtraField As LabelControl
    Protected WithEvents chkAllowExtraField As CheckBox
    Protected WithEvents lbTemplateArticleID As LabelControl
    Protected WithEvents txtTemplateArticleID As TextBox

    Protected WithEvents lbDefaultContentTemplate As LabelControl
    Protected WithEvents txtDefaultContentTemplate As TextBox

    Protected WithEvents lbAllowVersion As LabelControl
    Protected WithEvents chkAllowVersion As CheckBox
    Protected WithEvents lbMaxVersionNumber As LabelControl
    Protected WithEvents txtMaxVersionNumber As TextBox
    ''' <summary>
    ''' RangeValidator5 works like RangeValidator6: a value outside its bounds fails validation
    ''' instead of being clamped to the nearest limit.
    ''' </summary>
    Protected WithEvents RangeValidator5 As RangeValidator
    Protected WithEvents lbUsingAdminSkin As LabelControl
    Protected WithEvents chkUsingAdminSkin As CheckBox


    '''''''''S3 Storgage''''''''''
    Protected WithEvents dshS3 As SectionHeadControl
    Protected WithEvents tblS3 As HtmlTable
    Protected WithEvents lbEnableS3 As LabelControl
    Protected WithEvents chkEnableS3 As CheckBox
    Protected WithEvents lbAccessKey As LabelControl
    Protected WithEvents txtAccessKey As TextBox
    Protected WithEvents lbSecurityKey As LabelControl
    Protected WithEvents txtSecurityKey As TextBox
    Protected WithEvents lbBulk As LabelControl
    Protected WithEvents txtBulk As TextBox

    ''' <summary>
    ''' Unlike the paired fields, RssSettings has no LabelControl of its own, and its field name is
    ''' the same as its type name.
    ''' </summary>
    Protected WithEvents RssSettings As RssSettings

    '''''''''''''Comment'''''''''''''
    Protected WithEvents dshComment As SectionHeadControl
    Protected WithEvents tblComment As HtmlTable

    Protected WithEvents lbEnableRating As LabelControl
    Protected WithEvents chkEnableRating As CheckBox
    Protected WithEvents lbEnableComment As LabelControl
    Protected WithEvents chkEnableComment As CheckBox


    Protected WithEvents lbAutoapprovecomment As LabelControl
    Protected WithEvents chkAutoapprovecomment As CheckBox
    Protected WithEvents lbExpandComment As LabelControl
    Protected WithEvents chkExpandComment As CheckBox


    Protected WithEvents lbMultiRating As LabelControl
    Protected WithEvents chkMultiRating As CheckBox

    Protected WithEvents lbMultiComment As LabelControl
    Protected WithEvents chkMultiComment As CheckBox



    Protected WithEvents lbEnableCaptcha As LabelControl
    Protected WithEvents chkEnableCaptcha As CheckBox
    Protected WithEvents lbDisableCaptchaForLoginUser As LabelControl
    Protected WithEvents chkDisableCaptchaForLoginUser As CheckBox
    Protected WithEvents lbCommentTemplate As LabelControl
    ''' <summary>
    ''' Unlike the other Comment inputs, the template choice uses a TemplateSelector control rather
    ''' than a standard web control.
    ''' </summary>
    Protected WithEvents ctlCommentTemplateSelector As TemplateSelector
    Protected WithEvents lbEnableCommentEmailAlert As LabelControl
    ''' <summary>
    ''' The markup ID must match the field's spelling, chkEnalbeCommentEmailAlert, which differs
    ''' from the spelling of its label lbEnableCommentEmailAlert.
    ''' </summary>
    Protected WithEvents chkEnalbeCommentEmailAlert As CheckBox


    ''''Mulit-Language''''''


    '''''''''''New Version Control

#End Region
End Class
