Imports System.Web.UI.WebControls
Imports DotNetNuke.Common
Imports DotNetNuke.Services.Exceptions

Public MustInherit Class SharePG
   Inherits UPGControlBase

#Region " Web Form Designer Generated Code "

   'This call is required by the Web Form Designer.
   <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

   End Sub

   Private designerPlaceholderDeclaration As System.Object

   ''' <summary>
   ''' The header child control gets a fixed ID and this module's configuration before Load runs.
   ''' </summary>
   Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
      'CODEGEN: This method call is required by the Web Form Designer
      'Do not modify it using the code editor.
      InitializeComponent()
      ctlHeader.ID = "Header"
      ctlHeader.ModuleConfiguration = Me.ModuleConfiguration
   End Sub

#End Region

   Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
      Try
         If Not Page.IsPostBack Then
            ' Outside personal-gallery mode nothing is bound, so the dropdown and the share link
            ' stay empty.
            If GalleryMode <> RunMode.PersonalGallery Then Exit Sub

            'Load the presentation dropdown
            Dim arrPresentation As ArrayList = PresentationController.List
            cboPresentation.DataSource = arrPresentation
            cboPresentation.DataBind()

            'Disable invalid choices
            For index As Integer = 0 To cboPresentation.Items.Count - 1
               Dim item As ListItem = cboPresentation.Items(index)
               ' Items whose display text IsValidPresentation rejects stay listed but cannot be
               ' selected.
               If Not IsValidPresentation(item.Text) Then item.Enabled = False
            Next

            'Select the user's value
            MakeSelection(cboPresentation, Me.PreferedPresentation(UserId).ItemId.ToString)
            ' The site-wide default presentation is marked by wrapping its text in asterisks. This
            ' happens after MakeSelection and changes only the visible label, not the value.
            Dim item2 As ListItem = cboPresentation.Items.FindByValue(GlbPreferedPresentation.ItemId.ToString)
            If Not (item2 Is Nothing) Then item2.Text = "*** " & item2.Text & " ***"

            'Display the shared link
            Dim userKey As String
            ' With the EncryptUserID setting on, the link carries the hyphenated hex ciphertext
            ' from MD5.EncryptString instead of the plain numeric user ID.
            If Me(UPGSettingKey_Boolean.EncryptUserID) Then
               userKey = MD5.EncryptString(UserId.ToString)
            Else
               userKey = UserId.ToString
            End If

            ' The query parameter's name comes from the UserKey setting, giving a tab URL with
            ' name=key. The URL is made absolute so it can be copied and shared.
            lblShareLink.Text = GetAbsoluteUrl(NavigateURL(TabId, "", Me(UPGSettingKey_String.UserKey) & "=" & userKey))
         End If
      Catch exc As Exception
         ProcessModuleLoadException(Me, exc)
      End Try
   End Sub

   Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
      SimpleReturn()
   End Sub

   Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
      ' The choice is stored per user under the enum member name followed by the user ID. For
      ' example, user 12 gives the key "PreferedPresentation12".
      Me(UPGSettingKey_String.PreferedPresentation.ToString & UserId.ToString) = cboPresentation.SelectedValue
      SimpleReturn()
   End Sub

End Class
