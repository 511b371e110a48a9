''' <summary>Base of the article detail page's parts: the article they act on comes from the page's ArticleID unless it is set.</summary>
Public MustInherit Class PFDetailUserControl
    Inherits DotNetNuke.Entities.Modules.PortalModuleBase

    Private _articleID As Integer = -1

    Public Property ArticleID() As Integer
        Get
            If _articleID < 0 Then Integer.TryParse(Request.Params("ArticleID"), _articleID)
            Return _articleID
        End Get
        Set(ByVal value As Integer)
            _articleID = value
        End Set
    End Property

    Public Property PrintTemplate() As String

    Public MustOverride Sub LoadData()
End Class
