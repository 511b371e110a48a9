' Edits the display settings of a tag-grouped grid: tags, two image counts, and media width and
' height. On the first request Page_Load copies the stored values into the controls. btnSave_Click
' writes them back, while btnCancel_Click leaves them untouched, and both then call SimpleReturn.
' Every read and write goes through ModuleUserSetting, so the same form serves both a shared
' gallery and per-user personal galleries.
Imports System.Web.UI.WebControls

Public MustInherit Class TagGroupedGridAppearance
    Inherits UPGControlBase

    Protected ctlTagPicker As TagPicker
    Protected cboNumberOfImages, cboNumberOfImages2 As DropDownList
    Protected txtMediaWidth As TextBox
    Protected txtMediaHeight As TextBox

    ''' <summary>
    ''' In personal-gallery mode the user's id is appended to the key, so "TGG_Tags" for user 7
    ''' becomes "TGG_Tags7" and each user gets a separate value; other modes use the bare key.
    ''' </summary>
    Private Property [ModuleUserSetting](ByVal key As String) As String
        Get
            If (GalleryMode = RunMode.PersonalGallery) Then
                Return Me(key + UserId.ToString)
            Else
                Return Me(key)
            End If
        End Get
        Set(ByVal Value As String)
            If (GalleryMode = RunMode.PersonalGallery) Then
                Me(key + UserId.ToString) = Value
            Else
                Me(key) = Value
            End If
        End Set
    End Property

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

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        RegisterScriptLibrary("jQuery.min.js")
        Try
            ' Filling the controls only on the first request keeps postback values from being
            ' overwritten before btnSave_Click reads them.
            If Not Page.IsPostBack Then
                ctlTagPicker.Tags = ModuleUserSetting("TGG_Tags")
                MakeSelection(cboNumberOfImages, ModuleUserSetting("TGG_NumberOfImages"))
                MakeSelection(cboNumberOfImages2, ModuleUserSetting("TGG_NumberOfImages2"))
                txtMediaWidth.Text = ModuleUserSetting("TGG_MediaWidth")
                txtMediaHeight.Text = ModuleUserSetting("TGG_MediaHeight")
            End If
        Catch exc As Exception
            DotNetNuke.Services.Exceptions.Exceptions.ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        ModuleUserSetting("TGG_Tags") = ctlTagPicker.Tags
        ModuleUserSetting("TGG_NumberOfImages") = cboNumberOfImages.SelectedValue
        ModuleUserSetting("TGG_NumberOfImages2") = cboNumberOfImages2.SelectedValue
        ' Width and height are stored as the text of the parsed number rather than the raw input.
        ModuleUserSetting("TGG_MediaWidth") = Utility.SafeParse(txtMediaWidth.Text).ToString
        ModuleUserSetting("TGG_MediaHeight") = Utility.SafeParse(txtMediaHeight.Text).ToString
        SimpleReturn()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        SimpleReturn()
    End Sub

End Class
