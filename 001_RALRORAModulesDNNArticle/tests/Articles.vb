Imports DnnSite.Tests
Imports Xunit

''' <summary>Shared steps of the article tests: the pages the installer made and the module's settings.</summary>
Public Module Articles
    Public Function Page(ByVal definition As String) As Integer()
        Return SiteClient.PageOf(definition)
    End Function
End Module
