' Lists notification options; only EditRoles carries an ActionButton attribute, with the Users
' icon and normal options.
Imports Pelviza.ComponentModel

Namespace Settings

    ''' <summary>
    ''' Notification options
    ''' </summary>
    Public Enum NotificationType
        None
        SpecifiedEmails
        <ActionButton(IconName.Users, IconOptions.Normal)> _
        EditRoles

    End Enum


End Namespace
