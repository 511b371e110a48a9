' Provides the edit screen for the image stack's appearance options. On first load it copies
' stored settings into the color picker, speed list and three checkboxes. Save writes them back
' before returning, and Cancel returns without saving. Settings go through ModuleUserSetting,
' which in PersonalGallery mode appends the UserId to each key, the same scheme HtmlImageStack
' reads with.
Imports System.Web.UI.WebControls
Imports RenteRen.UltraPhotoGallery.Utility

Public MustInherit Class HtmlImageStackAppearance
    Inherits UPGControlBase

#Region "Private Members"
#End Region

#Region "Controls"

#End Region


#Region "Properties"
    ''' <summary>
    ''' Reads and writes share one key rule, so a value saved here is found under the same key by
    ''' the display control.
    ''' </summary>
    Private Property ModuleUserSetting(ByVal key As String) As String
        Get
            If Me.GalleryMode = RunMode.PersonalGallery Then
                Return Me.Setting(key + UserId.ToString)
            Else
                Return Me.Setting(key)
            End If
        End Get
        Set(value As String)
            If Me.GalleryMode = RunMode.PersonalGallery Then
                Me.Setting(key + UserId.ToString) = value
            Else
                Me.Setting(key) = value
            End If
        End Set
    End Property

#End Region

#Region "Event Handlers"

    Private Sub Page_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Try
            ' This runs only on the first request, so a postback keeps the user's edits for
            ' btnSave_Click to read.
            If Not Page.IsPostBack Then
                'File Preview Appearance
                backgroundColor.Color = Me.ModuleUserSetting("HIS_BackgroundColor")
                GlbControlBase.MakeSelection(playSpeed, Me.ModuleUserSetting("HIS_PlaySpeed"))
                ' Anything but "False", including an unset value, shows as checked, matching how
                ' HtmlImageStack.Params treats these flags.
                autoPlay.Checked = Me.ModuleUserSetting("HIS_Autoplay") <> "False"
                showCaption.Checked = Me.ModuleUserSetting("HIS_ShowCaption") <> "False"
                showButtons.Checked = Me.ModuleUserSetting("HIS_ShowButtons") <> "False"
            End If

        Catch exc As Exception
            DotNetNuke.Services.Exceptions.Exceptions.ProcessModuleLoadException(Me, exc)
        End Try

    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        'File Preview Appearance
        Me.ModuleUserSetting("HIS_BackgroundColor") = backgroundColor.Color
        Me.ModuleUserSetting("HIS_PlaySpeed") = playSpeed.SelectedValue
        ' Boolean.ToString stores "True" or "False", the exact strings the readers compare
        ' against.
        Me.ModuleUserSetting("HIS_Autoplay") = autoPlay.Checked.ToString
        Me.ModuleUserSetting("HIS_ShowCaption") = showCaption.Checked.ToString
        Me.ModuleUserSetting("HIS_ShowButtons") = showButtons.Checked.ToString

        Me.SimpleReturn()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.SimpleReturn()
    End Sub

#End Region

#Region "Web Form Designer Generated Code"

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

End Class
