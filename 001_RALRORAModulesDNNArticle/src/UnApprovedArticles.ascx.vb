Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Entities.Modules.Actions
Imports DotNetNuke.Services.Localization

Public Class UnApprovedArticles
    Inherits Entities.Modules.PortalModuleBase

    Protected WithEvents MyArticleList As ctlArticleListBase

    Protected WithEvents cmdCancel As System.Web.UI.WebControls.LinkButton

#Region " Event Handlers "

    ''' <summary>
    ''' Only users who may approve articles, or who can edit the module, get the list; everyone else
    ''' is redirected to the default page.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim objpermission As DNNArticlePermission
        objpermission = DNNArticlePermissionController.CreateDNNArticlePermission(ModuleId)
        If objpermission.CanApproveArticle = True Or IsEditable Then
            ' For anonymous requests, the list control is left unconfigured.
            If Not Null.IsNull(UserId) Then
                Dim objSource As New UnApprovedArticleDataSource
                ' The list control is given an unapproved-article data source, plus the module
                ' context it needs to query and render.
                MyArticleList.DataSource = objSource
                MyArticleList.ModuleID = ModuleId
                MyArticleList.TabID = TabId
                MyArticleList.ModulePath = ModulePath
                MyArticleList.Settings = Settings
                MyArticleList.UserID = UserId
                MyArticleList.IsEditable = IsEditable
                MyArticleList.CurCatalog = Null.NullInteger
                MyArticleList.ParentModule = Me
                ' InitPage runs only on the first request; postbacks keep the state the control
                ' has already built.
                If Not Page.IsPostBack Then
                    MyArticleList.InitPage()
                End If
            End If
        Else
            Response.Redirect(Globals.NavigateURL(), True)
        End If
    End Sub

    ''' <summary>
    ''' Cancel returns to the default page, and any exception is passed to DNN's module-load
    ''' exception handling.
    ''' </summary>
    Protected Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        Try
            Response.Redirect(DotNetNuke.Common.Globals.NavigateURL(), True)
        Catch exc As Exception    'Module failed to load
            DotNetNuke.Services.Exceptions.Exceptions.ProcessModuleLoadException(Me, exc)
        End Try
    End Sub
#End Region


End Class
