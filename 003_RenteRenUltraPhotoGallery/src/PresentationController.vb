' Maps presentation readers from the shared DataProvider into PresentationInfo objects or
' ArrayLists using DotNetNuke's CBO helpers. Get and SafeGet differ only in which provider method
' supplies the reader.
Imports DotNetNuke.Common.Utilities

Public Class PresentationController

#Region " Public Method "

    Public Shared Function [Get](ByVal itemId As Integer) As PresentationInfo
        Return CType(CBO.FillObject(DataProvider.Instance().GetPresentation(itemId), GetType(PresentationInfo)), PresentationInfo)
    End Function

    Public Shared Function SafeGet(ByVal itemId As Integer) As PresentationInfo
        Return CType(CBO.FillObject(DataProvider.Instance().SafeGetPresentation(itemId), GetType(PresentationInfo)), PresentationInfo)
    End Function

    Public Shared Function List() As ArrayList
        Return CBO.FillCollection(DataProvider.Instance().ListPresentation(), GetType(PresentationInfo))
    End Function

    Public Shared Function ListByCategory(ByVal categoryName As String) As ArrayList
        Return CBO.FillCollection(DataProvider.Instance().ListPresentationByCategory(categoryName), GetType(PresentationInfo))
    End Function

#End Region

End Class
