Namespace UI.Controls

    Public Enum ContentActionMode
        ''' <summary>
        ''' WrapModule is 0, the default of an unset ContentActionMode.
        ''' </summary>
        WrapModule
        EditContent
        AddWrappedModule

    End Enum

End Namespace
