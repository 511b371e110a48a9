' Adds to the converter contract a lookup that returns the DNN module record for a module ID.
Namespace Business


Public Interface IModuleConverter
    Inherits Pelviza.DNN.Modules.ModuleWorkflows.Providers.IConverter


    Function GetModule(ByVal moduleId As Integer) As DotNetNuke.Entities.Modules.ModuleInfo


End Interface
End Namespace
