' Module user control whose empty load handler leaves all output to its markup.
Imports System.Web.UI


Public MustInherit Class SimpleList
    Inherits DotNetNuke.Entities.Modules.PortalModuleBase

#Region " Private Members "

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
