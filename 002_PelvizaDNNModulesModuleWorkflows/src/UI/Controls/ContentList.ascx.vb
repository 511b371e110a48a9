' Declares a content list control that inherits ContentModuleBase and adds no members.
Imports Pelviza.DNN.Modules.ModuleWorkflows.UI.Controls
Imports Pelviza.DNN.Modules.ModuleWorkflows.Business
Imports DotNetNuke.Services.Exceptions
Imports Pelviza.DNN.Services
Imports DotNetNuke.Common

Namespace UI.Controls
    Public Class ContentList
        Inherits ContentModuleBase

    End Class
End Namespace
