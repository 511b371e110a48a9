Namespace Base
    ''' <summary>One of the publishing modules registered for a portal, and whether it is installed and licensed.</summary>
    <Serializable()> _
    Public Class InfoRalroRioModule
        Public Property RalroRioModuleID As Integer
        Public Property RalroRioModuleName As String
        Public Property PortalID As Integer
        Public Property IsInstalled As Boolean
        Public Property IsLicensed As Boolean
    End Class
End Namespace
