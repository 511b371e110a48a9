' Edits the XML import templates kept in the module's ImportTemplates folder. LoadFiles lists the
' *.xml files there, and Edit passes the selected file's text through ImportTemplate.LoadTemplate
' into the form's text boxes. Update works the other way: it builds an ImportTemplate from the
' boxes, serializes it with SaveTemplate, writes it under the name in txtTemplateFile and then
' relists the folder. Add-new and clone only fill the form, so a file is created only by Update.
' Between postbacks, the Enabled flag of txtTemplateFile holds the mode: disabled means an
' existing file is being overwritten, and enabled means a new name may be typed.
Imports System
Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports RALRORA.Modules.DNNArticle.ImportTemplate
Imports DotNetNuke.Entities.Portals

Partial Class ImportTemplateEditor
    Inherits Entities.Modules.PortalModuleBase

#Region " Page Load "

    ''' <summary>
    ''' Only the first request lists the folder. On postbacks the list and the form keep their view
    ''' state, so the event handlers see the user's selection and edits.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not Page.IsPostBack Then
            LoadFiles()
        End If
    End Sub

#End Region


    ''' <summary>
    ''' Maps the virtual path to disk and returns the whole file text, or an empty string when no
    ''' such file exists.
    ''' </summary>
    Private Function ReadFromTextFile(ByVal filename As String) As String
        Dim strTemp As String = ""
        Dim objStreamReader As StreamReader
        If File.Exists(Server.MapPath(filename)) Then
            objStreamReader = File.OpenText(Server.MapPath(filename))
            strTemp = objStreamReader.ReadToEnd()
            objStreamReader.Close()
        End If
        Return strTemp
    End Function


    ''' <summary>
    ''' Rebinds the list from the folder on each call and always leaves the form showing something:
    ''' the first file opened for editing, or a blank new template when the folder holds no .xml
    ''' files.
    ''' </summary>
    Private Sub LoadFiles()
        Dim templatepath As String
        templatepath = Request.MapPath(ModulePath & "ImportTemplates/")
        Dim objDir As New DirectoryInfo(templatepath)
        Dim f As IO.FileInfo() = objDir.GetFiles("*.xml")
        ListBox1.DataTextField = "Name"
        ListBox1.DataValueField = "FullName"
        ListBox1.DataSource = f
        ListBox1.DataBind()
        If ListBox1.Items.Count > 0 Then
            ListBox1.Items(0).Selected = True
            Edit()
        Else
            AddNew()
        End If
    End Sub

    Private Sub cmdEdit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdEdit.Click
        Edit()
    End Sub

    ''' <summary>
    ''' Loads the selected file into the form. With no selection, the SelectedItem access throws and
    ''' the exception goes to ProcessModuleLoadException. The name box is disabled so that Update
    ''' overwrites this same file.
    ''' </summary>
    Private Sub Edit()
        Try
            pnEdit.Visible = True

            txtTemplateFile.Text = ListBox1.SelectedItem.Text
            Dim strTmp As String
            Dim objImportTemplate As ImportTemplate
            strTmp = ReadFromTextFile(ModulePath & "ImportTemplates/" & txtTemplateFile.Text)
            objImportTemplate = ImportTemplate.LoadTemplate(strTmp)

            txtKeyWordofImportFile.Text = objImportTemplate.FileName
            txtRootName.Text = objImportTemplate.RootName
            txtItemNodeName.Text = objImportTemplate.ItemNodeName
            txtTitleField.Text = objImportTemplate.TitleField
            txtContentField.Text = objImportTemplate.ContentField
            txtSummaryField.Text = objImportTemplate.SummaryField
            txtImageURLField.Text = objImportTemplate.ImageURLField
            txtExpireDateField.Text = objImportTemplate.ExpireDateField
            txtPublishDateField.Text = objImportTemplate.PublishDateField
            txtRelatedURLField.Text = objImportTemplate.RelatedURLField
            txtCreatedByUser.Text = objImportTemplate.CreatedByUser
            txtTemplateFile.Enabled = False
        Catch exc As Exception ' Module failed to load
            ProcessModuleLoadException(Me, exc)
        End Try

    End Sub


    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        Try
            Response.Redirect(NavigateURL, True)
        Catch exc As Exception ' Module failed to load
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub



    ''' <summary>
    ''' An invalid name ends the handler with no message. After the write, LoadFiles selects the
    ''' first file again, so the form then shows that file and not necessarily the one just saved.
    ''' </summary>
    Private Sub cmdUpdate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdUpdate.Click
        If Not IsTemplateFileName(txtTemplateFile.Text) Then
            Exit Sub
        End If
        Dim objImportTemplate As New ImportTemplate
        Dim strTmp As String
        objImportTemplate.FileName = txtKeyWordofImportFile.Text
        objImportTemplate.RootName = txtRootName.Text
        objImportTemplate.ItemNodeName = txtItemNodeName.Text
        objImportTemplate.TitleField = txtTitleField.Text
        objImportTemplate.ContentField = txtContentField.Text
        objImportTemplate.SummaryField = txtSummaryField.Text
        objImportTemplate.ImageURLField = txtImageURLField.Text
        objImportTemplate.ExpireDateField = txtExpireDateField.Text
        objImportTemplate.PublishDateField = txtPublishDateField.Text
        objImportTemplate.RelatedURLField = txtRelatedURLField.Text
        objImportTemplate.CreatedByUser = txtCreatedByUser.Text
        strTmp = SaveTemplate(objImportTemplate)
        pubModule.WriteToTextFile(Server.MapPath(ModulePath & "ImportTemplates/" & txtTemplateFile.Text), strTmp)
        pnEdit.Visible = False
        LoadFiles()
    End Sub

    ''' <summary>
    ''' Accepts only a bare file name with no invalid characters, no folder part, and an .xml
    ''' extension in any letter case. For example, "news.XML" passes, while "sub/news.xml" and
    ''' "news.txt" fail.
    ''' </summary>
    Private Function IsTemplateFileName(ByVal fileName As String) As Boolean
        If String.IsNullOrEmpty(fileName) OrElse fileName.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0 Then
            Return False
        End If
        If fileName <> Path.GetFileName(fileName) Then
            Return False
        End If
        Return String.Equals(Path.GetExtension(fileName), ".xml", StringComparison.OrdinalIgnoreCase)
    End Function

    Private Sub cmdAddNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAddNew.Click
        AddNew()
    End Sub

    ''' <summary>
    ''' Clears every field and proposes "ModuleName.xml" as the name. Nothing is written until
    ''' Update, which must first pass IsTemplateFileName.
    ''' </summary>
    Public Sub AddNew()
        Try
            Dim rd As New Random

            pnEdit.Visible = True
            txtTemplateFile.Text = "ModuleName.xml"
            txtKeyWordofImportFile.Text = ""
            txtRootName.Text = ""
            txtItemNodeName.Text = ""
            txtTitleField.Text = ""
            txtContentField.Text = ""
            txtSummaryField.Text = ""
            txtImageURLField.Text = ""
            txtExpireDateField.Text = ""
            txtPublishDateField.Text = ""
            txtRelatedURLField.Text = ""
            txtCreatedByUser.Text = ""
            txtTemplateFile.Enabled = True
        Catch exc As Exception ' Module failed to load
            ProcessModuleLoadException(Me, exc)
        End Try

    End Sub

    ''' <summary>
    ''' Deletes the file in the templates folder named by the selected item's text, then relists,
    ''' which reopens the first remaining file or a blank template.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDelete.Click
        If Not ListBox1.SelectedItem Is Nothing Then
            Dim filename As String = Request.MapPath(ModulePath & "ImportTemplates/" & ListBox1.SelectedItem.Text)
            IO.File.Delete(filename)
            LoadFiles()
        End If
    End Sub

    ''' <summary>
    ''' Copies the selected template into the form under "(New)" plus the original name, so
    ''' "rss.xml" becomes "(New)rss.xml". It enables the name box so that Update writes a new file
    ''' and leaves the source unchanged.
    ''' </summary>
    Private Sub cmdClone_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClone.Click
        If ListBox1.SelectedItem Is Nothing Then
            Exit Sub
        End If
        pnEdit.Visible = True
        txtTemplateFile.Text = "(New)" & ListBox1.SelectedItem.Text

        Dim strTmp As String
        Dim objImportTemplate As ImportTemplate
        strTmp = ReadFromTextFile(ModulePath & "ImportTemplates/" & ListBox1.SelectedItem.Text)
        objImportTemplate = ImportTemplate.LoadTemplate(strTmp)

        txtKeyWordofImportFile.Text = objImportTemplate.FileName
        txtRootName.Text = objImportTemplate.RootName
        txtItemNodeName.Text = objImportTemplate.ItemNodeName
        txtTitleField.Text = objImportTemplate.TitleField
        txtContentField.Text = objImportTemplate.ContentField
        txtSummaryField.Text = objImportTemplate.SummaryField
        txtImageURLField.Text = objImportTemplate.ImageURLField
        txtExpireDateField.Text = objImportTemplate.ExpireDateField
        txtPublishDateField.Text = objImportTemplate.PublishDateField
        txtRelatedURLField.Text = objImportTemplate.RelatedURLField
        txtCreatedByUser.Text = objImportTemplate.CreatedByUser
        txtTemplateFile.Enabled = True
    End Sub

    ''' <summary>
    ''' Reloads the form from the newly selected file, which replaces any unsaved edits in the text
    ''' boxes.
    ''' </summary>
    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
        Edit()
    End Sub
End Class
