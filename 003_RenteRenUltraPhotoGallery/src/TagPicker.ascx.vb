Imports DotNetNuke
Imports DotNetNuke.UI
Imports DotNetNuke.UI.Modules
Imports DotNetNuke.UI.WebControls
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Tag entry held in a single text box as space-separated words.
''' </summary>
Public MustInherit Class TagPicker
    Inherits Entities.Modules.PortalModuleBase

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
        If Not Page.IsPostBack Then
            ' end if postback
        End If

        ' end load
    End Sub

    ' properties

    Property Tags() As String
        Get
            ' Trimmed on read. The setter stores the value as given.
            Return txtTag.Text.Trim
        End Get
        Set(ByVal Value As String)
            txtTag.Text = Value
        End Set
    End Property

    Property TagList() As ArrayList
        Get
            ' Splits on single spaces. Repeated spaces give empty entries, and an empty box
            ' gives a list with one empty string.
            Return New ArrayList(txtTag.Text.Trim.Split(" "c))
        End Get
        Set(ByVal Value As ArrayList)
            ' Entries are joined with single spaces, so the result round-trips through the
            ' getter.
            txtTag.Text = Join(Value.ToArray, " ")
        End Set
    End Property

End Class
