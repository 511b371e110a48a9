Namespace Data

    ''' <summary>
    ''' The module's data provider: the concrete class is the one the DNN "data" provider
    ''' configuration names (SqlDataProvider), created once.
    ''' </summary>
    Public MustInherit Class DataProvider

        Private Shared _Provider As DataProvider

        Public Shared Function Instance() As DataProvider
            If _Provider Is Nothing Then
                _Provider = CType(DotNetNuke.Framework.Reflection.CreateObject("data", "Pelviza.DNN.Modules.ModuleWorkflows.Data", "Pelviza.DNN.Modules.ModuleWorkflows"), DataProvider)
            End If
            Return _Provider
        End Function

        ''' <summary>Sets the definition of a module (wrapping it, or unwrapping it).</summary>
        Public MustOverride Sub SwapModuleDefinition(moduleId As Integer, newDefId As Integer)

        Public MustOverride Function AddComment(targetType As Integer, targetId As Integer, contentId As Integer, userId As Integer, comment As String, userName As String, email As String, firstName As String, lastName As String) As Integer

        Public MustOverride Sub DeleteComments(targetType As Integer, targetId As Integer)

    End Class

End Namespace
