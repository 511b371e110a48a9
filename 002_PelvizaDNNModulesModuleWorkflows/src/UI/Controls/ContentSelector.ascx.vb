' Lets the user pick a module and then choose among that module's contents, either one at a time
' from a drop-down or several through a dual list. Selecting a module, or calling DataBind,
' converts the module's ContentInfo records to PageInfo entries stamped with the selected module
' and tab ids, and loads them into both lists. SelectedContents reads the assigned side of the
' dual list back into PageInfo objects by parsing each item value.
Imports D = DotNetNuke
Imports System.Web.UI.WebControls
Imports Pelviza.DNN.Modules.ModuleWorkflows.Business
Imports Pelviza.DNN.UI

Namespace UI.Controls

    Public Class ContentSelector

        Inherits WorkflowUserControlBase

#Region "Controls"

        'single select
        Protected WithEvents tblContentSelector As System.Web.UI.HtmlControls.HtmlTable
        Protected WithEvents plModule As D.UI.UserControls.LabelControl
        Protected WithEvents ctlModuleSelector As ModuleSelector
        Protected WithEvents trSingleSelect As System.Web.UI.HtmlControls.HtmlTableRow
        Protected WithEvents plSingleSelect As D.UI.UserControls.LabelControl
        Protected WithEvents cboContents As System.Web.UI.WebControls.DropDownList

        'Multi select
        Protected WithEvents trMultiSelect As System.Web.UI.HtmlControls.HtmlTableRow
        Protected WithEvents plMultiSelect As D.UI.UserControls.LabelControl
        Protected WithEvents ctlSelectedContents As DualListControl

#End Region

#Region " Web Form Designer Generated Code "

        'This call is required by the Web Form Designer.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

        End Sub

        'NOTE: The following placeholder declaration is required by the Web Form Designer.
        'Do not delete or move it.
        Private designerPlaceholderDeclaration As System.Object

#End Region

        Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
            InitializeComponent()
            MyBase.MyFileName = "ContentSelector.ascx"
        End Sub

        ''' <summary>
        ''' The visibility of the multi-select row is the only storage, so the getter reports
        ''' whatever was last set or declared.
        ''' </summary>
        Public Property EnableMultiSelection() As Boolean
            Get
                Return trMultiSelect.Visible
            End Get
            Set(ByVal Value As Boolean)
                trMultiSelect.Visible = Value
            End Set
        End Property

        Private _SelectedContent As PageInfo
        Public Property SelectedContent() As PageInfo
            Get
                Dim oPage As New PageInfo
                oPage.ModuleId = 0
                oPage.ContentId = 0
                Return oPage
            End Get
            Set(ByVal Value As PageInfo)
                _SelectedContent = Value
            End Set
        End Property

        ''' <summary>
        ''' Builds one PageInfo per assigned item, in display order, with SortOrder set to the
        ''' item's position. Each value must hold three semicolon-separated integers in the order
        ''' module, content, page, so "12;5;40" gives ModuleId 12, ContentId 5 and PageID 40. Fewer
        ''' parts or a non-integer part make the conversion throw.
        ''' </summary>
        Public Property SelectedContents() As System.Collections.Generic.List(Of PageInfo)
            Get
                Dim oListPage As New System.Collections.Generic.List(Of PageInfo)
                Dim ListItem As ArrayList
                ListItem = ctlSelectedContents.Assigned
                For i As Integer = 0 To ListItem.Count - 1
                    Dim item As System.Web.UI.WebControls.ListItem = CType(ctlSelectedContents.Assigned(i), System.Web.UI.WebControls.ListItem)
                    Dim Page As New PageInfo
                    Page.Title = item.Text

                    Dim Values() As String = item.Value.Split(";"c)
                    Page.ModuleId = CType(Values(0), Integer)
                    Page.ContentId = CType(Values(1), Integer)
                    Page.PageID = CType(Values(2), Integer)
                    Page.SortOrder = i
                    oListPage.Add(Page)
                Next
                Return oListPage
            End Get
            Set(ByVal Value As System.Collections.Generic.List(Of PageInfo))
                ' Copies the pages into an ArrayList, the collection type SetAssigned takes.
                Dim ListItem As ArrayList
                ListItem = New ArrayList
                ListItem.AddRange(Value)
                ctlSelectedContents.SetAssigned(ListItem)
            End Set
        End Property

        ''' <summary>
        ''' Forwards to the drop-down only; the dual list is unaffected.
        ''' </summary>
        Public Property AutoPostBack() As Boolean
            Get
                Return cboContents.AutoPostBack
            End Get
            Set(ByVal Value As Boolean)
                cboContents.AutoPostBack = Value
            End Set
        End Property

        Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
            If Not Page.IsPostBack Then
            End If

        End Sub

        ''' <summary>
        ''' Errors while loading contents are passed to DotNetNuke's module load exception handling
        ''' instead of breaking the page.
        ''' </summary>
        Protected Sub ctlModuleSelector_ModuleSelected(ByVal sender As Object, ByVal e As SelectedModuleEventArgs) Handles ctlModuleSelector.ModuleSelected
            Try
                BindContents(e)
            Catch ex As Exception
                D.Services.Exceptions.Exceptions.ProcessModuleLoadException(Me, ex)
            End Try
        End Sub

        ''' <summary>
        ''' Binds the module selector first so SelectedModule reflects its bound state before
        ''' contents are loaded from it.
        ''' </summary>
        Public Overrides Sub DataBind()
            ctlModuleSelector.DataBind()
            BindContents(ctlModuleSelector.SelectedModule)
        End Sub


        ''' <summary>
        ''' A ModuleId of -1 leaves both lists as they were. Otherwise each content is converted
        ''' through PageController.GetFromContent, then PageID and ModuleId are overwritten with the
        ''' event's tab and module ids, so every entry points to the selected module on its tab.
        ''' </summary>
        Private Sub BindContents(ByVal e As SelectedModuleEventArgs)
            Dim CurrentModuleId As Integer = e.ModuleId
            If CurrentModuleId <> -1 Then
                Dim oContentController As New ContentController
                Dim ListContent As System.Collections.Generic.List(Of ContentInfo)
                ListContent = oContentController.GetContentList(CurrentModuleId)

                Dim oListPage As System.Collections.Generic.List(Of PageInfo)
                oListPage = ListContent.ConvertAll(Of PageInfo)(AddressOf PageController.GetFromContent)
                For Each page As PageInfo In oListPage
                    page.PageID = e.TabId
                    page.ModuleId = e.ModuleId
                Next

                ' The same page list feeds the drop-down and the available side of the dual list.
                cboContents.DataSource = oListPage
                cboContents.DataBind()

                Dim ListItem As New ArrayList
                ListItem.AddRange(oListPage)
                ctlSelectedContents.SetAvailable(ListItem)
            End If
        End Sub

    End Class

End Namespace
