Partial Public MustInherit Class DNNArticleEditArticle
    Inherits DotNetNuke.Entities.Modules.PortalModuleBase

End Class
