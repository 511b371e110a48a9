Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Public MustInherit Class SmoothGalleryAppearance
    Inherits UPGControlBase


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

#Region "Event Handlers"

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            If Page.IsPostBack = False Then

                GlbControlBase.MakeSelection(rdoTransition, Me("SmoothGallery_Transition"))
                GlbControlBase.MakeSelection(rdoWhenClickOnPhoto, Me("SmoothGallery_WhenClickOnPhoto"))

                LocalizeDropDownList(rdoWhenClickOnPhoto)

            End If

        Catch exc As Exception

            ' Module failed to load
            Exceptions.ProcessModuleLoadException(Me, exc)

        End Try

    End Sub


    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click

        Me("SmoothGallery_Transition") = rdoTransition.SelectedValue
        Me("SmoothGallery_WhenClickOnPhoto") = rdoWhenClickOnPhoto.SelectedValue
        SimpleReturn()

    End Sub


    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        SimpleReturn()

    End Sub

#End Region

End Class
