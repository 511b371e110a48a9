' Binds the module's categories to the list control and builds a feed link per category pointing
' at DNNArticleRSS.aspx. The CheckPermission module setting is passed both to the category query
' and into each feed URL.
Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Services.Cache
Imports DotNetNuke.Services.Localization
Imports System.Web
Imports RALRORA.Modules.DNNArticle.RSSLib
Partial Public Class RssList
    Inherits Entities.Modules.PortalModuleBase

#Region " Event Handlers "
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ctrl As New CategoryController
        Dim arr As ArrayList = ctrl.GetByModules(ModuleId, True, True, CheckPermission)
        If arr.Count > 0 Then
            ' Only the first returned entry is relabelled with the localized All text. An empty
            ' result skips this and binds an empty list.
            CType(arr(0), CategoryInfo).Title = Localization.GetString("All.Text", LocalResourceFile)
        End If
        lst.DataSource = arr
        lst.DataBind()
    End Sub
#End Region

#Region " Methods "
    Protected Function BuildURL(ByVal itemid As Integer) As String
        ' Booleans render as True or False, so category 5 with the setting unset ends in
        ' &categoryid=5&cp=False&uid= followed by the user id.
        Return ModulePath & "DNNArticleRSS.aspx?portalid=" & PortalId.ToString & "&moduleid=" & ModuleId.ToString & "&tabid=" & TabId.ToString & "&categoryid=" & itemid.ToString & "&cp=" & CheckPermission.ToString & "&uid=" & UserId.ToString
    End Function
#End Region

#Region " Properties "

    Public ReadOnly Property CheckPermission() As Boolean
        Get
            ' A missing or empty setting yields False, but a non-empty value that is not a Boolean
            ' string makes CBool throw.
            Dim _ret As Boolean = False

            If Not Settings("CheckPermission") Is Nothing Then
                If CStr(Settings("CheckPermission")) <> "" Then
                    _ret = CBool(Settings("CheckPermission"))
                End If
            End If
            Return _ret
        End Get
    End Property

#End Region


End Class
