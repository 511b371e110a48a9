Imports System.Security.Cryptography
Imports System.IO


Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Services.Cache
Imports DotNetNuke.Security
Imports DotNetNuke.Entities
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Entities.Modules.Actions
Imports DotNetNuke.Common.Utilities.XmlMerge


''' <summary>
''' Settings page for the rating panel. It lists the template folders and stores the chosen folder
''' name in the module setting "Template", which Rate reads; an empty value means the default texts.
''' </summary>
Public MustInherit Class RateSettings
    Inherits GlbControlBase


#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Protected WithEvents rdoDefault As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rdoCustom As System.Web.UI.WebControls.RadioButton
    Protected cboTemplates As System.Web.UI.WebControls.DropDownList
    Protected WithEvents btnUpdate As System.Web.UI.WebControls.Button
    Protected WithEvents btnCancel As System.Web.UI.WebControls.Button

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        Try
            If Not Page.IsPostBack Then
                Dim objModules As New ModuleController
                ' Each subfolder of DesktopModules/UltraMediaGallery/Texts becomes an item, using
                ' the folder name as both its text and its value.
                Dim templates() As String = IO.Directory.GetDirectories(Server.MapPath("~/DesktopModules/UltraMediaGallery/Texts/"))
                For i As Integer = 0 To templates.Length - 1
                    cboTemplates.Items.Add(IO.Path.GetFileName(templates(i)))
                Next
                ' With no subfolders, a single item with an empty value is added so the list is
                ' not blank. Saving with that item stores the default.
                If cboTemplates.Items.Count = 0 Then
                    cboTemplates.Items.Add(New Web.UI.WebControls.ListItem("<" & Localize("NoCustomTemplates") & ">", ""))
                End If
                Dim templateName As String = Me("Template")

                ' An empty stored name checks Default. Otherwise Custom is checked and
                ' MakeSelection selects the matching folder in the list.
                If templateName = "" Then
                    rdoDefault.Checked = True
                Else
                    rdoCustom.Checked = True
                    MakeSelection(cboTemplates, templateName)
                End If
            End If
        Catch exc As Exception

            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        Try

            If Not Page.IsValid Then
                Exit Sub
            End If
            ' A folder name is saved only when Custom is checked and a non-empty item is selected;
            ' any other combination stores "" and falls back to the default templates.
            If rdoCustom.Checked And cboTemplates.SelectedValue <> "" Then
                Me("Template") = cboTemplates.SelectedValue
            Else
                Me("Template") = ""
            End If
            ' After saving, the user is redirected back to the module's page.
            Response.Redirect(NavigateURL())
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    ''' <summary>
    ''' Leaves the page without writing the setting.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Try
            ' Redirect to the module's page
            Response.Redirect(NavigateURL, True)
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Protected WithEvents optInfo As System.Web.UI.WebControls.RadioButtonList

End Class
