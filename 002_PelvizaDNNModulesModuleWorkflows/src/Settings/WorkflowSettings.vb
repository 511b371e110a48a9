' Groups a module's workflow configuration into three parts. One holds moderation flags and the
' notification choice, one holds filtering with post-back filters and a token source, and one
' holds category permissions with a map from portal aliases to categories. The filtering and
' category classes carry label, editor and selector attributes that tell the named property-editor
' controls how to lay out and edit each property. WorkflowSettings creates its moderation part
' eagerly and the other two lazily, so reading any of them from a fresh object never gives
' Nothing.
Imports Pelviza.ComponentModel
Imports Pelviza.Services
Imports System.ComponentModel
Imports System.Web.UI
Imports Pelviza.DNN.UI.WebControls
Imports Pelviza.DNN.Modules.ModuleWorkflows.Security
Imports Pelviza.DNN.Services.Filtering
Imports Pelviza.DNN.UI.Attributes

Namespace Settings

    Public Class WorkflowSettings
        ''' <summary>
        ''' This is created with the object. Unlike the two properties below, its getter does not
        ''' rebuild it, so assigning Nothing leaves Nothing.
        ''' </summary>
        Private _ModerationSettings As New ModerationSettings

        'new settings
        Private _FilteringSettings As FilteringSettings
        Private _CategoriesSettings As CategoriesSettings

        Property ModerationSettings() As ModerationSettings
            Get
                Return _ModerationSettings
            End Get
            Set(ByVal value As ModerationSettings)
                _ModerationSettings = value
            End Set
        End Property

        ''' <summary>
        ''' The field is recreated on read whenever it is Nothing, including right after Nothing was
        ''' assigned. Callers therefore always get a FilteringSettings instance, never Nothing.
        ''' </summary>
        Public Property FilteringSettings As FilteringSettings
            Get
                If _FilteringSettings Is Nothing Then
                    _FilteringSettings = New FilteringSettings
                End If
                Return _FilteringSettings
            End Get
            Set(value As FilteringSettings)
                _FilteringSettings = value
            End Set
        End Property

        ''' <summary>
        ''' This follows the same lazy rule as FilteringSettings: a Nothing field is replaced by a
        ''' new CategoriesSettings on the next read.
        ''' </summary>
        Public Property CategoriesSettings As CategoriesSettings
            Get
                If _CategoriesSettings Is Nothing Then
                    _CategoriesSettings = New CategoriesSettings
                End If
                Return _CategoriesSettings
            End Get
            Set(value As CategoriesSettings)
                _CategoriesSettings = value
            End Set
        End Property
    End Class

    Public Class ModerationSettings

#Region " Properties "
        ''' <summary>
        ''' The defaults are: moderation on, notifications go to edit roles, self-approval allowed,
        ''' all editors may modify, and workflow permissions applied. Each holds until assigned.
        ''' </summary>
        Private _ModerateSubmissions As Boolean = True
        Private _NotificationType As NotificationType = NotificationType.EditRoles
        Private _NotificationEmails As String = ""
        Private _CanApproveMyChanges As Boolean = True
        Private _AllEditorCanModifiy As Boolean = True
        Private _ApplyWorkflowPermission As Boolean = True

        Public Property ModerateSubmissions() As Boolean
            Get
                Return _ModerateSubmissions
            End Get
            Set(ByVal Value As Boolean)
                _ModerateSubmissions = Value
            End Set
        End Property

        Public Property NotificationType() As NotificationType
            Get
                Return _NotificationType
            End Get
            Set(ByVal Value As NotificationType)
                _NotificationType = Value
            End Set
        End Property

        Public Property NotificationEmails() As String
            Get
                Return _NotificationEmails
            End Get
            Set(ByVal Value As String)
                _NotificationEmails = Value
            End Set
        End Property

        Public Property CanApproveMyChanges() As Boolean
            Get
                Return _CanApproveMyChanges
            End Get
            Set(ByVal Value As Boolean)
                _CanApproveMyChanges = Value
            End Set
        End Property

        Public Property AllEditorCanModifiy() As Boolean
            Get
                Return _AllEditorCanModifiy
            End Get
            Set(ByVal value As Boolean)
                _AllEditorCanModifiy = value
            End Set
        End Property

        Public Property ApplyWorkflowPermission() As Boolean
            Get
                Return _ApplyWorkflowPermission
            End Get
            Set(ByVal value As Boolean)
                _ApplyWorkflowPermission = value
            End Set
        End Property

