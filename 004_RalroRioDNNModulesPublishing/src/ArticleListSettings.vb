Imports System.IO

''' <summary>The list module's settings: its template (a file of ArticleList/Templates), what it lists, the page size and the slideshow's next-button image; a link to the XML export and import.</summary>
Public Class ArticleListSettings
    Inherits DotNetNuke.Entities.Modules.ModuleSettingsBase

    Protected ddlTemplate As DropDownList
    Protected ddlListContent As DropDownList
    Protected txtArticlesPerPage As TextBox
    Protected ctlNextButton As FckImageUpload
    Protected lnkImportExport As HyperLink

    Public Overrides Sub LoadSettings()
        ' On a postback this returns early, so the user's edits are not overwritten by stored
        ' values before UpdateSettings reads them. It also keeps the template list, which view
        ' state already holds, from being filled a second time.
        If IsPostBack Then Return
        ' Each item is a bare .ascx file name. ArticleListView appends that same form to the
        ' Templates path when it loads the template.
        For Each f As String In Directory.GetFiles(Server.MapPath(Common.PathToArticleList & "Templates"), "*.ascx")
            ddlTemplate.Items.Add(Path.GetFileName(f))
        Next
        Dim template As String = CStr(Settings("ListTemplate"))
        ' With no module setting, the global default is preselected, so the list shows the
        ' template the view would render.
        If String.IsNullOrEmpty(template) Then template = (New DAL.ControllerGlobalSettings).GetGlobalSettingLogical(PortalId, Common.GlobalSettingsKeys.DefaultArticleListTemplate)
        Select1(ddlTemplate, template)
        Select1(ddlListContent, CStr(Settings("ListContent")))
        txtArticlesPerPage.Text = CStr(Settings("ArticlesPerPage"))
        ctlNextButton.SetSelectedImagePath(ResolveUrl(Convert.ToString(Settings("SlideNextButton"))))
        lnkImportExport.NavigateUrl = EditUrl("ImportExport")
    End Sub

    ''' <summary>
    ''' The value is selected only if it matches an item. A Nothing or unknown value leaves the
    ''' current selection instead of making SelectedValue throw.
    ''' </summary>
    Private Shared Sub Select1(ByVal list As DropDownList, ByVal value As String)
        Dim item As ListItem = list.Items.FindByValue(If(value, ""))
        If item IsNot Nothing Then list.SelectedValue = item.Value
    End Sub

    Public Overrides Sub UpdateSettings()
        Dim mc As New DotNetNuke.Entities.Modules.ModuleController
        mc.UpdateModuleSetting(ModuleId, "ListTemplate", ddlTemplate.SelectedValue)
        mc.UpdateModuleSetting(ModuleId, "ListContent", ddlListContent.SelectedValue)
        ' A blank page size deletes the setting rather than storing an empty string. The image on
        ' the next lines follows the same rule.
        If txtArticlesPerPage.Text.Trim() = "" Then mc.DeleteModuleSetting(ModuleId, "ArticlesPerPage") Else mc.UpdateModuleSetting(ModuleId, "ArticlesPerPage", txtArticlesPerPage.Text.Trim())
        Dim image As String = ctlNextButton.GetSelectedImagePath()
        If image = "" Then mc.DeleteModuleSetting(ModuleId, "SlideNextButton") Else mc.UpdateModuleSetting(ModuleId, "SlideNextButton", image)
    End Sub
End Class
