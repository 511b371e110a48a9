' Event payloads: one carries the chosen module's type, tab, IDs and title, and the other carries
' only a new module type.
Namespace Business

    Public Class SelectedModuleEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' Unassigned IDs stay -1 and the type stays Existing unless the code raising the event
        ''' sets them.
        ''' </summary>
        Public ModuleType As ModuleType = ModuleType.Existing
        Public TabId As Integer = -1
        Public ModuleId As Integer = -1
        Public DesktopModuleId As Integer = -1
        Public ModuleTitle As String = ""

    End Class

    Public Class ModuleTypeChangedEventArgs
        Inherits EventArgs

        Public ModuleType As ModuleType = ModuleType.Existing

        Public Sub New(ByVal mType As ModuleType)
            Me.ModuleType = mType
        End Sub
    End Class

End Namespace
