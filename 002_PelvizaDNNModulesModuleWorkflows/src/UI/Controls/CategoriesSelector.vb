' Shows and edits the categories attached to one content item of a workflow module. On the first
' request Page_Load picks one of three layouts: two list boxes for moving categories between
' available and chosen, used when the request's ctl parameter matches the main item type's edit
' control key; a comma-separated read-only label, used otherwise when a content exists; or
' nothing. Add and remove clicks move items between the list boxes and rebuild SelectedIds from
' the chosen list, which persists in ViewState. The save link does nothing but raise
' UpdateCategories.
Imports Pelviza.DNN.Modules.ModuleWorkflows.Business

Imports Pelviza.DNN.UI

Namespace UI.Controls
    Public Class CategoriesSelector
        Inherits WorkflowUserControlBase

        Protected WithEvents pnlListesCategories As System.Web.UI.WebControls.Panel
        Protected WithEvents lblCategories As DotNetNuke.UI.UserControls.LabelControl
        Protected WithEvents lbCategories As System.Web.UI.WebControls.ListBox
        Protected WithEvents btnAjouterCategorie As System.Web.UI.WebControls.ImageButton
        Protected WithEvents btnSupprimerCategorie As System.Web.UI.WebControls.ImageButton
        Protected WithEvents lbCategoriesChoisies As System.Web.UI.WebControls.ListBox
        Protected WithEvents lnkSaveCategories As System.Web.UI.WebControls.LinkButton
        Protected WithEvents pnlLibellesCategories As System.Web.UI.WebControls.Panel
        Protected WithEvents lblLibCategories As System.Web.UI.WebControls.Label
        Protected WithEvents lblLibellesCategories As System.Web.UI.WebControls.Label

        Public Event UpdateCategories()

        ''' <summary>
        ''' Resolved lazily from the module and the current request through ContentController, then
        ''' cached in ViewState, so the lookup runs once and later postbacks reuse the stored id;
        ''' assigning a value replaces the lookup.
        ''' </summary>
        Public Property ContentId() As Integer
            Get
                If ViewState("ContentId") Is Nothing Then
                    Dim oController As New ContentController
                    ViewState("ContentId") = oController.GetContentId(Me.ModuleID, Request)
                End If
                Return CInt(ViewState("ContentId"))
            End Get
            Set(ByVal Value As Integer)
                ViewState("ContentId") = Value
            End Set
        End Property


        ''' <summary>
        ''' Created on first read and kept in ViewState, so Clear and Add on the returned list
        ''' change the stored instance and survive postbacks.
        ''' </summary>
        Public Property SelectedIds As Generic.List(Of Integer)
            Get
                If ViewState("SelectedIds") Is Nothing Then
                    ViewState("SelectedIds") = New Generic.List(Of Integer)
                End If
                Return CType(ViewState("SelectedIds"), Generic.List(Of Integer))
            End Get
            Set(value As Generic.List(Of Integer))
                ViewState("SelectedIds") = value
            End Set
        End Property

        ''' <summary>
        ''' The layout is chosen only on the first request and only while the control is visible; on
        ''' postbacks the panels keep the visibility restored from their view state.
        ''' </summary>
        Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

            If (Not Page.IsPostBack) AndAlso Visible Then
                ' Stays empty when no module flow or module controller is found for this module.
                Dim paramctl As String = String.Empty

                Dim oModuleFlow = ModuleFlowFactory.GetModuleFlowByModuleId(Me.ModuleID)

                If oModuleFlow IsNot Nothing Then
                    Dim oModuleController = oModuleFlow.GetModuleController(oModuleFlow.GetMainItemType)
                    If oModuleController IsNot Nothing Then
                        paramctl = oModuleController.GetEditControlKey
                    End If
                End If

                ' The edit layout is used only when the ctl parameter equals the edit control key.
                If Not Request.Params("ctl") Is Nothing AndAlso Request.Params("ctl") = paramctl Then

                    ' With ContentId -1 the lists are still shown, but the save link is hidden.
                    If ContentId = -1 Then
                        lnkSaveCategories.Visible = False
                    End If
                    pnlListesCategories.Visible = True
                    pnlLibellesCategories.Visible = False
                    BindListeCategories()
                Else
                    ' Outside the edit control, categories are listed read-only only for an
                    ' existing content; ContentId -1 hides both panels.
                    If ContentId <> -1 Then
                        pnlListesCategories.Visible = False
                        pnlLibellesCategories.Visible = True
                        BindLibelleCategories()
                    Else
                        pnlListesCategories.Visible = False
                        pnlLibellesCategories.Visible = False
                    End If
                End If

            End If

        End Sub

        Protected Sub btnAjouterCategorie_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnAjouterCategorie.Click
            ' Moves the selected available category to the chosen list; with nothing selected,
            ' only the reset and resync below run.
            If Not lbCategories.SelectedIndex = -1 Then
                lbCategoriesChoisies.Items.Add(lbCategories.SelectedItem)
                lbCategories.Items.Remove(lbCategories.SelectedItem)
            End If
            ' The moved ListItem keeps its Selected flag, so both selections are cleared to avoid
            ' carrying a stale selection into the other list.
            lbCategories.SelectedIndex = -1
            lbCategoriesChoisies.SelectedIndex = -1

            SetSelectedCategories()
        End Sub

        Protected Sub btnSupprimerCategorie_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSupprimerCategorie.Click
            If Not lbCategoriesChoisies.SelectedIndex = -1 Then
                lbCategories.Items.Add(lbCategoriesChoisies.SelectedItem)
                lbCategoriesChoisies.Items.Remove(lbCategoriesChoisies.SelectedItem)
            End If
            lbCategories.SelectedIndex = -1
            lbCategoriesChoisies.SelectedIndex = -1

            SetSelectedCategories()
        End Sub

        ''' <summary>
        ''' Binds every available category, then moves those already attached to the content into
        ''' the chosen list by matching CategoryID against item values; attached categories that are
        ''' not in the available set are skipped.
        ''' </summary>
        Private Sub BindListeCategories()
            Dim ListeCategorie As Generic.Dictionary(Of Integer, CategoryInfo)
            ListeCategorie = CategoryController.GetAvailableCategories(Me.ModuleID, True)
            If Not ListeCategorie Is Nothing Then
                Dim oListe As Generic.List(Of CategoryInfo)
                oListe = New Generic.List(Of CategoryInfo)(CategoryController.GetAvailableCategories(Me.ModuleID, True).Values)
                lbCategories.DataSource = oListe
                lbCategories.DataTextField = "Name"
                lbCategories.DataValueField = "CategoryID"
                lbCategories.DataBind()

                Dim oContentController As New ContentController
                Dim ListCategoriesContent As Generic.List(Of CategoryInfo)
                ListCategoriesContent = oContentController.GetContentCategories(Me.ModuleID, ContentId)
                If Not ListCategoriesContent Is Nothing Then

                    For Each oCategorie As CategoryInfo In ListCategoriesContent
                        Dim oItem As System.Web.UI.WebControls.ListItem = lbCategories.Items.FindByValue(oCategorie.CategoryID.ToString)
                        If oItem IsNot Nothing Then
                            lbCategoriesChoisies.Items.Add(oItem)
                            lbCategories.Items.Remove(oItem)
                        End If
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' Joins the content's category names with a comma and a space, so names A, B and C give
        ''' "A, B, C"; with no categories the read-only panel is hidden instead.
        ''' </summary>
        Private Sub BindLibelleCategories()
            Dim ContentCategories As String = String.Empty
            Dim oContentController As New ContentController
            Dim ListCategoriesContent As Generic.List(Of CategoryInfo)
            ListCategoriesContent = oContentController.GetContentCategories(Me.ModuleID, ContentId)
            If Not ListCategoriesContent Is Nothing AndAlso ListCategoriesContent.Count > 0 Then
                For Each oCategorie As CategoryInfo In ListCategoriesContent
                    If Not String.IsNullOrEmpty(ContentCategories) Then
                        ContentCategories += ", "
                    End If
                    ContentCategories += oCategorie.Name
                Next
                lblLibellesCategories.Text = ContentCategories
            Else
                pnlLibellesCategories.Visible = False
            End If
        End Sub

        ''' <summary>
        ''' Rebuilds SelectedIds from scratch in chosen-list order, so it mirrors
        ''' lbCategoriesChoisies after each move; item values that are not numeric are skipped.
        ''' </summary>
        Protected Sub SetSelectedCategories()
            Me.SelectedIds.Clear()
            For Each item As System.Web.UI.WebControls.ListItem In lbCategoriesChoisies.Items
                If IsNumeric(item.Value) Then
                    Me.SelectedIds.Add(Convert.ToInt32(item.Value))
                End If
            Next
        End Sub

        ''' <summary>
        ''' The event carries no arguments; handlers get the current choice through SelectedIds and
        ''' ContentId.
        ''' </summary>
        Private Sub lnkSaveCategories_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSaveCategories.Click
            RaiseEvent UpdateCategories()
        End Sub

    End Class

End Namespace