#End Region

    End Class

    <Serializable()>
    Public Class FilteringSettings

        ''' <summary>
        ''' Both fields start as new empty instances, so the getters return non-Nothing values until
        ''' a setter assigns Nothing.
        ''' </summary>
        Private _PostBackFilters As New List(Of FilterInfo)

        Private _TokenSource As New TokenSourceInfo

        ''' <summary>
        ''' LabelMode Top places the label above the field. The Editor attribute names, by
        ''' assembly-qualified string, the control that edits this list, with EditControl as its
        ''' base type.
        ''' </summary>
        <DotNetNuke.UI.WebControls.LabelMode(DotNetNuke.UI.WebControls.LabelMode.Top)> _
        <Editor("Pelviza.DNN.UI.WebControls.EditControls.ListEditControl, Pelviza.DNN", GetType(DotNetNuke.UI.WebControls.EditControl))> _
        Public Property PostBackFilters() As List(Of FilterInfo)
            Get
                Return _PostBackFilters
            End Get
            Set(ByVal value As List(Of FilterInfo))
                Me._PostBackFilters = value
            End Set
        End Property

        ''' <summary>
        ''' The layout matches PostBackFilters, but the named PropertyEditorEditControl edits the
        ''' single TokenSourceInfo object instead of a list.
        ''' </summary>
        <DotNetNuke.UI.WebControls.LabelMode(DotNetNuke.UI.WebControls.LabelMode.Top)> _
        <Editor("Pelviza.DNN.UI.WebControls.EditControls.PropertyEditorEditControl, Pelviza.DNN", GetType(DotNetNuke.UI.WebControls.EditControl))> _
        Public Property TokenSource() As TokenSourceInfo
            Get
                Return Me._TokenSource
            End Get
            Set(ByVal value As TokenSourceInfo)
                Me._TokenSource = value
            End Set
        End Property

    End Class

    <Serializable()>
    Public Class CategoriesSettings


        ''' <summary>
        ''' Both dictionaries start empty. Each Integer key maps to a list of permission entries, so
        ''' one key can hold several.
        ''' </summary>
        Private _CatPermissions As New SerializableDictionary(Of Integer, List(Of CategoriesPermissionInfo))

        Private _PortalAliasesCategories As New SerializableDictionary(Of String, String)

        ''' <summary>
        ''' Browsable(False) hides this property from the property editor, so permissions are not
        ''' edited through the generic settings form.
        ''' </summary>
        <Browsable(False)>
        Public Property CategoriesPermissions() As SerializableDictionary(Of Integer, List(Of CategoriesPermissionInfo))
            Get
                Return _CatPermissions
            End Get
            Set(ByVal value As SerializableDictionary(Of Integer, List(Of CategoriesPermissionInfo)))
                Me._CatPermissions = value
            End Set
        End Property

        ''' <summary>
        ''' DictionaryEditControl edits the whole map, laid out vertically with labels on top.
        ''' KeyEditor and ValueEditor each pick a SelectorEditControl and take its settings from the
        ''' nested attribute-provider classes below.
        ''' </summary>
        <KeyEditor("Pelviza.DNN.UI.WebControls.EditControls.SelectorEditControl, Pelviza.DNN", _
            GetType(PortalAliasesCategoriesKeyAttributes))> _
        <ValueEditor("Pelviza.DNN.UI.WebControls.EditControls.SelectorEditControl, Pelviza.DNN", _
            GetType(PortalAliasesCategoriesValueAttributes))> _
        <Orientation(System.Web.UI.WebControls.Orientation.Vertical), _
            DotNetNuke.UI.WebControls.LabelMode(DotNetNuke.UI.WebControls.LabelMode.Top)> _
        <System.ComponentModel.Editor("Pelviza.DNN.UI.WebControls.EditControls.DictionaryEditControl, Pelviza.DNN", _
            GetType(DotNetNuke.UI.WebControls.EditControl))> _
        Public Property PortalAliasesCategories() As SerializableDictionary(Of String, String)
            Get
                Return _PortalAliasesCategories
            End Get
            Set(ByVal value As SerializableDictionary(Of String, String))
                Me._PortalAliasesCategories = value
            End Set
        End Property

        ''' <summary>
        ''' Supplies the key selector's attributes: a portal alias selector whose two field names
        ''' are both HTTPAlias, so keys are portal alias strings.
        ''' </summary>
        Private Class PortalAliasesCategoriesKeyAttributes
            Implements IAttributesProvider

            Public Function GetAttributes() As System.Collections.Generic.IEnumerable(Of System.Attribute) Implements IAttributesProvider.GetAttributes
                Dim result As New List(Of Attribute)

                result.Add(New SelectorAttribute("Pelviza.DNN.UI.WebControls.PortalAliasSelector, Pelviza.DNN", "HTTPAlias", "HTTPAlias", True))

                Return result
            End Function
        End Class

        ''' <summary>
        ''' Supplies the value selector: a category selector bound on Name for both fields. It
        ''' differs from the key provider's arguments only in its final flag, False instead of True.
        ''' </summary>
        Private Class PortalAliasesCategoriesValueAttributes
            Implements IAttributesProvider

            Public Function GetAttributes() As System.Collections.Generic.IEnumerable(Of System.Attribute) Implements IAttributesProvider.GetAttributes
                Dim result As New List(Of Attribute)

                result.Add(New SelectorAttribute("Pelviza.DNN.Modules.ModuleWorkflows.UI.Controls.CategorySelector, Pelviza.DNN.Modules.ModuleWorkflows", "Name", "Name", False))

                Return result
            End Function
        End Class

    End Class
End Namespace
