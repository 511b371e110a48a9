Option Strict On
Option Explicit On 

Imports System.Xml
Imports System.Web.UI.Control
Imports Microsoft.VisualBasic
Imports DotNetNuke
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.UI
Imports RenteRen.UltraPhotoGallery.Utility
Imports System.Web.UI.WebControls
Imports System.IO

''' <summary>
''' Base for a gallery settings editor that keeps one presentation's settings as attributes of the
''' root "gallery" element of an XML file. Each input control inside tblContainer is paired with the
''' attribute whose name equals the control's ID. On the first request the controls are filled from
''' the file, and Update writes them back and redirects. When the file can't be read it is rebuilt
''' from the presentation's default file, and superusers can overwrite that default with the current
''' settings. Personal galleries get one file per user, shared galleries one file.
''' </summary>
Public MustInherit Class FlashGallerySettingBase
    Inherits UPGControlBase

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

#Region "Declaration"

#Region "Configuration File Path Getter"

    Public ReadOnly Property DefaultConfigurationFilePathMapped() As String
        Get
            ' The presentation chosen for the current user picks the default file in the module
            ' folder, e.g. "Slide" gives ModulePath & "SlideDefault.xml" mapped to disk.
            Dim strPresentationName As String = Me.PreferedPresentation(Me.UserId).Name
            Return Server.MapPath(Me.ModulePath & (strPresentationName & "Default.xml"))
        End Get
    End Property

    Public ReadOnly Property ConfigurationFilePathMapped() As String
        Get
            Dim strPresentationName As String = Me.PreferedPresentation(Me.UserId).Name
            ' Physical path under the portal home folder; in personal mode the user id is
            ' inserted, so "Slide" with UserId 5 gives ...\SlideCfg.5.xml, otherwise
            ' ...\SlideCfg.xml.
            Dim strConfig As String = Me.PortalSettings.HomeDirectoryMapPath & Me.ServerPath & "\" & strPresentationName & "Cfg"
            If GalleryMode = RunMode.PersonalGallery Then
                strConfig &= "." & Me.UserId.ToString
            End If
            Return strConfig & ".xml"
        End Get
    End Property

    Public ReadOnly Property ConfigurationFilePath() As String
        Get
            Dim strPresentationName As String = Me.PreferedPresentation(Me.UserId).Name
            ' URL form of the same name, built with forward slashes; in personal mode it appends
            ' UserKeyId rather than UserId.
            Dim strConfig As String = Me.PortalSettings.HomeDirectory & Me.ServerPath & "/" & strPresentationName & "Cfg"
            If GalleryMode = RunMode.PersonalGallery Then
                strConfig &= "." & Me.UserKeyId.ToString
            End If
            Return strConfig & ".xml"
        End Get
    End Property

    Public Sub LoadDefaultConfiguration()
        ' The True argument overwrites any existing settings file, discarding the current values.
        System.IO.File.Copy(DefaultConfigurationFilePathMapped, ConfigurationFilePathMapped, True)
    End Sub

    Public Sub LoadDefaultConfiguration(ByVal strDest As String)
        ' Same copy, but to a caller-given physical path.
        System.IO.File.Copy(DefaultConfigurationFilePathMapped, strDest, True)

    End Sub

#End Region

#End Region

#Region "Configuration Editor Features"

    ' Loop through all controls in a given container and collect the input controls
    Private Function GetControlCollection( _
        ByVal objContainer As System.Web.UI.Control, _
        Optional ByRef objList As System.Collections.ArrayList = Nothing _
    ) As System.Collections.ArrayList
        ' objList is ByRef so every recursive call appends to the one list started by the outer
        ' call.
        If objList Is Nothing Then
            objList = New System.Collections.ArrayList
        End If
        Dim ctl_type As System.Type
        For i As Integer = 0 To objContainer.Controls.Count - 1
            ctl_type = objContainer.Controls(i).GetType

            ' TextBox, CheckBox and DropDownList match by exact type, so subclasses are not
            ' collected; the color picker matches by its type name.
            If ctl_type Is GetType(TextBox) Or ctl_type Is GetType(CheckBox) Or ctl_type Is GetType(DropDownList) Or ctl_type.ToString.ToLower.IndexOf("uccolorpicker") >= 0 Then
                objList.Add(objContainer.Controls(i))
            End If

            ' A color picker is kept as one input and its children are not searched, so its own
            ' inner controls never reach the list.
            If ctl_type.ToString.ToLower.IndexOf("uccolorpicker") >= 0 Then
            ElseIf objContainer.Controls(i).Controls.Count > 0 Then
                Me.GetControlCollection(objContainer.Controls(i), objList)
            End If

        Next
        Return objList
    End Function

