Imports System.Web.UI.WebControls

Imports DotNetNuke
Imports DotNetNuke.Framework
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.UI
Imports DotNetNuke.Services.Localization

Public MustInherit Class WidescreenTour2Appearance
    Inherits UPGControlBase

    Protected backgroundColor As ucColorPicker
    Protected menuWidth As DropDownList
    Protected playSpeed As DropDownList
    Protected showMenu As DropDownList
    Protected captionStyle As DropDownList
    Protected foldAndButtons As DropDownList
    Protected autoPlay As CheckBox
    Protected loopPlay As CheckBox
    Protected autoHide As CheckBox
    Protected autoPlaysVideo As CheckBox
    Protected WithEvents btnSave As Button
    Protected WithEvents btnCancel As Button


#Region "Private Methods"

    ''' <summary>
    ''' Uses the same key scheme as the display control's ModuleUserSetting: in personal-gallery
    ''' mode the user id is appended to the key, so each user edits only their own settings. Reads
    ''' and writes go through this control's default indexer.
    ''' </summary>
    Private Property ModuleUserSetting(ByVal key As String) As String
        Get
            If GalleryMode = RunMode.PersonalGallery Then Return Me($"{key}{UserId.ToString()}")
            Return Me(key)
        End Get
        Set(ByVal Value As String)
            If GalleryMode = RunMode.PersonalGallery Then
                Me($"{key}{UserId.ToString()}") = Value
            Else
                Me(key) = Value
            End If
        End Set
    End Property

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Controls are filled only on the first request. On a postback they keep the user's
            ' choices, so btnSave_Click reads what was edited rather than the stored values.
            If Page.IsPostBack = False Then ' First time through
                ' The drop-down lists are localized before MakeSelection sets their values.
                LocalizeDropDownList(showMenu)
                LocalizeDropDownList(captionStyle)
                LocalizeDropDownList(foldAndButtons)

                'Initialize controls
                backgroundColor.Color = ModuleUserSetting("WST2_BackgroundColor")
                MakeSelection(menuWidth, ModuleUserSetting("WST2_MenuWidth"))
                MakeSelection(playSpeed, ModuleUserSetting("WST2_PlaySpeed"))
                MakeSelection(showMenu, ModuleUserSetting("WST2_ShowMenu"))
                MakeSelection(captionStyle, ModuleUserSetting("WST2_CaptionStyle"))
                MakeSelection(foldAndButtons, ModuleUserSetting("WST2_FoldAndButtons"))

                ' Unset settings show as checked, matching the display control, which treats
                ' anything other than "False" as enabled.
                autoPlay.Checked = (ModuleUserSetting("WST2_Autoplay") <> "False")
                loopPlay.Checked = (ModuleUserSetting("WST2_LoopPlay") <> "False")
                autoHide.Checked = (ModuleUserSetting("WST2_AutoHide") <> "False")
                autoPlaysVideo.Checked = (ModuleUserSetting("WST2_AutoPlayVideo") <> "False")
            End If
        Catch exc As Exception
            ' Load errors are handed to the DotNetNuke module exception handling instead of being
            ' thrown to the page.
            Exceptions.ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

#End Region


#Region "Event Handlers"

    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click
        ModuleUserSetting("WST2_BackgroundColor") = backgroundColor.Color
        ModuleUserSetting("WST2_MenuWidth") = menuWidth.SelectedValue()
        ModuleUserSetting("WST2_PlaySpeed") = playSpeed.SelectedValue()
        ModuleUserSetting("WST2_ShowMenu") = showMenu.SelectedValue()
        ModuleUserSetting("WST2_CaptionStyle") = captionStyle.SelectedValue()
        ModuleUserSetting("WST2_FoldAndButtons") = foldAndButtons.SelectedValue()

        ' Boolean.ToString() stores "True" or "False", which are exactly the strings the "False"
        ' comparisons here and in the display control expect.
        ModuleUserSetting("WST2_Autoplay") = autoPlay.Checked.ToString()
        ModuleUserSetting("WST2_LoopPlay") = loopPlay.Checked.ToString()
        ModuleUserSetting("WST2_AutoHide") = autoHide.Checked.ToString()
        ModuleUserSetting("WST2_AutoPlayVideo") = autoPlaysVideo.Checked.ToString()

        ' SimpleReturn is called only after every setting has been written. Cancel calls it
        ' without writing anything.
        SimpleReturn()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        SimpleReturn()
    End Sub

#End Region


#Region " Web Form Designer Generated Code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

End Class
