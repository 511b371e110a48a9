' Offers the EditContentMode values in a drop-down and restricts the choice by the target module's
' workflow. Items are filled from the enum in Init on the first request. DataBind then runs on the
' first Load and enables the list only when the target module has a flow with items; otherwise it
' forces EditModule and disables the list.
Imports D = DotNetNuke
Imports System.Web.UI.WebControls
Imports Pelviza.DNN.Modules.ModuleWorkflows.Business
Imports Pelviza.DNN.UI

Namespace UI.Controls
    Public Class EditContentModeSelector

        Inherits WorkflowUserControlBase

#Region " Web Form Designer Generated Code "

        'This call is required by the Web Form Designer.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

        End Sub

        'NOTE: The following placeholder declaration is required by the Web Form Designer.
        'Do not delete or move it.
        Private designerPlaceholderDeclaration As System.Object

#End Region

        ''' <summary>
        ''' Filling the items here precedes DataBind in Load, which needs the EditModule item to
        ''' exist before selecting it.
        ''' </summary>
        Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
            InitializeComponent()

            If Not Me.IsPostBack Then
                Me.BindLayout()
            End If

        End Sub

        ''' <summary>
        ''' Falls back to this control's own ModuleID until a value is stored in ViewState.
        ''' </summary>
        Public Property TargetModuleId() As Integer
            Get
                Dim o = Me.ViewState("TargetModuleId")
                If o Is Nothing Then
                    Return Me.ModuleID
                Else
                    Return CType(o, Integer)
                End If
            End Get
            Set(ByVal value As Integer)
                Me.ViewState("TargetModuleId") = value
            End Set
        End Property


        ''' <summary>
        ''' Converts the selected item's value to the enum through Common.GetEnum.
        ''' </summary>
        Public ReadOnly Property EditContentMode() As EditContentMode
            Get
                Return Common.GetEnum(Of EditContentMode)(Me.cboEditMode.SelectedValue)
            End Get
        End Property


        Public Property AutoPostBack() As Boolean
            Get
                Return cboEditMode.AutoPostBack
            End Get
            Set(ByVal Value As Boolean)
                cboEditMode.AutoPostBack = Value
            End Set
        End Property

        Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
            MyBase.MyFileName = "EditContentModeSelector.ascx"
            If Not Page.IsPostBack Then
                Me.DataBind()
            End If

        End Sub

        ''' <summary>
        ''' Forcing EditModule and disabling the list keeps modules that have no flow, or no items,
        ''' on module editing.
        ''' </summary>
        Public Overrides Sub DataBind()
            Dim ModuleFlow = ModuleFlowFactory.GetModuleFlowByModuleId(Me.TargetModuleId)
            If ModuleFlow IsNot Nothing AndAlso ModuleFlow.HasItems Then
                Me.cboEditMode.Enabled = True
            Else
                Me.cboEditMode.SelectedValue = EditContentMode.EditModule.ToString()
                Me.cboEditMode.Enabled = False
            End If
        End Sub


        Private Sub BindLayout()
            FormHelper.BindEnumListControl(Of EditContentMode)(Me.cboEditMode, SharedResourceFile)
        End Sub

    End Class
End Namespace
