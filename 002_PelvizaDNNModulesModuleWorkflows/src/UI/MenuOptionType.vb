' Each menu option takes an implicit value counting up from zero in declaration order, so
' CurrentContents is zero and AdminOptions is seven.
Imports System.Web
Imports Pelviza.Services

Namespace UI
#Region " Menu Options "

    ''' <summary>
    ''' Options for main menu
    ''' </summary>
    Public Enum MenuOptionType
        CurrentContents
        Categories
        Search
        Syndication
        MyContents
        SubmitContent
        ApproveContents
        AdminOptions
    End Enum
#End Region

End Namespace
