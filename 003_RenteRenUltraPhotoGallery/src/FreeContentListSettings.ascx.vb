' Settings editor for a module that shows content taken from a chosen gallery module instance. On
' first load Page_Load fills the lists and restores the stored values. It then calls the change
' handlers directly so that visibility and dependent lists match those values, and on later
' postbacks the same handlers run as the user changes selections. The content type decides which
' of three sort lists is visible and which DisplayTemplates subfolder feeds the core template
' list. btnUpdate_Click writes back only the visible sort list and, when custom templates are
' chosen, the four template texts.
Imports System
Imports System.Collections
Imports System.Data.SqlClient
Imports System.IO
Imports System.Web.UI.WebControls

Imports DotNetNuke
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Security
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Common

Imports RenteRen.UltraPhotoGallery.DataHelper
Imports RenteRen.UltraPhotoGallery.ImageHelper


Public MustInherit Partial Class FreeContentListSettings
    Inherits GlbControlBase

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object

#Region "Private Methods"

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            If Not Page.IsPostBack Then

                ' Each gallery instance becomes one item whose value joins the tab and module ids,
                ' so TabID 55 and ModuleID 371 give "55|371"; btnUpdate_Click and
                ' cboModules_SelectedIndexChanged split this value again.
                Dim modules As ArrayList = GetModuleInstances("RenteRen - UltraPhotoGallery")
                Dim i As Integer
                For i = 0 To modules.Count - 1
                    Dim module_ As ModuleInfo = CType(modules(i), ModuleInfo)

                    cboModuleTabId.Items.Add(New ListItem(module_.ModuleTitle, module_.TabID.ToString() & "|" & module_.ModuleID.ToString()))
                Next

                MakeSelection(cboModuleTabId, Settings("TabId") & "|" & Settings("ModuleId"))

                MakeSelection(cboContentType, Settings("ContentType"))

                ' Called directly before SortBy and TemplateFolder are restored, because it sets
                ' which sort list is visible and refills cboCoreTemplates.
                cboContentType_SelectedIndexChanged(Nothing, Nothing)

                MakeSelection(cboSortBy, Settings("SortBy"))

                cboSortBy_SelectedIndexChanged(Nothing, Nothing)
                ' The same stored SortBy goes to all three sort lists, but only the one left
                ' visible by the content type is read back on save.
                MakeSelection(cboSortBy2, Settings("SortBy"))
                MakeSelection(cboSortBy3, Settings("SortBy"))
                ' Binds the albums of the selected gallery module, so it must run after that
                ' module is selected and before the Albums setting is restored.
                cboModules_SelectedIndexChanged(Nothing, Nothing)
                MakeSelection(cboAlbums, Settings("Albums"))

                ' Compared against "True", which is the text Boolean.ToString writes in
                ' btnUpdate_Click.
                chkUseLightbox.Checked = Settings("UseLightbox") = "True"

                MakeSelection(cboMaxResults, Settings("MaxResults"))

                MakeSelection(cboCoreTemplates, Settings("TemplateFolder"))
                txtUserKey.Text = Settings("UserKey")

                ' Only the exact text "False" selects custom templates; any other stored value
                ' falls through to core templates.
                If Settings("UseCoreTemplates") = "False" Then
                    rdoCustomTemplates.Checked = True
                    rdoCoreTemplates.Checked = False
                    txtHtmlHeader.Text = LongModuleSetting("HeaderTemplate")
                    txtHtmlBody.Text = Settings("BodyTemplate")
                    txtHtmlFooter.Text = LongModuleSetting("FooterTemplate")
                    txtHtmlSeparator.Text = Settings("SeparatorTemplate")
                Else
                    rdoCoreTemplates.Checked = True
                    rdoCustomTemplates.Checked = False
                End If
                ' Syncs panel visibility with the radio buttons. Because this is not a postback,
                ' the handler does not reload template files, so the stored custom texts set above
                ' stay in the boxes.
                rdoCoreTemplates_CheckedChanged(Nothing, Nothing)
                LocalizeDropDownList(cboSortBy)
                LocalizeDropDownList(cboSortBy2)
                LocalizeDropDownList(cboSortBy3)
                LocalizeDropDownList(cboContentType)
                LocalizeDropDownList(cboMaxResults)
            End If
        Catch ex As Exception
            ProcessModuleLoadException(Me, ex)
        End Try

    End Sub

    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        Try
            If Page.IsValid = False Then Exit Sub

            Dim tabid_moduleid = cboModuleTabId.SelectedValue
            ' IndexOf > 0 needs a separator after at least one character; without one, the stored
            ' TabId and ModuleId are left as they were.
            If tabid_moduleid.IndexOf("|") > 0 Then
                Dim s() = tabid_moduleid.Split("|".ToCharArray())
                Settings("TabId") = s(0)
                Settings("ModuleId") = s(1)
            End If

            Settings("ContentType") = cboContentType.SelectedValue

            ' Only the visible sort list is saved, and UserKey is saved only with cboSortBy, which
            ' is the list shown for photo and media content.
            If cboSortBy.Visible = True Then
                Settings("SortBy") = cboSortBy.SelectedValue
                Settings("UserKey") = txtUserKey.Text
            ElseIf cboSortBy2.Visible = True Then
                Settings("SortBy") = cboSortBy2.SelectedValue
            ElseIf cboSortBy3.Visible = True Then
                Settings("SortBy") = cboSortBy3.SelectedValue
            End If

            Settings("Albums") = cboAlbums.SelectedValue

            Settings("MaxResults") = cboMaxResults.SelectedValue

            ' When core templates are chosen, the custom template settings are not touched, so
            ' earlier custom texts stay stored; TemplateFolder below is saved in both cases.
            If rdoCoreTemplates.Checked = True Then
                Settings("UseCoreTemplates") = True.ToString()
            Else
                Settings("UseCoreTemplates") = False.ToString()
                LongModuleSetting("HeaderTemplate") = txtHtmlHeader.Text
                Settings("BodyTemplate") = txtHtmlBody.Text
                LongModuleSetting("FooterTemplate") = txtHtmlFooter.Text
                Settings("SeparatorTemplate") = txtHtmlSeparator.Text
            End If
            Settings("TemplateFolder") = cboCoreTemplates.SelectedValue

            Settings("UseLightbox") = chkUseLightbox.Checked.ToString()

            Response.Redirect(NavigateURL())
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Try
            Response.Redirect(NavigateURL(), True)
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Private Sub cboModules_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboModuleTabId.SelectedIndexChanged
        Dim tabid_moduleid = cboModuleTabId.SelectedValue
        ' Uses the same separator check as on save, and the module id half, s(1), decides whose
        ' albums are listed.
        If tabid_moduleid.IndexOf("|") > 0 Then
            Dim s() = tabid_moduleid.Split("|".ToCharArray())
            Dim albums As ArrayList = AlbumController.List(Utility.SafeParse(s(1)))

            cboAlbums.DataSource = albums
            cboAlbums.DataBind()
            ' Inserted after DataBind so binding does not drop it; the value "0" stands for all
            ' albums and is what gets saved when it is chosen.
            cboAlbums.Items.Insert(0, New ListItem("<" & Localize("AllAlbums") & ">", "0"))
        End If
    End Sub

    ''' <summary>
    ''' Handles both radio buttons. Only on a postback with custom templates shown does it copy the
    ''' four files of the chosen core template into the text boxes, replacing whatever they held, so
    ''' custom editing starts from that template.
    ''' </summary>
    Public Sub rdoCoreTemplates_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rdoCustomTemplates.CheckedChanged, rdoCoreTemplates.CheckedChanged
        cboCoreTemplates.Visible = rdoCoreTemplates.Checked
        pnlCustomTemplates.Visible = rdoCustomTemplates.Checked

        If pnlCustomTemplates.Visible And Page.IsPostBack Then
            Dim ContentType As String = cboContentType.SelectedValue
            If ContentType = "Medias" Or ContentType = "Videos" Or ContentType = "Audios" Or ContentType = "Flashs" Then
                ContentType = "Photos"
            End If
            ' Media, video, audio and Flash content share the photo templates, so "Videos" with
            ' folder "Default" reads ModulePath & "DisplayTemplates/Photos/Default/Header.txt".
            Dim templateFolder As String = ModulePath & "DisplayTemplates/" & ContentType & "/" & cboCoreTemplates.SelectedValue & "/"

            txtHtmlHeader.Text = Utility.ReadText(Server.MapPath(templateFolder & "Header.txt"))
            txtHtmlBody.Text = Utility.ReadText(Server.MapPath(templateFolder & "Body.txt"))
            txtHtmlFooter.Text = Utility.ReadText(Server.MapPath(templateFolder & "Footer.txt"))
            txtHtmlSeparator.Text = Utility.ReadText(Server.MapPath(templateFolder & "Separator.txt"))
        End If
    End Sub

    Private Sub cboContentType_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboContentType.SelectedIndexChanged
        Dim ContentType As String = cboContentType.SelectedValue()
        If ContentType = "Medias" Or ContentType = "Videos" Or ContentType = "Audios" Or ContentType = "Flashs" Then
            ContentType = "Photos"
        End If
        ' Albums shows cboSortBy3 and the lightbox option; Photos, and the media types mapped to
        ' it above, get cboSortBy and the album filter panel; any other type gets cboSortBy2.
        Select Case ContentType
            Case "Albums"
                cboSortBy.Visible = False
                cboSortBy2.Visible = False
                cboSortBy3.Visible = True
                pnlUseLightbox.Visible = True
                pnlInAlbum.Visible = False

            Case "Photos"
                cboSortBy.Visible = True
                cboSortBy2.Visible = False
                cboSortBy3.Visible = False
                pnlUseLightbox.Visible = False
                pnlInAlbum.Visible = True

            Case Else
                cboSortBy.Visible = False
                cboSortBy2.Visible = True
                cboSortBy3.Visible = False
                pnlUseLightbox.Visible = False
                pnlInAlbum.Visible = True
        End Select

        ' Rebuilds the core template list from the subfolder names under DisplayTemplates/<type>
        ' and then reselects the stored folder; Directory.GetDirectories throws if that type has
        ' no folder.
        cboCoreTemplates.Items.Clear()
        Dim templatesPath As String = Server.MapPath(ModulePath & "DisplayTemplates/" & ContentType)
        Dim folders() As String = Directory.GetDirectories(templatesPath)
        For j As Integer = 0 To folders.Length - 1
            cboCoreTemplates.Items.Add(Path.GetFileName(folders(j)))
        Next
        MakeSelection(cboCoreTemplates, Settings("TemplateFolder"))
    End Sub

    Private Sub cboSortBy_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboSortBy.SelectedIndexChanged
        Dim SortBy As String = cboSortBy.SelectedValue()

        ' The user key panel appears only for the value spelled "SpeceficUser's", which must match
        ' the list item value exactly.
        If SortBy = "SpeceficUser's" Then
            pnlUserKey.Visible = True
        Else
            pnlUserKey.Visible = False
        End If
    End Sub
#End Region
End Class
