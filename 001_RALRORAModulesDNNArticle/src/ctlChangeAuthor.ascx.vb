' Shows an article's author and lets approvers choose a different one from a list of users.
' Refresh loads the article for ItemID, fills the label and stores the author's user ID in
' ViewState. Clicking the link swaps the label for a filled, preselected drop-down. Author reads
' the ID back from ViewState while the list is hidden and from the selection otherwise, so Refresh
' must run first in the unchanged case.
#Region "NameSpaces"
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports DotNetNuke
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services.Localization
Imports System.Data
Imports System.Data.SqlClient
Imports DotNetNuke.Entities.Users
Imports DotNetNuke.Security
#End Region

Public Class ctlChangeAuthor
    Inherits EditConotrolBase

    Protected WithEvents lstOwner As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblOwner As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lnkChange As Global.System.Web.UI.WebControls.LinkButton

    ''' <summary>
    ''' Resource file name passed to GetResourceFile so the link text comes from this control's own
    ''' localized strings.
    ''' </summary>
    Dim Myfilename As String = "ctlChangeAuthor.ascx"

#Region "Event Handlers"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.lnkChange.Text = Localization.GetString("lnkChangeOwner.Text", Localization.GetResourceFile(Me, Myfilename))
    End Sub

    Public Sub Refresh()
        Dim dc As New DNNArticleController
        ' Only users with approval rights on the parent module get the link that opens the owner
        ' list.
        lnkChange.Visible = Me.ParentModule.CanApprove
        Dim dn As DNNArticleInfo = dc.GetDNNArticleByItemID(Me.ItemID)

        If Not dn Is Nothing Then
            lblOwner.Text = dn.UserDisplayName
            ViewState("AuthorID") = dn.CreatedByUser
        Else
            ' With no stored article, the current user becomes the default author, so a new
            ' article is credited to whoever creates it.
            ViewState("AuthorID") = UserController.GetCurrentUserInfo.UserID
            lblOwner.Text = UserController.GetCurrentUserInfo.DisplayName
        End If
    End Sub

    Private Sub lnkChange_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkChange.Click
        Me.lblOwner.Visible = False
        Me.lnkChange.Visible = False
        Me.lstOwner.Visible = True

        PopulateOwnerList()
        Try
            Dim dc As New DNNArticleController
            Dim dn As DNNArticleInfo = dc.GetDNNArticleByItemID(Me.ItemID)
            ' Setting SelectedValue to an ID that is not among the list items throws, and the
            ' empty catch then leaves the list's existing selection.
            Try
                If dn Is Nothing Then
                    ' The content item doesn't exist on the extended table
                    Me.lstOwner.SelectedValue = UserController.GetCurrentUserInfo.UserID.ToString()
                Else
                    Me.lstOwner.SelectedValue = dn.CreatedByUser.ToString()
                End If
            Catch exc As Exception
            End Try
        Catch Exc As Exception
        End Try
    End Sub
#End Region

#Region "Private Methods"
    Private Sub PopulateOwnerList()
        Me.lstOwner.DataSource = UserController.GetUsers(Me.PortalID, False)
        Me.lstOwner.DataTextField = "DisplayName"
        Me.lstOwner.DataValueField = "UserId"
        Me.lstOwner.DataBind()

        ' Each user returned for Null.NullInteger is inserted at index 0, so these users end up in
        ' reverse order above the portal's own users.
        For Each dr As Entities.Users.UserInfo In UserController.GetUsers(Null.NullInteger, False)
            Me.lstOwner.Items.Insert(0, New ListItem(dr.DisplayName, dr.UserID.ToString()))
        Next
        ' Inserted last so it sits at the top; its value -1 is what Author returns when this entry
        ' is chosen.
        Me.lstOwner.Items.Insert(0, New ListItem(Localization.GetString("None_Specified"), "-1"))
    End Sub

#End Region

#Region "Public Properties"

    Public ReadOnly Property Author() As Integer
        Get
            If Me.lstOwner.Visible = False Then
                ' if "Change" has not been clicked to show the combo, but the user was changed (or not 
                ' changed) by clicking on the OK button, then ViewState("AuthorID") represents that 
                ' User assigned to the new article
                If ViewState("AuthorID") Is Nothing Then
                    ' Reached when Refresh has not stored an author in ViewState.
                    Return Null.NullInteger
                Else
                    Return CInt(ViewState("AuthorID"))
                End If
            Else
                ' else, "Change" was clicked, so return the Selected Item from the combo 
                Return Integer.Parse(Me.lstOwner.SelectedValue)
            End If
        End Get
    End Property
#End Region

End Class
