' Shows the current user's articles by handing a MyArticleDataSource and the module's context to
' the MyArticleList control on every load. The list builds its first page only on the initial
' request. Anonymous visitors get no data source at all.
Imports System
Imports System.Web.UI.WebControls
Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions

Public Class MyArticles
	Inherits Entities.Modules.PortalModuleBase


#Region " Private Members "


#End Region

#Region " Event Handlers "

	Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

		' UserId is the null integer for anonymous users, so the list is left unconfigured for
		' them.
		If Not Null.IsNull(UserId) Then
			Dim myDatasouce As BaseDataSource = New MyArticleDataSource
			MyArticleList.DataSource = myDatasouce
			MyArticleList.ModuleID = ModuleId
			MyArticleList.TabID = TabId
			MyArticleList.ModulePath = ModulePath
			MyArticleList.Settings = Settings
			MyArticleList.UserID = UserId
			MyArticleList.IsEditable = IsEditable
			MyArticleList.CurCatalog = Null.NullInteger
			MyArticleList.ParentModule = Me
			' Properties are reassigned on every postback, but InitPage runs once so it does not
			' reset the list's posted state.
			If Not Page.IsPostBack Then
				MyArticleList.InitPage()
			End If
		End If
	End Sub

	Protected Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
		Try
			Response.Redirect(Globals.NavigateURL, True)
		Catch exc As Exception	   'Module failed to load
			Exceptions.ProcessModuleLoadException(Me, exc)
		End Try
	End Sub

#End Region

End Class
