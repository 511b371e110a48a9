Imports System.IO
Imports System.Web
Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Security
Imports DotNetNuke.UI
Imports DotNetNuke.UI.Skins
Imports DotNetNuke.UI.Skins.Controls
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class TemplateEditor
    Inherits Entities.Modules.PortalModuleBase


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Users who cannot edit the module are sent back to the page unless they belong to one of
        ' the roles in the LayoutDesignerRoles module setting; passing True to Redirect ends the
        ' current response.
        If Me.IsEditable = False And PortalSecurity.IsInRoles(Me.LayoutDesignerRoles) = False Then Response.Redirect(Globals.NavigateURL, True)

        txtTemp.DefaultMode = ("BASIC")
        ' The list is only built on the first request. On postbacks it comes back from view state,
        ' and the event handlers call LoadFiles again when needed.
        If Page.IsPostBack = False Then
            LoadFiles()
        End If
    End Sub

    ''' <summary>
    ''' A missing file gives an empty string, not an exception, so a new or missing template opens
    ''' as an empty editor.
    ''' </summary>
    Private Function ReadFromTextFile(ByVal filename As String) As String
        Dim mytext As String = ""
        If File.Exists(Server.MapPath(filename)) Then
            Dim objstream As StreamReader
            objstream = File.OpenText(Server.MapPath(filename))
            mytext = objstream.ReadToEnd
            objstream.Close()
        End If

        Return mytext
    End Function

    Private Sub WriteToTextFile(ByVal filename As String)
        Dim tmp As String
        ' Entities in the editor text are decoded before writing, so markup such as &lt;div&gt; is
        ' saved as <div>. File.CreateText replaces any existing file of that name.
        tmp = HttpUtility.HtmlDecode(txtTemp.Text)
        Dim objStream As StreamWriter
        objStream = File.CreateText(Server.MapPath(filename))
        objStream.Write(tmp)
        objStream.Close()
    End Sub

    Private Sub LoadFiles()
        Dim stMyPath As String
        ' The folder is Templates plus the selected template type. On Windows the "*.htm" pattern
        ' also matches ".html" files, because the extension has three characters.
        stMyPath = Me.Request.MapPath(ModulePath + "Templates/" + cboTemplateType.SelectedValue)
        Dim di As New DirectoryInfo(stMyPath)
        Dim aryFi As FileInfo() = di.GetFiles("*.htm")

        ListBox1.DataTextField = "Name"
        ' Edit, Clone and Delete rebuild the path from the item's Text (the file name), not from
        ' this FullName value.
        ListBox1.DataValueField = "FullName"
        ListBox1.DataSource = (aryFi)
        ListBox1.DataBind()
        If ListBox1.Items.Count > 0 Then
            ' After a save or a type change, the file named in txtName is selected again if it
            ' exists; otherwise the first file is. For example, after saving "list.htm" that item
            ' stays selected.
            If txtName.Text = "" Then
                ListBox1.Items(0).Selected = True
            Else
                If ListBox1.Items.FindByText(txtName.Text) IsNot Nothing Then
                    ListBox1.ClearSelection()
                    ListBox1.Items.FindByText(txtName.Text).Selected = True
                Else
                    ListBox1.ClearSelection()
                    ListBox1.Items(0).Selected = True
                End If
            End If

            ' A non-empty list always opens the selected file, and an empty folder starts a new
            ' template instead.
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
            ' LoadFiles selects an item before calling Edit, and ListBox events only fire for a
            ' selection. Any failure here goes to ProcessModuleLoadException.
            txtName.Text = ListBox1.SelectedItem.Text
            txtTemp.Text = ReadFromTextFile(ModulePath + "Templates/" + cboTemplateType.SelectedValue & txtName.Text)
            ' The name is locked while editing an existing file, so Update writes back to that
            ' same file.
            txtName.Enabled = False
        Catch exc As Exception
            'Module failed to load
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try

            Response.Redirect(NavigateURL, True)
        Catch exc As Exception
            'Module failed to load
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Private Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUpdate.Click

        ' Empty names, "." and "..", and names with invalid file-name characters are refused
        ' without any message.
        If Not IsPlainFileName(txtName.Text) Then
            Exit Sub
        End If
        WriteToTextFile(ModulePath + "Templates/" + cboTemplateType.SelectedValue + txtName.Text)
        pnEdit.Visible = False
        ' txtName still holds the saved name, so LoadFiles reselects that file and Edit shows the
        ' panel again.
        LoadFiles()

        Skin.AddModuleMessage(Me, Localization.GetString("UpdateSuccess.Text", Me.LocalResourceFile), Skins.Controls.ModuleMessage.ModuleMessageType.GreenSuccess)


    End Sub

    Private Function IsPlainFileName(ByVal name As String) As Boolean
        ' For example, "  " and " .. " are rejected after trimming, and "a/b.htm" is rejected
        ' because '/' is an invalid file-name character.
        If String.IsNullOrEmpty(name) OrElse name.Trim() = "" Then Return False
        If name.Trim() = "." OrElse name.Trim() = ".." Then Return False
        Return name.IndexOfAny(Path.GetInvalidFileNameChars()) < 0
    End Function

    Private Sub cmdAddNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddNew.Click
        AddNew()
    End Sub

    Public Sub AddNew()
        Try
            Dim rd As New Random()
            pnEdit.Visible = True
            ' The name gets a random non-negative number, for example "NewTemplate51234.htm". The
            ' text starts from the type folder's default.html, or is empty if that file is
            ' missing.
            txtName.Text = "NewTemplate" + rd.Next.ToString + ".htm"
            txtTemp.Text = ReadFromTextFile(ModulePath + "Templates/" + cboTemplateType.SelectedValue + "default.html")
            txtName.Enabled = True
        Catch exc As Exception
            'Module failed to load
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        If ListBox1.SelectedItem IsNot Nothing Then

            ' After the delete, txtName may still hold the removed name, so LoadFiles falls back
            ' to selecting the first remaining file.
            Dim mypath As String = Me.Request.MapPath(ModulePath + "Templates/" + cboTemplateType.SelectedValue + ListBox1.SelectedItem.Text)
            File.Delete(mypath)
            LoadFiles()
        End If
    End Sub

    Private Sub cmdClone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClone.Click
        If ListBox1.SelectedItem Is Nothing Then
            Exit Sub
        End If
        pnEdit.Visible = True
        ' The copy is named, for example, "(New)list.htm". The name field stays editable, and the
        ' copy is only written when Update is clicked.
        txtName.Text = "(New)" & ListBox1.SelectedItem.Text
        txtTemp.Text = ReadFromTextFile(ModulePath + "Templates/" + cboTemplateType.SelectedValue + ListBox1.SelectedItem.Text)
        txtName.Enabled = True
    End Sub

    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
        Edit()
    End Sub

    Private ReadOnly Property LayoutDesignerRoles() As String
        Get
            ' Both a missing setting and an empty setting give "".
            If Not Settings("LayoutDesignerRoles") Is Nothing Then
                If CStr(Settings("LayoutDesignerRoles")) <> "" Then
                    Return CStr(Settings("LayoutDesignerRoles"))
                End If
            End If
            Return ""
        End Get
    End Property

    Private Sub cboTemplateType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboTemplateType.SelectedIndexChanged
        LoadFiles()
    End Sub


End Class
