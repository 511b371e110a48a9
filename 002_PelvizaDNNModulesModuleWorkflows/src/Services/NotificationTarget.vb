Namespace Services

    ''' <summary>
    ''' Values are powers of two so targets combine, for example Moderators Or Admin = 5.
    ''' </summary>
    <Flags()> _
    Public Enum NotificationTarget
        None
        Moderators = 1
        Publisher = 2
        Admin = 4
        ''' <summary>
        ''' The recipients of each target: the moderators are the approvers, the publisher is the
        ''' author, the admin is the site's administrator.
        ''' </summary>
        ApproversOnly = Moderators
        AuthorOnly = Publisher
        SiteAdminOnly = Admin
    End Enum

End Namespace
