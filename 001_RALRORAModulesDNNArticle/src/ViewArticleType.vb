''' <summary>
''' Which article the detail view shows (module setting ViewArticleType): the one passed in
''' (?ArticleID), a fixed one, the newest, or a fixed or newest one until one is passed in.
''' </summary>
Public Enum ViewArticleType
    ShowPassIn = 0
    ShowExisting = 1
    ShowRecent = 2
    ShowExistingByDefault = 3
    showRecentByDefault = 4
End Enum
