Imports System.ComponentModel
Imports Pelviza.Services

#Region "Module Framework Types"

<Serializable()> _
Public Enum ModuleForm
    View
    Edit
    Import
    Settings
End Enum

#End Region

#Region "Module value types"

''' <summary>
''' Enumeration of possible Status for an Article
''' </summary>
<Serializable()> _
Public Enum StatusType

    ''' <summary>
    ''' Any (-1) asks for no status in particular.
    ''' </summary>
    Any = -1
    Draft = 1
    AwaitingApproval = 2
    Published = 3
    Canceled = 4
    Rejected = 5

End Enum

<Serializable()> _
Public Enum LinkType

    Workflow = 1
    PageWorkFlow = 2
    Translate = 3
    ''' <summary>
    ''' LinkModule links the modules of a page copied outside the page workflow; PublishedView marks
    ''' a copy that is approved where it stands, by opening it to all users.
    ''' </summary>
    LinkModule = 4
    PublishedView = 5

End Enum

#End Region

#Region "Module Provider types"

''' <summary>
''' Enumeration of possible Archive Mode from Settings.
''' </summary>	
<Serializable()> _
Public Enum ArchiveModeType
    [Date]
    Category
    Author
End Enum

''' <summary>
''' Enumeration of possible display value for Author.
''' </summary>
<Serializable()> _
Public Enum DisplayType
    UserName
    FirstName
    LastName
    FullName
End Enum

''' <summary>
''' Enumeration of possible Layout Mode from Settings.
''' </summary>	
<Serializable()> _
Public Enum LayoutModeType
    Simple
    Advanced
End Enum


''' <summary>
''' Enumeration of available layouts.
''' </summary>	
<Serializable()> _
Public Enum LayoutType
    Comment_Header_Html
    Comment_Item_Html
    Comment_Footer_Html
    Listing_Header_Html
    Listing_Item_Html
    Listing_Featured_Html
    Listing_Footer_Html
    Menu_Item_Html
    Print_Header_Html
    Print_Item_Html
    Print_Footer_Html
    View_Header_Html
    View_Item_Html
    View_Footer_Html
End Enum


#End Region

Namespace Business

#Region "Module Workflow types for ModuleWorkflowsController"

    ''' <summary>
    ''' Transition type.
    ''' </summary>	
    <Serializable()> _
    Public Enum WorkflowTransition

        Change
        Submit
        Aprove
        None
        Cancel
        Localize

    End Enum


    ''' <summary>
    ''' Target object of a workflow.
    ''' </summary>	
    <Serializable()> _
    Public Enum WorkflowTarget
        Modules = 1
        Pages
        ''' <summary>
        ''' The history of pages is kept under Themes, which is Pages.
        ''' </summary>
        Themes = Pages
    End Enum

    ''' <summary>
    ''' Status of a wrapped module or a page in the workflow, as the history keeps it. The values are
    ''' those of the root StatusType; Any (-1) asks for no status in particular.
    ''' </summary>
    <Serializable()> _
    Public Enum StatusType
        Any = -1
        Draft = 1
        AwaitingApproval = 2
        Published = 3
        Canceled = 4
        Rejected = 5
        HistoryViewed = 6
    End Enum


    ''' <summary>
    ''' Action done by a user that triggers a workflow.
    ''' </summary>	
    <Serializable()> _
    Public Enum WorkflowAction

        Change
        Submit
        Aprove
        Reject
        Cancel
        Localize

    End Enum


    ''' <summary>
    ''' Enumeration of possible module version increments.
    ''' </summary>
    Public Enum VersionField

        Major
        Minor

    End Enum

#End Region

#Region "Module Workflow types for object versioning"

    ''' <summary>
    ''' Possible modes Of "Localization".
    ''' </summary>
    <Serializable()> Public Enum LocalizationMode

        NonLocalized
        Localized

    End Enum

#End Region

    Public Enum EditContentMode
        AddContent
        EditContent
        EditModule
        ''' <summary>
        ''' How a draft's content reaches its origin on approval: added to it (AddContent), left out
        ''' (EditContent, the settings alone are edited) or replacing it (EditModule).
        ''' </summary>
        OverWriteLinked = AddContent
        KeepLinked = EditContent
        CloneContent = EditModule
    End Enum

    Public Enum ModuleType
        Existing
        [New]
    End Enum

End Namespace

Namespace Providers

#Region "custom entity types"

    ''' <summary>
    ''' Possible CRUD Methods for HtmlText Info 
    ''' </summary>
    <Serializable()> Public Enum HtmlTextControllerMethod
        AddHtmlText
        GetHtmlText
        UpdateHtmlText
        GetSearchItems
        ExportModule
        ImportModule
    End Enum

    ''' <summary>
    ''' Possible properties on the HtmlText Info object
    ''' </summary>
    <Serializable()> Public Enum HtmlTextInfoProperty
        ModuleId
        DeskTopHTML
        DesktopSummary
        CreatedByUser
        CreatedDate
    End Enum

#End Region

End Namespace
