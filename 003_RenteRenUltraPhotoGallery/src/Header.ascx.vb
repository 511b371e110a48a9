''' <summary>
''' The gallery's admin menu, shown at the top of its screens: links to the screens the current user
''' may open, by their control keys.
''' </summary>
Public Class Header
    Inherits UPGControlBase

    Protected plhLinks As System.Web.UI.WebControls.PlaceHolder

    ''' <summary>
    ''' Links are added in this order, and each check is a numeric comparison on UPGPermission, so a
    ''' user at Moderate (3) passes both the AddPhoto (1) and Approve (2) checks and gets both
    ''' groups.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        If UserPermission >= UPGPermission.AddPhoto Then
            AddLink("Albums", EditUrl("Albums"))
            AddLink("Upload", EditUrl("Upload"))
            AddLink("ChooseFile", EditUrl("ChooseFile"))
            AddLink("AddFromURL", EditUrl("AddFromURL"))
            AddLink("AddFromHTML", EditUrl("AddFromHTML"))
            AddLink("CopyAndPaste", EditUrl("CopyAndPaste"))
            AddLink("Manage", EditUrl("Manage"))
        End If
        If UserPermission >= UPGPermission.Approve Then AddLink("Approve", EditUrl("Approve"))
        ' The UserId > 0 check leaves out any user without a positive id.
        If GalleryMode = RunMode.PersonalGallery AndAlso UserId > 0 Then AddLink("SharePG", EditUrl("SharePG"))
        If IsEditable Then
            AddLink("ModuleSettings", EditUrl("ModuleSettings"))
            AddLink("Appearance", EditUrl("Appearance"))
            AddLink("WizardStep1", EditUrl("WizardStep1"))
            AddLink("About", EditUrl("About"))
        End If
        ' Added for every user, and always last.
        AddLink("Gallery", DotNetNuke.Common.Globals.NavigateURL(TabId))
    End Sub

    ''' <summary>
    ''' Each link's ID is "lnk" plus its key, which stays unique because Page_Load uses each key
    ''' once. A literal space follows each link to separate them.
    ''' </summary>
    Private Sub AddLink(ByVal key As String, ByVal url As String)
        Dim lnk As New System.Web.UI.WebControls.HyperLink()
        lnk.ID = "lnk" & key
        lnk.Text = Localize(key)
        lnk.NavigateUrl = url
        lnk.CssClass = "CommandButton"
        plhLinks.Controls.Add(lnk)
        plhLinks.Controls.Add(New System.Web.UI.LiteralControl(" "))
    End Sub

End Class
