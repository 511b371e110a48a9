' Shows the related-content links of the current content, or an edit button when the page is in
' the main controller's edit view. The list combines the related contents chosen by hand with up
' to five contents picked automatically from wrapper modules of the portal that share at least one
' category with the current content. BindLibellesRelatedContent fills a DataTable keyed by link;
' GetCategoryLastestContent then gathers candidates through FillListContent, which keeps a capped
' list preferring recent updates. Duplicate links are dropped at every stage.
Imports System.Web.UI.WebControls
Imports DotNetNuke.Entities.Modules
Imports Pelviza.DNN.Modules.ModuleWorkflows.Business
Imports DotNetNuke.Common
Imports System.Data
Imports System
Imports System.Web.UI
Imports DotNetNuke.Entities
Imports DotNetNuke.Services
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Security
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.UI
Imports DotNetNuke.UI.Modules
Imports Pelviza.DNN.Modules.ModuleWorkflows.Settings
Imports Pelviza.DNN.Settings
Imports Pelviza.DNN.Modules.ModuleWorkflows.Providers

Namespace UI.Controls
  
    Public Class ViewRelatedContent
        Inherits WorkflowUserControlBase


#Region " Public Methods "

        ''' <summary>
        ''' Resolved lazily from the request and cached in ViewState. The value -1 is treated
        ''' throughout as "no current content".
        ''' </summary>
        Property ContentId() As Integer
            Get
                If ViewState("ContentId") Is Nothing Then
                    Dim ctrlcontent As New Business.ContentController
                    ViewState("ContentId") = ctrlcontent.GetContentId(Me.ModuleID, Me.Request)
                End If
                Return CType(ViewState("ContentId"), Integer)
            End Get
            Set(ByVal value As Integer)
                ViewState("ContentId") = value
            End Set
        End Property


#End Region


