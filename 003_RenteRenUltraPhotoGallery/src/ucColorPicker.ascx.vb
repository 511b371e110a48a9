''' <summary>
''' Colour text box. The value is passed through unchanged; TiltViewer expects bare hex and adds the
''' 0x prefix itself.
''' </summary>
Public MustInherit Class ucColorPicker
    Inherits GlbControlBase

    Protected WithEvents txtColor As Global.System.Web.UI.WebControls.TextBox

    Private designerPlaceholderDeclaration As System.Object

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Public Property Color() As String
        Get
            Return txtColor.Text
        End Get
        Set(ByVal value As String)
            txtColor.Text = value
        End Set
    End Property


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Registered on every load, postbacks included, so the client picker keeps working after a
        ' postback.
        RegisterScriptLibrary("jscolor.js")
    End Sub

End Class
