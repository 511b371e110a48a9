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
    End Enum

End Namespace
