' Footer shown under workflow content that turns on a category selector, a react-on-blog panel and
' a related-content panel according to the wrapper settings. On postbacks whose ctl parameter
' equals the main item type's edit control key, it counts the module's items at Init and again at
' PreRender; if the count grew in between, the newest item gets the categories currently selected.
' The same postbacks then save the current content record again, or delete it when it can no
' longer be found. ContentId is resolved from the request once and cached in ViewState, while the
' two item counts live only for the current request.
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Entities
Imports DotNetNuke.Framework
Imports Pelviza.DNN.Modules.ModuleWorkflows.Business
Imports Pelviza.DNN.Modules.ModuleWorkflows.Providers
Imports Pelviza.DNN.Modules.ModuleWorkflows.Settings

Namespace UI.Controls

''' <summary>
'''  Summary description for WrapperFooter.
''' </summary>
Public Class WrapperFooter

    Inherits WorkflowUserControlBase

#Region "Controles"

    Protected WithEvents pnlCatSelect As System.Web.UI.WebControls.Panel
    Protected WithEvents ctlCatSelect As CategoriesSelector
    Protected WithEvents pnlReactOnBlog As System.Web.UI.WebControls.Panel
    Protected WithEvents ctlReactOnBlog As ReactOnBlog
    Protected WithEvents pnlViewRelatedContent As System.Web.UI.WebControls.Panel
    Protected WithEvents ctlViewRelatedContent As ViewRelatedContent

#End Region

    ''' <summary>
    ''' Plain fields, not ViewState, so both counts start at zero on each request; Init fills the
    ''' old one and PreRender the new one, with the edit control's event handlers running between
    ''' them.
    ''' </summary>
    Dim _ItemCount As Int32 = 0
    Dim _OldItemCount As Int32 = 0