#Region "XML Operation"

    Private Function GetConfigurationElement() As XmlElement
        Dim objDocument As XmlDocument
        Dim objElement As XmlElement
        Try
            ' Any failure to read or parse the file falls to the Catch, which restores the default
            ' and reads once more; a second failure propagates to the caller.
            objDocument = ReadXML(Me.ConfigurationFilePathMapped)
            objElement = CType(objDocument.SelectSingleNode("/gallery"), XmlElement)
        Catch ex As Exception
            'if the xml configuration file does not exist..
            Me.LoadDefaultConfiguration()
            objDocument = ReadXML(Me.ConfigurationFilePathMapped)
            objElement = CType(objDocument.SelectSingleNode("/gallery"), XmlElement)
        End Try
        Return objElement
    End Function

    Protected Function GetAttribute(ByVal strKey As String) As String
        Dim objElement As XmlElement = Me.GetConfigurationElement

        ' Each call rereads the file; a missing attribute yields an empty string, not Nothing.
        Dim objAttribute As XmlAttribute = objElement.Attributes(strKey)
        If objAttribute Is Nothing Then
            Return ""
        Else
            Return objAttribute.Value
        End If
    End Function

    Protected Sub SetAttribute(ByVal strKey As String, ByVal strValue As String)
        Dim strPath As String = Me.ConfigurationFilePathMapped
        Dim objDocument As XmlDocument
        Dim objElement As XmlElement
        Try
            ' If the file can't be read, a new document with an empty gallery root is started
            ' instead of copying the default.
            objDocument = ReadXML(Me.ConfigurationFilePathMapped)
            objElement = CType(objDocument.SelectSingleNode("/gallery"), XmlElement)
        Catch ex As Exception
            objDocument = New XmlDocument
            objElement = objDocument.CreateElement("gallery")
            objDocument.AppendChild(objElement)
        End Try

        ' Only this one attribute changes; the rest of the document is saved back as read.
        objElement.SetAttribute(strKey, strValue)
        objDocument.Save(strPath)
    End Sub


    Protected Overridable Sub LoadCurrentSettingsFromXml()
        Dim objElement As XmlElement = Me.GetConfigurationElement
        Dim ctl As System.Web.UI.Control
        Dim objAtt As XmlAttribute
        ' Attribute-driven: attributes with no control of that ID in tblContainer are skipped, and
        ' controls with no attribute keep their current values.
        For i As Integer = 0 To objElement.Attributes.Count - 1
            objAtt = objElement.Attributes(i)
            ctl = tblContainer.FindControl(objAtt.Name)
            If ctl Is Nothing Then Continue For

            If ctl.GetType Is GetType(System.Web.UI.WebControls.TextBox) Then
                Dim ctlTextBox As System.Web.UI.WebControls.TextBox = CType(ctl, System.Web.UI.WebControls.TextBox)
                ctlTextBox.Text = objAtt.Value

            ElseIf ctl.GetType Is GetType(System.Web.UI.WebControls.DropDownList) Then
                Dim lstSelectedItem As System.Web.UI.WebControls.ListItem = _
                CType(ctl, System.Web.UI.WebControls.DropDownList).Items.FindByValue(objAtt.Value)
                Dim ctlDropDownList As System.Web.UI.WebControls.DropDownList = CType(ctl, System.Web.UI.WebControls.DropDownList)
                ' The selection is cleared first so a value missing from the list leaves nothing
                ' explicitly selected.
                ctlDropDownList.SelectedIndex = -1
                If Not lstSelectedItem Is Nothing Then lstSelectedItem.Selected = True

            ElseIf ctl.GetType Is GetType(System.Web.UI.WebControls.CheckBox) Then
                Dim ctlCheckBox As System.Web.UI.WebControls.CheckBox = CType(ctl, System.Web.UI.WebControls.CheckBox)
                ' Boolean.Parse accepts only "True" or "False" (any case) and throws otherwise;
                ' the save path writes Checked.ToString, so saved values round-trip.
                ctlCheckBox.Checked = Boolean.Parse(objAtt.Value)

            ElseIf ctl.GetType.ToString.ToLower.IndexOf("uccolorpicker") >= 0 Then
                Dim ctlColorPicker As ucColorPicker = CType(ctl, ucColorPicker)
                ctlColorPicker.Color = objAtt.Value

            End If
        Next
    End Sub

    Protected Overridable Sub SaveCurrentSettingsToXml()
        Dim strPath As String = Me.ConfigurationFilePathMapped
        Dim objDocument As XmlDocument
        Dim objElement As XmlElement
        Try
            ' A missing or unreadable file starts a fresh gallery root here, so the saved file
            ' then holds only the attributes collected from the controls.
            objDocument = Utility.ReadXML(Me.ConfigurationFilePathMapped)
            objElement = CType(objDocument.SelectSingleNode("/gallery"), XmlElement)
        Catch ex As Exception
            ' if the xml configuration file does not exist..
            objDocument = New XmlDocument
            objElement = objDocument.CreateElement("gallery")
            objDocument.AppendChild(objElement)
        End Try

        ' collect all input
        Dim htmlTBL As System.Web.UI.HtmlControls.HtmlTable = tblContainer

        ' All control element will have the same id as the attributes        

        Dim objControl As System.Web.UI.Control
        ' The element is updated in place, so attributes with no matching control survive the
        ' save.
        Dim objControlList As System.Collections.ArrayList = GetControlCollection(htmlTBL)
        For i As Integer = 0 To objControlList.Count - 1
            objControl = CType(objControlList(i), System.Web.UI.Control)
            If objControl.GetType Is GetType(System.Web.UI.WebControls.TextBox) Then
                objElement.SetAttribute(objControl.ID, CType(objControl, TextBox).Text)

            ElseIf objControl.GetType Is GetType(System.Web.UI.WebControls.DropDownList) Then
                ' SelectedValue is an empty string when nothing is selected, and that is what gets
                ' stored.
                objElement.SetAttribute(objControl.ID, CType(objControl, DropDownList).SelectedValue)

            ElseIf objControl.GetType Is GetType(System.Web.UI.WebControls.CheckBox) Then
                objElement.SetAttribute(objControl.ID, CType(objControl, CheckBox).Checked.ToString)

            ElseIf objControl.GetType.ToString.ToLower.IndexOf("uccolorpicker") >= 0 Then
                objElement.SetAttribute(objControl.ID, CType(objControl, ucColorPicker).Color)

            End If
        Next

        objDocument.Save(strPath)


    End Sub

    Protected ReadOnly Property UMGModuleRootMapped() As String
        Get
            ' Physical settings folder with a trailing backslash, matching the folder used by
            ' ConfigurationFilePathMapped.
            Return Me.PortalSettings.HomeDirectoryMapPath & Me.ServerPath & "\"
        End Get
    End Property

    Protected ReadOnly Property UMGModuleRoot() As String
        Get
            ' URL of the same folder with a trailing slash, for client-side references.
            Return Me.PortalSettings.HomeDirectory & Me.ServerPath & "/"
        End Get
    End Property

