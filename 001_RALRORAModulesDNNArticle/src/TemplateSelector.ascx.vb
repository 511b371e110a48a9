Imports System.IO
Imports System.Web.UI.WebControls
Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Framework
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.UI.Modules
Imports DotNetNuke.UI.Skins

Partial Public Class TemplateSelector
    Inherits UserControlBase

#Region "Varables"
    ''' <summary>
    ''' Name of the control file, used to find this control's localization resource file.
    ''' </summary>
    Private Myfilename As String = "TemplateSelector.ascx"
    ''' <summary>
    ''' Not kept in view state, so the host must set Settings on every request before LoadSettings
    ''' runs.
    ''' </summary>
    Private _Settings As Hashtable
#End Region

#Region "Properties"
    ' declare properties for use by the control
    ' pages can access these properties to get and set
    ' values that the user control is concerned with

    Public Property TypeSetting() As String
        Get
            Return cboType.SelectedValue
        End Get
        Set(ByVal Value As String)
            ' An empty value leaves the current choice unchanged. Any other value must match an
            ' item in cboType, or assigning SelectedValue throws.
            If Value <> "" Then
                cboType.SelectedValue = Value

            End If
        End Set
    End Property

    ''' <summary>
    ''' Holds the name of a module setting, not its value. SaveSettings and LoadFiles use it as a
    ''' key into the module settings. The same is true of TemplateTextSetting and
    ''' TemplateTypeSetting.
    ''' </summary>
    Public Property TemplateFileSetting() As String
        Get
            If Not ViewState("TemplateFileSetting") Is Nothing Then
                Return CStr(ViewState("TemplateFileSetting"))
            Else
                Return ""
            End If
        End Get
        Set(ByVal Value As String)
            ViewState("TemplateFileSetting") = Value
        End Set
    End Property

    Public Property TemplateTextSetting() As String
        Get
            If Not ViewState("TemplateTextSetting") Is Nothing Then
                Return CStr(ViewState("TemplateTextSetting"))
            Else
                Return ""
            End If
        End Get
        Set(ByVal Value As String)
            ViewState("TemplateTextSetting") = Value
        End Set
    End Property
    Public Property TemplateTypeSetting() As String
        Get
            If Not ViewState("TemplateTypeSetting") Is Nothing Then
                Return CType(ViewState("TemplateTypeSetting"), String)
            Else
                Return ""
            End If
        End Get
        Set(ByVal Value As String)
            ViewState("TemplateTypeSetting") = Value
        End Set
    End Property

    Public ReadOnly Property ModulePath() As String
        Get
            ' SubPath is appended as is and file names are appended right after this path, so a
            ' non-empty SubPath needs its own trailing "/".
            Return TemplateSourceDirectory & "/Templates/" & SubPath
        End Get
    End Property
    Public Property SubPath() As String
        Get
            If Not ViewState("SubPath") Is Nothing Then
                Return CStr(ViewState("SubPath"))
            Else
                Return ""
            End If
        End Get
        Set(ByVal Value As String)
            ViewState("SubPath") = Value
        End Set
    End Property
    Public Property DefaultTemplate() As String
        Get
            If Not ViewState("DefaultTemplate") Is Nothing Then
                Return CStr(ViewState("DefaultTemplate"))
            Else
                Return ""
            End If
        End Get
        Set(ByVal Value As String)
            ViewState("DefaultTemplate") = Value
        End Set
    End Property

    Public Property ModuleID() As Integer
        Get
            If Not ViewState("ModuleID") Is Nothing Then
                Return CInt(ViewState("ModuleID"))
            Else
                ' Null.NullInteger marks that no module has been assigned yet.
                Return Utilities.Null.NullInteger
            End If
        End Get
        Set(ByVal Value As Integer)
            ViewState("ModuleID") = Value
        End Set
    End Property
    Public Property Settings() As Hashtable
        Get
            Return _Settings
        End Get
        Set(ByVal Value As Hashtable)
            _Settings = Value
        End Set
    End Property
#End Region

#Region "Subs"

    Private Sub SetControlsVisible()

        ' Type "1" chooses from template files. Any other value shows the inline text box together
        ' with myDIV.
        If TypeSetting = "1" Then
            cboFiles.Visible = True
            txtTemplate.Visible = False
            myDIV.Visible = False
        Else

            cboFiles.Visible = False
            txtTemplate.Visible = True
            myDIV.Visible = True
        End If
    End Sub 'SetControlsVisible

    Public Sub SaveSettings()
        Dim objModules As New ModuleController

        ' The mode is saved first. Then the template text is saved, followed by the chosen file
        ' name, which is saved in both modes.
        objModules.UpdateModuleSetting(ModuleID, TemplateTypeSetting, TypeSetting)
        Dim tmp As String
        If TypeSetting = "1" Then
            If cboFiles.SelectedValue = "" Then
                ' The "<default>" entry has an empty value and maps to NewDisplay.html. A missing
                ' file gives "".
                tmp = ReadFromTextFile(ModulePath + "NewDisplay.html")
            Else
                ' In file mode the file's contents are copied into the text setting when saving,
                ' so later changes to the file do not reach the module until it is saved again.
                tmp = ReadFromTextFile(ModulePath + cboFiles.SelectedValue)
            End If
        Else
            tmp = txtTemplate.Text
        End If
        tmp = TraceString(tmp)
        objModules.UpdateModuleSetting(ModuleID, TemplateTextSetting, tmp)
        objModules.UpdateModuleSetting(ModuleID, TemplateFileSetting, cboFiles.SelectedValue)

    End Sub
