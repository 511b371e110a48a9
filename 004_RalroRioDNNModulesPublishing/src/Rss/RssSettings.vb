' Numbers RSS setting keys from 1: detail tab, category IDs and maximum articles.
Namespace Rss
    Public Enum RssSettings
        RssDetailTabID = 1
        RssCategoryIDs = 2
        RssMaximumArticlesToList = 3
    End Enum
End Namespace