#Region " Event Handlers "

        Protected WithEvents cmdRelatedContent As System.Web.UI.WebControls.LinkButton
        Protected WithEvents pnlLibellesRelatedContent As System.Web.UI.WebControls.Panel
        Protected WithEvents lblLibRelatedContent As System.Web.UI.WebControls.Label
        Protected WithEvents repLibRelatedContent As System.Web.UI.WebControls.Repeater

        ''' <summary>
        ''' Runs only on the first load, so postbacks keep the state built then.
        ''' </summary>
        Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

            If Not Me.IsPostBack AndAlso Me.Visible Then

                Dim CodeModuleEditLINamespace As String = String.Empty
                Dim ModuleFlow As IModuleFlow = ModuleFlowFactory.GetModuleFlowByModuleId(ModuleID)
                If ModuleFlow IsNot Nothing Then
                    Dim controller As IModuleController = ModuleFlow.GetModuleController(ModuleFlow.GetMainItemType())
                    If controller IsNot Nothing Then
                        ' The edit control key stays empty when no module flow or controller
                        ' exists.
                        CodeModuleEditLINamespace = controller.GetEditControlKey
                    End If
                End If

                ' The edit button shows only when the request's "ctl" parameter equals the main
                ' controller's edit key, meaning the content is being edited.
                If ContentId <> -1 AndAlso (Not Request.Params("ctl") Is Nothing AndAlso Request.Params("ctl") = CodeModuleEditLINamespace) Then
                    Me.cmdRelatedContent.Visible = True
                    Me.pnlLibellesRelatedContent.Visible = False
                Else
                    Me.cmdRelatedContent.Visible = False
                    If ContentId <> -1 Then
                        Me.pnlLibellesRelatedContent.Visible = True
                        BindLibellesRelatedContent()
                    Else
                        pnlLibellesRelatedContent.Visible = False
                    End If
                End If
            End If
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Builds the rows bound to the repeater. It does nothing if the current content cannot be
        ''' loaded, and hides the panel if no row survives.
        ''' </summary>
        Private Sub BindLibellesRelatedContent()

            Dim ctrlContent As New Business.ContentController
            Dim CurrentContent As ContentInfo = ctrlContent.GetContent(ModuleID, ContentId)

            If Not CurrentContent Is Nothing Then

                Dim dt As New DataTable
                Dim clColonne As DataColumn
                'On initialise la lecture des libellés dans la collection CategoryIds de la page CurrentPage
                'Colonne Titre
                clColonne = New DataColumn("Titre", GetType(String))
                dt.Columns.Add(clColonne)
                'Colonne Lien
                clColonne = New DataColumn("Lien", GetType(String))
                ' The Lien column, which holds the link URL, is the column that Rows.Find
                ' searches. It is used to reject duplicate links both here and in
                ' GetCategoryLastestContent.
                dt.Columns.Add(clColonne)
                Dim clstColonne(1) As DataColumn
                clstColonne(0) = clColonne
                dt.PrimaryKey = clstColonne
                If CurrentContent.RelatedContents IsNot Nothing AndAlso CurrentContent.RelatedContents.Count > 0 Then

                    For Each page As Business.PageInfo In CurrentContent.RelatedContents
                        'Création d'une ligne et affectation de sa valeur
                        Dim Dr As DataRow = dt.NewRow
                        Dr.Item("Titre") = page.Title
                        Dim ModuleFlow As IModuleFlow = ModuleFlowFactory.GetModuleFlowByModuleId(page.ModuleId)
                        If ModuleFlow IsNot Nothing Then
                            Dim controller As IModuleController = ModuleFlow.GetModuleController(ModuleFlow.GetMainItemType())
                            If controller IsNot Nothing Then
                                ' The link opens the related page with the target controller's
                                ' query-string key set to the related content id.
                                Dr.Item("Lien") = DotNetNuke.Common.Globals.NavigateURL(page.PageID, "", "&" & controller.GetQueryString & "=" & page.ContentId)
                            Else
                                ' Without a controller or module flow, the link falls back to the
                                ' current page's URL.
                                Dr.Item("Lien") = DotNetNuke.Common.Globals.NavigateURL()
                            End If
                        Else
                            Dr.Item("Lien") = DotNetNuke.Common.Globals.NavigateURL()
                        End If

                        'Ajout de la ligne
                        If dt.Rows.Find(Dr.Item("Lien")) Is Nothing Then
                            dt.Rows.Add(Dr)
                        End If
                    Next
                End If

                ' Automatic suggestions are appended after the manual ones, so manual choices come
                ' first in the repeater.
                GetCategoryLastestContent(dt, CurrentContent)

                If dt.Rows.Count > 0 Then
                    Me.repLibRelatedContent.DataSource = dt
                    Me.repLibRelatedContent.DataBind()
                Else
                    Me.pnlLibellesRelatedContent.Visible = False
                End If

            End If

        End Sub

        ''' <summary>
        ''' Collects candidates from every module of the wrapper definition named in the call, in
        ''' this portal.
        ''' </summary>
        Private Sub GetCategoryLastestContent(ByRef dtRelatedContent As DataTable, ByVal CurrentContent As ContentInfo)

            Dim currentModuleFlow As IModuleFlow = ModuleFlowFactory.GetModuleFlowByModuleId(ModuleID)


            'Get the number of items added by manual selection
            Dim TailleListe As Integer = dtRelatedContent.Rows.Count

            'Create of filled the list of related content
            Dim ListRelatedContent As New List(Of ContentInfo)

            Dim objModules As New DotNetNuke.Entities.Modules.ModuleController
            Dim listmodules As ArrayList = objModules.GetModulesByDefinition(PortalSettings.PortalId, "Pelviza.ModuleWorkflows.ModuleWrapper")


            For Each module1 As DotNetNuke.Entities.Modules.ModuleInfo In listmodules
                Dim ModuleFlow As IModuleFlow = ModuleFlowFactory.GetModuleFlowByModuleId(module1.ModuleID)
                If ModuleFlow IsNot Nothing Then

                    Dim controller As IModuleController = ModuleFlow.GetModuleController(ModuleFlow.GetMainItemType())
                    If controller IsNot Nothing Then
                        ' A module without items holds a single content in its WrapperContent
                        ' setting. A module with items is scanned through its full content list.
                        If Not ModuleFlow.HasItems Then
                            ' The current module's own content is not one of its related contents.
                            If module1.ModuleID = ModuleID Then
                                Continue For
                            End If
                            Dim moduleSetting As WrapperSettings = SettingsController.GetModuleSettings(Of WrapperSettings)(SettingsScope.ModuleSettings, module1.ModuleID)
                            ' Each call caps the shared list at five entries.
                            FillListContent(CurrentContent, ListRelatedContent, moduleSetting.WrapperContent, module1.ModuleID, module1.TabID, controller.GetQueryString, 5)
                        Else
                            Dim ctrlContentList As New Business.ContentListController(controller, module1.ModuleID)
                            For Each content As ContentInfo In ctrlContentList.ContentList.Values
                                ' On ne met pas dans la liste des related le contenu courant lui-même
                                If Not (CurrentContent.ContentID = content.ContentID AndAlso ModuleFlow.GetMainItemType() Is currentModuleFlow.GetMainItemType) Then
                                    FillListContent(CurrentContent, ListRelatedContent, content, module1.ModuleID, module1.TabID, controller.GetQueryString, 5)
                                End If
                            Next
                        End If
                    End If
                End If
            Next

            'Fill the dtRelatedContent datatable with the list ordered
            For Each ContentComplementaire As ContentInfo In ListRelatedContent
                ' Candidates whose URL already appears among the manual links are not added again.
                If dtRelatedContent.Rows.Find(ContentComplementaire.Url) Is Nothing Then
                    Dim dr As DataRow = dtRelatedContent.NewRow
                    dr("Titre") = ContentComplementaire.Title
                    dr("Lien") = ContentComplementaire.Url
                    dtRelatedContent.Rows.Add(dr)
                End If
            Next

        End Sub

        ''' <summary>
        ''' Sets the ModuleID and Url of ContentToAdd in place, then adds it to the list only if it
        ''' shares a category with the current content. The list is capped at TailleListe entries.
        ''' </summary>
        Private Sub FillListContent(ByVal CurrentContent As ContentInfo, ByRef ListRelatedContent As List(Of ContentInfo), ByVal ContentToAdd As ContentInfo, ByVal ModuleIDToAdd As Integer, ByVal TabIDToAdd As Integer, ByVal QueryString As String, Optional ByVal TailleListe As Integer = 5)

            If ContentToAdd.ModuleID = -1 Then
                ContentToAdd.ModuleID = ModuleIDToAdd
            End If

            If Not String.IsNullOrEmpty(QueryString) Then
                ' The URL built here is the identity used for duplicate checks in EstDansListe and
                ' in the table.
                ContentToAdd.Url = DotNetNuke.Common.Globals.NavigateURL(TabIDToAdd, "", "&" & QueryString & "=" & ContentToAdd.ContentID.ToString)
            Else
                ContentToAdd.Url = DotNetNuke.Common.Globals.NavigateURL(TabIDToAdd)
            End If


            Dim bCategoryCommune As Boolean = False
            For Each IDCategory As Integer In CurrentContent.CategoryIds
                If ContentToAdd.CategoryIds.Contains(IDCategory) Then
                    bCategoryCommune = True
                    Exit For
                End If
            Next

            'Test if the content is not already present
            If bCategoryCommune And Not EstDansListe(ListRelatedContent, ContentToAdd) Then
                ' Until the list is full, candidates are appended in arrival order, so the list is
                ' not sorted by update time.
                If ListRelatedContent.Count < TailleListe Then
                    'Add the content to the list
                    ListRelatedContent.Add(ContentToAdd)
                Else
                    'Test if the content is more recent than one already in the list.
                    'If yes, bind all content of the list to one position higher and chage the index Max by content
                    For i As Integer = 0 To TailleListe - 1
                        ' Once the list is full, the candidate goes before the first entry it is
                        ' more recent than. For example, with cap 5 and update times 10, 8, 6, 4,
                        ' 2, a candidate at 7 goes to index 2 and the entry at 2 is dropped. A
                        ' candidate older than every entry is not added.
                        If ContentToAdd.LastUpdate > ListRelatedContent.Item(i).LastUpdate Then
                            'the content will replace one of the list
                            ListRelatedContent.Insert(i, ContentToAdd)
                            Exit For
                        End If
                    Next
                End If

                ' Trims the list back to the cap after an insertion.
                While ListRelatedContent.Count > TailleListe
                    ListRelatedContent.RemoveAt(TailleListe)
                End While
            End If
        End Sub

        ''' <summary>
        ''' Compares only the Url values, by a linear scan.
        ''' </summary>
        Private Function EstDansListe(ByRef ListRelatedContent As List(Of ContentInfo), ByVal ContentToAdd As ContentInfo) As Boolean

            For Each Comp As ContentInfo In ListRelatedContent
                If Comp.Url = ContentToAdd.Url Then
                    'The content already exist in the list
                    Return True
                End If
            Next
            Return False
        End Function


        ''' <summary>
        ''' Opens the EditRelatedContents control. When a content is known, both this module and the
        ''' content are passed as the target to edit; otherwise only the module id is passed.
        ''' </summary>
        Private Sub cmdRelatedContent_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRelatedContent.Click
            If ContentId <> -1 Then
                Me.Response.Redirect(DotNetNuke.Common.Globals.NavigateURL("EditRelatedContents", New String() {"&mid=" & ModuleID.ToString & "&RelatedMid=" & ModuleID.ToString & "&RelatedContentId=" & ContentId.ToString}))
            Else
                Me.Response.Redirect(DotNetNuke.Common.Globals.NavigateURL("EditRelatedContents", New String() {"&mid=" & ModuleID.ToString}))
            End If
        End Sub

#End Region

    End Class

End Namespace