#End Region

#Region "Page_Events"

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lbTokens.Text = Localization.GetString("lbTokens.Text", Localization.GetResourceFile(Me, Myfilename))
        lbTokens.HelpText = Localization.GetString("lbTokens.Help", Localization.GetResourceFile(Me, Myfilename))


    End Sub

    Private Function TraceString(ByVal tmp As String) As String
        ' Each pass replaces pairs of spaces with one space. A run of n spaces becomes ceil(n/2)
        ' spaces, for example 5 to 3 to 2 to 1. Seven passes fully collapse runs of up to 128
        ' spaces. Tabs and line breaks are not touched.
        Return tmp.Replace("  ", " ").Replace("  ", " ").Replace("  ", " ").Replace("  ", " ").Replace("  ", " ").Replace("  ", " ").Replace("  ", " ")
    End Function

    ''' <summary>
    ''' The host must set ModuleID, SubPath, the three key names and Settings before calling this.
    ''' Stored text that is empty falls back to DefaultTemplate, and a missing type falls back to
    ''' "2" (inline text).
    ''' </summary>
    Public Sub LoadSettings()

        If Me.Settings(TemplateTextSetting) IsNot Nothing AndAlso CStr(Me.Settings(TemplateTextSetting)) <> "" Then
            Me.txtTemplate.Text = CStr(Me.Settings(TemplateTextSetting))
        Else
            Me.txtTemplate.Text = DefaultTemplate
        End If
        If Me.Settings(TemplateTypeSetting) IsNot Nothing Then
            TypeSetting = CStr(Me.Settings(TemplateTypeSetting))
        Else
            TypeSetting = "2"
        End If
        ' The file list must be filled before the visibility is set, so the dropdown's contents
        ' match the restored mode.
        LoadFiles()
        SetControlsVisible()
    End Sub

    Protected Sub cboType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboType.SelectedIndexChanged
        ' This only switches which controls are shown. Both controls keep their values until
        ' SaveSettings reads them.
        SetControlsVisible()
    End Sub

#End Region


#Region "TextFiles"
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

#End Region

#Region "Files"
    Private Sub LoadFiles()


        Dim stMyPath As String
        ' DirectoryInfo.GetFiles throws if this folder does not exist.
        stMyPath = Me.Request.MapPath(ModulePath)
        Dim di As New DirectoryInfo(stMyPath)

        cboFiles.Items.Clear()
        cboFiles.Items.Add(New ListItem("<default>", ""))
        ' The ".tmp" files are listed before the ".htm" files, and the ".htm" pattern also picks
        ' up ".html" files.
        AddFileToCbo(di.GetFiles("*.tmp"), cboFiles, TemplateFileSetting)

        AddFileToCbo(di.GetFiles("*.htm"), cboFiles, TemplateFileSetting)


        ' The stored file name is matched against item text, which is the file name. Any existing
        ' selection is cleared first, because a DropDownList allows only one selected item.
        If Not Me.Settings(TemplateFileSetting) Is Nothing And Not cboFiles.Items.FindByText(CStr(Me.Settings(TemplateFileSetting))) Is Nothing Then
            If cboFiles.SelectedItem IsNot Nothing Then
                cboFiles.SelectedItem.Selected = False
            End If
            cboFiles.Items.FindByText(CStr(Me.Settings(TemplateFileSetting))).Selected = True
        Else
            ' When there is no stored name or it no longer matches a file, "<default>" is
            ' selected.
            cboFiles.Items(0).Selected = True
        End If

    End Sub

    Private Sub AddFileToCbo(ByVal Files As FileInfo(), ByVal cbolist As DropDownList, ByVal sn As String)

        Dim aryFileInfo As FileInfo
        For Each aryFileInfo In Files
            ' Text and value are both the bare file name, so SaveSettings can join the value
            ' directly to ModulePath.
            Dim li1 As New ListItem(aryFileInfo.Name, aryFileInfo.Name)
            cbolist.Items.Add(li1)
        Next

    End Sub
#End Region

End Class
