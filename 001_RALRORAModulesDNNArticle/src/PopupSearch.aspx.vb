' Popup page that, for signed-in users, fills a portal drop-down and a tab drop-down for the
' current portal, preselecting the current portal when it is listed. Anonymous visitors are
' redirected to the Register.aspx tool page. PortalID is read from the current portal settings
' before either bind runs.
Imports System.Web.UI
Imports DotNetNuke.Framework

Partial Public MustInherit Class PopupSearch
    Inherits System.Web.UI.Page
#Region " Private Members "

    Dim PortalID As Integer

#End Region


#Region " Event Handlers "

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        PortalID = PortalSettings.Current.PortalId
        If (Request.IsAuthenticated = True) Then
            BindPortal()
            BindTabs()
        Else
            Response.Redirect("~/DesktopModules/DNNArticle/Tools/Register.aspx", True)
        End If

    End Sub

    Private Sub BindPortal()
        pubModule.BindPortals(cboPortals)
        If cboPortals.Items.FindByValue(PortalID.ToString) IsNot Nothing Then cboPortals.SelectedValue = PortalID.ToString
    End Sub

    Private Sub BindTabs()
        pubModule.BindTabs(PortalID, cboTabs)
    End Sub

#End Region


#Region "Optional Interfaces"


#End Region

End Class
