' Two module controls feed a myComment child control with comments for the current module and
' user. myArticleComments queries by author, myComments by user.
Imports DotNetNuke.Common.Utilities

Public Class myArticleComments
	Inherits DotNetNuke.Entities.Modules.PortalModuleBase

#Region " Public Methods "

	Public Function DataSource() As ArrayList

		Dim objCtl As New DNNArticleCommentController
		Return objCtl.GetByModuleIDAuthorID(ModuleId, UserId)

	End Function

#End Region

#Region " Event Handlers "

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init

		myComment.ModuleConfiguration = ModuleConfiguration
		' Set during Init, before the child's later page stages run; the query repeats on every
		' request, postbacks included.
		myComment.MyDataSource = DataSource()

	End Sub

#End Region

End Class

Public Class myComments
	Inherits DotNetNuke.Entities.Modules.PortalModuleBase

#Region " Public Methods "

	Public Function DataSource() As ArrayList

		Dim objCtl As New DNNArticleCommentController
		Return objCtl.GetByModuleIDUserID(ModuleId, UserId)

	End Function

#End Region

#Region " Event Handlers "

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init

		myComment.ModuleConfiguration = ModuleConfiguration
		' Same wiring as myArticleComments; only the controller query differs.
		myComment.MyDataSource = DataSource()

	End Sub

#End Region

End Class
