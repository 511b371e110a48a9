Namespace UI.Controls

    Public Enum ContentActionMode
        ''' <summary>
        ''' WrapModule is 0, the default of an unset ContentActionMode.
        ''' </summary>
        WrapModule
        EditContent
        AddWrappedModule
        ''' <summary>
        ''' Editing a wrapped module (a draft of it) is EditContent; adding a new module and wrapping
        ''' it is WrapModule.
        ''' </summary>
        EditWrappedModule = EditContent
        EditNewModule = WrapModule

    End Enum

End Namespace
