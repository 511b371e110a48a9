''' <summary>
''' Runs the second wizard page, where the stored gallery width and height are shown in two text
''' boxes. On next, any positive values entered are saved before moving to step three.
''' </summary>
Public MustInherit Class WizardStep2

    Inherits UPGControlBase


#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Protected WithEvents lblTitle As System.Web.UI.WebControls.Label
    Protected WithEvents Label2 As System.Web.UI.WebControls.Label
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents btnNextStep As System.Web.UI.WebControls.Button
    Protected WithEvents Label3 As System.Web.UI.WebControls.Label
    Protected WithEvents Regularexpressionvalidator7 As System.Web.UI.WebControls.RegularExpressionValidator
    Protected WithEvents RangeValidator20 As System.Web.UI.WebControls.RangeValidator
    Protected WithEvents txtGalleryHeight As System.Web.UI.WebControls.TextBox
    Protected WithEvents Regularexpressionvalidator6 As System.Web.UI.WebControls.RegularExpressionValidator
    Protected WithEvents RangeValidator19 As System.Web.UI.WebControls.RangeValidator
    Protected WithEvents txtGalleryWidth As System.Web.UI.WebControls.TextBox
    Protected WithEvents plGalleryWidth As System.Web.UI.WebControls.Label
    Protected WithEvents plGalleryHeight As System.Web.UI.WebControls.Label
    Protected WithEvents tblGeneralSettings As System.Web.UI.HtmlControls.HtmlTable

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region


    Private Sub btnNextStep_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNextStep.Click

        ' Both boxes are parsed independently, so a bad value in one does not stop the other from
        ' being saved.
        Dim w As Integer = Utility.SafeParse(Me.txtGalleryWidth.Text)
        Dim h As Integer = Utility.SafeParse(Me.txtGalleryHeight.Text)

        ' Only values above zero are stored. For example, width 600 and height 0 saves the width
        ' and leaves the stored height as it was.
        If w > 0 Then
            Me.GalleryWidth = w
        End If

        If h > 0 Then
            Me.GalleryHeight = h
        End If

        ' The sizes are saved before the redirect because redirecting ends the request.
        Response.Redirect(EditUrl("WizardStep3"))
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Non-editors can view the page but cannot advance.
        If Not Me.IsEditable Then
            Me.btnNextStep.Enabled = False
        End If

        ' Trims the last five characters of the resource file path, as the other wizard pages do.
        Me.LocalResourceFile = Me.LocalResourceFile.Substring(0, Me.LocalResourceFile.Length - 5)

        If Not Page.IsPostBack Then
            ' The boxes are prefilled only on first load, so an editor's typing is not overwritten
            ' on postback. They show whatever GalleryWidth and GalleryHeight return, which may be
            ' the -1 set by step one.
            Me.txtGalleryWidth.Text = Me.GalleryWidth.ToString
            Me.txtGalleryHeight.Text = Me.GalleryHeight.ToString
        End If

    End Sub

End Class
