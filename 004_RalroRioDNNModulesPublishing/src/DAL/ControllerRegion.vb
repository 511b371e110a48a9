Imports Microsoft.ApplicationBlocks.Data
Imports DotNetNuke
Namespace DAL
Public Class ControllerRegion
    Implements ISelectData
    Public Function SelectData(ByVal PortalId As Integer, ByVal isadmin As Boolean, ByVal RalroRioModuleID As Integer, ByVal Locale As String) As Object Implements ISelectData.SelectData
        'Returns a list of categories where custom taxonomy = regions
        Dim objCat As New ControllerCategory
        ' isadmin and RalroRioModuleID are ignored, so every caller gets the same list.
        Return objCat.GetCategories(PortalId, True, 2, Locale)
    End Function
End Class
End Namespace
