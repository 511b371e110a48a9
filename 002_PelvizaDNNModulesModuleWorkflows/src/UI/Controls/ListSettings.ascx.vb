Imports DotNetNuke.Services.Exceptions

Namespace UI.Controls
Partial Public Class ListSettings
    Inherits ContentModuleBase

End Class

End Namespace
