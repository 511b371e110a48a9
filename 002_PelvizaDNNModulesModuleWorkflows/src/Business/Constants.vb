Namespace Business

    ''' <summary>
    ''' Names the module's parts share: its desktop modules and definitions, query-string keys,
    ''' resource keys and the install flag of its permissions.
    ''' </summary>
    Public Class Constants

        Public Class Business
            ''' <summary>The package, its folder and the name its trial runs under.</summary>
            Public Const ConstModuleName As String = "Pelviza.ModuleWorkflows"
            ''' <summary>Desktop module and definition names (each desktop module has one definition of the same name).</summary>
            Public Const WrapperModuleName As String = "Pelviza.ModuleWorkflows.ModuleWrapper"
            Public Const ContentListModuleName As String = "Pelviza.ModuleWorkflows.ContentList"
            Public Const ModuleWorkflowName As String = "Pelviza.ModuleWorkflows.ModuleWorkflow"

            ''' <summary>The version field a submitted change raises.</summary>
            Public Class VersionTransition
                Public Const Major As VersionField = VersionField.Major
                Public Const Minor As VersionField = VersionField.Minor
            End Class
        End Class

        Public Class Http
            ''' <summary>The status of the copies a page shows (a StatusType value or name); Published when absent.</summary>
            Public Const DisplayStatus As String = "DisplayStatus"
            Public Const TargetModuleId As String = "TargetModuleId"
        End Class

        Public Class Content
            ''' <summary>The shared resource holding the template of a content's row in listings.</summary>
            Public Const ContentTemplateKey As String = "ContentTemplate.Text"
        End Class

        Public Class Security
            ''' <summary>The host setting recording that the workflow permissions are installed, and its value.</summary>
            Public Const HostSettingsKeySuffix As String = "Pelviza.ModuleWorkflows.Permissions"
            Public Const HostSettingsFlag As String = "Installed"
            ''' <summary>The permission code of the module's own permissions (SUBMIT, APROVE).</summary>
            Public Const PermissionCode As String = "PELVIZA_MODULEWORKFLOWS"
        End Class

    End Class

End Namespace