#Region "Proprietes"

    Public Property ContentId() As Int32
        Get
            ' Resolved lazily from the module and request, then kept in ViewState; the rest of the
            ' control treats -1 as "no content".
            If (ViewState("ContentId") Is Nothing) Then

                Dim ctlC As New ContentController
                ViewState("ContentId") = ctlC.GetContentId(Me.ModuleID, Request)

            End If

            Return CInt(ViewState("ContentId"))

        End Get
        Set(ByVal value As Int32)
            ViewState("ContentId") = value
        End Set
    End Property

    Private Property ItemCount() As Int32
        Get
            Return _ItemCount
        End Get
        Set(ByVal Value As Int32)
            _ItemCount = Value
        End Set
    End Property

    Private Property OldItemCount() As Integer
        Get
            Return _OldItemCount
        End Get
        Set(ByVal value As Integer)
            _OldItemCount = value
        End Set
    End Property

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Handles the Init event of the Page control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init


        'Post Back from Edit Ctrl (capture New ItemCount)
        If IsPostBack Then


            'Get Main Items
            Dim objModuleFlow As IModuleFlow = ModuleFlowFactory.GetModuleFlowByModuleId(Me.ModuleID)

            'Check for Post Back controls
            If objModuleFlow IsNot Nothing Then
                ' Only the controller for the module's main item type is used, since that type's
                ' edit control is the one being watched.
                Dim objModuleController As IModuleController = objModuleFlow.GetModuleController(objModuleFlow.GetMainItemType)

                ' The count is taken only when the request is addressed to that edit control, so
                ' other postbacks leave OldItemCount at zero.
                If (Request.Params("ctl") IsNot Nothing AndAlso Request.Params("ctl") = objModuleController.GetEditControlKey) Then
                    ' Counted during Init, before postback events such as a save can add an item.
                    OldItemCount = objModuleController.GetItemsCountG(Me.ModuleID)
                End If

            End If

        End If

    End Sub

    Private Sub Page_PreRender(ByVal sender As System.Object, ByVal e As EventArgs) Handles MyBase.PreRender
        If IsPostBack Then

            Dim objModuleFlow As IModuleFlow = ModuleFlowFactory.GetModuleFlowByModuleId(Me.ModuleID)

            'Get Main Items 
            If objModuleFlow IsNot Nothing Then
                Dim objModuleController As IModuleController = objModuleFlow.GetModuleController(objModuleFlow.GetMainItemType)

                If (Request.Params("ctl") IsNot Nothing AndAlso Request.Params("ctl") = objModuleController.GetEditControlKey) Then
                    ' Counted again after the postback events have run.
                    ItemCount = objModuleController.GetItemsCountG(Me.ModuleID)

                    ' Example: 5 items at Init and 6 here means an item was added, so the
                    ' categories are saved on the id returned by GetLastItemG; equal counts skip
                    ' this.
                    If OldItemCount < ItemCount Then
                        SaveCategories(objModuleController.GetLastItemG(Me.ModuleID))
                    End If

                    Dim contentCtrl As New ContentController
                    ' With no content resolved (-1) there is nothing to save or delete.
                    If Not ContentId = -1 Then
                        Dim objContent As ContentInfo = contentCtrl.GetContent(Me.ModuleID, ContentId)

                        If objContent IsNot Nothing Then
                            ' The record is found, so it is saved again with the Settings update
                            ' type.
                            contentCtrl.UpdateContent(Me.ModuleID, objContent, ContentController.UpdateType.Settings)
                        Else
                            ' The record could not be found, so its id is deleted with the
                            ' Settings update type.
                            contentCtrl.DeleteContent(Me.ModuleID, ContentId, ContentController.UpdateType.Settings)
                        End If
                    End If

                End If
            End If

        End If


    End Sub

    ''' <summary>
    ''' Handles the Load event of the Page control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If Not IsPostBack Then

            Dim objctlContent As New ContentController


            ' Without wrapper settings or a resolved content id, all three panels are hidden.
            If WrapperSettings Is Nothing OrElse Me.ContentId = -1 Then

                'Don't display settings, or categories
                pnlCatSelect.Visible = False
                pnlReactOnBlog.Visible = False
                pnlViewRelatedContent.Visible = False

            Else

                'Checking if Categories are enabled
                If WrapperSettings.IsCategoriesEnabled Then

                    'Display the ctlCatSelect categories
                    pnlCatSelect.Visible = True
                    ' Each enabled child control receives the same ContentId so it works on this
                    ' control's content record.
                    ctlCatSelect.ContentId = ContentId
                Else
                    pnlCatSelect.Visible = False
                End If

                If WrapperSettings.CanReactOnBlog Then
                    pnlReactOnBlog.Visible = True
                    ctlReactOnBlog.ContentId = ContentId
                Else
                    pnlReactOnBlog.Visible = False
                End If


                If WrapperSettings.CanLinkContent Then
                    pnlViewRelatedContent.Visible = True
                    ctlViewRelatedContent.ContentId = ContentId

                Else
                    pnlViewRelatedContent.Visible = False
                End If

            End If

        End If
    End Sub

#End Region

#Region "Categories"

    ''' <summary>
    ''' Save Content Categories to the DB
    ''' </summary>
    Private Sub ctlCatSelect_UpdateCategories() Handles ctlCatSelect.UpdateCategories

        ' Raised by the selector; the categories are saved on this control's own ContentId,
        ' whereas PreRender passes the newest item's id instead.
        SaveCategories(ContentId)

    End Sub

    Public Sub SaveCategories(ByVal ContentId As Int32)
        Dim ctlContent As New ContentController
        ' Declared as Object, so CategoryIds below is resolved by late binding at run time.
        Dim objContent As Object = ctlContent.GetContent(Me.ModuleID, ContentId)

        ' Count is read as a Boolean, true when nonzero; an empty selection keeps the record's
        ' existing categories, but the record is still updated below.
        If ctlCatSelect.SelectedIds.Count Then

            objContent.CategoryIds = ctlCatSelect.SelectedIds

        End If

        ctlContent.UpdateContent(Me.ModuleID, objContent, ContentController.UpdateType.Settings)


    End Sub

#End Region

End Class

End Namespace