#End Region

#End Region

#Region "Configuration Editor Event Handlers"

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Only on the first request, so values posted back by the user are not overwritten
            ' from the file.
            If Not Page.IsPostBack Then
                Me.LoadCurrentSettingsFromXml()
                If Not (Me.cmdLoadDefault Is Nothing) Then
                    ' The localized text is placed inside a single-quoted JavaScript string, and
                    ' returning false from confirm cancels the postback.
                    Me.cmdLoadDefault.Attributes.Add("onclick", "return window.confirm('" & Localization.GetString("Sure", Me.LocalResourceFile) & "')")
                End If
                If Not (Me.cmdSaveAsDefault Is Nothing) Then
                    ' Non-superusers never see the button that would overwrite the shared default
                    ' file.
                    If Me.UserInfo.IsSuperUser = True Then
                        Me.cmdSaveAsDefault.Attributes.Add("onclick", "return window.confirm('" & Localization.GetString("SureSaveAsDefault", Me.LocalResourceFile) & "')")
                    Else
                        Me.cmdSaveAsDefault.Visible = False
                    End If
                End If
            End If
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Private Sub cmdUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdUpdate.Click
        Try
            ' Stops when any validator on the page fails, so invalid input is never written to the
            ' file.
            If Not Page.IsValid Then Return
            Me.SaveCurrentSettingsToXml()
            ' Reuses the cancel handler only for its redirect back to the module's page.
            Me.cmdCancel_Click(Nothing, Nothing)
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            ' Redirect to the page user was at before.
            Response.Redirect(NavigateURL(), True)
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Private Sub cmdLoadDefault_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdLoadDefault.Click
        ' The default overwrites the settings file, then the controls are refilled from it so the
        ' page shows the restored values.
        Me.LoadDefaultConfiguration()
        Me.LoadCurrentSettingsFromXml()
    End Sub

    Private Sub cmdSaveAsDefault_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSaveAsDefault.Click
        If Not Page.IsValid Then Return
        Dim strCurPath As String = Me.DefaultConfigurationFilePathMapped
        ' The current file is saved first so the default receives the values just entered rather
        ' than the older file contents.
        Me.SaveCurrentSettingsToXml()
        ' Overwrites the presentation's default, which later restores and rebuilds of missing
        ' settings files then copy from.
        System.IO.File.Copy(Me.ConfigurationFilePathMapped, Me.DefaultConfigurationFilePathMapped, True)
    End Sub

#End Region

End Class
