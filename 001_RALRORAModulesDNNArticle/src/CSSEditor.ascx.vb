' A module control for editing the CSS files kept in the module's TemplateCSS folder: it lists
' them, shows one in an edit panel, and saves, creates, clones or deletes files. LoadFiles fills
' ListBox1 from the folder, then opens the first file through Edit, or a new draft through AddNew
' when the folder holds no .css files. The edit panel works through txtName and txtTemplate.
' Update writes the file named in txtName and then reloads the list.
Imports System
Imports System.IO
Imports System.Web.UI

Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Services.Exceptions


Partial Class CSSEditor
    Inherits Entities.Modules.PortalModuleBase


    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        ' The list is filled only on the first request; on postbacks the controls keep their view
        ' state, so the click handlers still see the current selection.
        If Page.IsPostBack = False Then
            LoadFiles()
        End If


    End Sub

    Private Function ReadFromTextFile(ByVal filename As String) As String
        Dim strFileContent As String = ""
        Dim objStreamReader As StreamReader

        ' A missing file gives an empty string rather than an error.
        If File.Exists(Server.MapPath(filename)) Then
            objStreamReader = File.OpenText(Server.MapPath(filename))
            strFileContent = objStreamReader.ReadToEnd()
            objStreamReader.Close()
        End If

        Return strFileContent
    End Function

    Private Sub WriteToTextFile(ByVal filename As String)

        Dim fullPath As String = Path.GetFullPath(Server.MapPath(filename))
        If Not IsTemplateCssFile(fullPath) Then
            Exit Sub
        End If

        ' The text box content is HTML-decoded before it is saved, so entity-encoded text is
        ' written as plain characters.
        Dim txt As String = Server.HtmlDecode(txtTemplate.Text)
        Dim oWrite As StreamWriter
        ' CreateText makes a new file or overwrites an existing one.
        oWrite = File.CreateText(fullPath)
        oWrite.Write(txt)
        oWrite.Close()
    End Sub

    Private Function IsTemplateCssFile(ByVal fullPath As String) As Boolean
        ' Adding a trailing separator stops sibling folders from matching the prefix:
        ' "...\TemplateCSS2\a.css" fails, while "...\TemplateCSS\a.css" passes.
        Dim baseDir As String = Path.GetFullPath(Request.MapPath(Me.ModulePath & "TemplateCSS")).TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
        Return Path.GetFullPath(fullPath).StartsWith(baseDir, StringComparison.OrdinalIgnoreCase) _
            AndAlso String.Equals(Path.GetExtension(fullPath), ".css", StringComparison.OrdinalIgnoreCase)
    End Function

    Private Sub LoadFiles()
        Dim dirName As String
        Dim di As DirectoryInfo
        Dim fiArr As FileInfo()

        dirName = Request.MapPath(Me.ModulePath & "TemplateCSS")
        di = New DirectoryInfo(dirName)
        fiArr = di.GetFiles("*.css")

        ' Items show the file name and carry the full path as their value; the other methods
        ' rebuild paths from the Text.
        ListBox1.DataTextField = "Name"
        ListBox1.DataValueField = "FullName"
        ListBox1.DataSource = fiArr
        ListBox1.DataBind()

        If ListBox1.Items.Count > 0 Then

            ListBox1.Items(0).Selected = True

            ' When files exist, the first one is opened for editing right away.
            Edit()

        Else

            AddNew()

        End If

    End Sub

    Private Sub cmdEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEdit.Click
        Edit()
    End Sub

    Private Sub Edit()
        Try

            pnEdit.Visible = True
            ' With no selected item this line throws, and the exception goes to
            ' ProcessModuleLoadException.
            txtName.Text = ListBox1.SelectedItem.Text
            txtTemplate.Text = ReadFromTextFile(Me.ModulePath & "TemplateCSS/" & txtName.Text)

            ' The name is locked, so Update overwrites the file that was opened.
            txtName.Enabled = False

        Catch ex As Exception
            Exceptions.ProcessModuleLoadException(Me, ex)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            Response.Redirect(Globals.NavigateURL(), True)
        Catch ex As Exception
            Exceptions.ProcessModuleLoadException(Me, ex)
        End Try
    End Sub

    Private Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUpdate.Click

        ' If the path check fails, nothing is written, but the panel is still hidden and the list
        ' is still reloaded.
        WriteToTextFile(Me.ModulePath & "TemplateCSS/" & txtName.Text)

        pnEdit.Visible = False

        LoadFiles()

    End Sub

    Private Sub cmdAddNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddNew.Click
        AddNew()
    End Sub

    Public Sub AddNew()
        Try
            Dim rm As New Random()
            pnEdit.Visible = True
            ' The random number makes a name such as "NewCSS12345.css", which is unlikely to match
            ' an existing file.
            txtName.Text = "NewCSS" & rm.Next().ToString & ".css"
            ' A new file starts with the contents of DefaultCSS.css, or is empty if that file is
            ' missing.
            txtTemplate.Text = ReadFromTextFile(Me.ModulePath & "TemplateCSS/DefaultCSS.css")
            txtName.Enabled = True
        Catch ex As Exception
            Exceptions.ProcessModuleLoadException(Me, ex)
        End Try
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Dim strPath As String
        If Not ListBox1.SelectedItem Is Nothing Then
            strPath = Path.GetFullPath(Request.MapPath(Me.ModulePath & "TemplateCSS/" & ListBox1.SelectedItem.Text))
            If Not IsTemplateCssFile(strPath) Then
                Exit Sub
            End If
            File.Delete(strPath)
            ' Reloading selects the first remaining file, or opens a new draft if none are left.
            LoadFiles()
        End If
    End Sub

    Private Sub cmdClone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClone.Click
        If ListBox1.SelectedItem Is Nothing Then
            Exit Sub
        End If

        pnEdit.Visible = True
        ' "site.css" becomes "(New)site.css"; the name still ends in .css, so it passes the check
        ' in WriteToTextFile unless the user edits it.
        txtName.Text = "(New)" & ListBox1.SelectedItem.Text
        txtTemplate.Text = ReadFromTextFile(Me.ModulePath & "TemplateCSS/" & ListBox1.SelectedItem.Text)

        txtName.Enabled = True


    End Sub

    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
        Edit()
    End Sub
End Class
