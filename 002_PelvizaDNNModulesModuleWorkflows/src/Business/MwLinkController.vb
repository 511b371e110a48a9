Imports SD.LLBLGen.Pro.ORMSupportClasses
Imports Pelviza.DNN.Modules.ModuleWorkflows.DataProvider
Imports Pelviza.DNN.Modules.ModuleWorkflows.DataProvider.EntityClasses
Imports Pelviza.DNN.Modules.ModuleWorkflows.DataProvider.HelperClasses

Namespace Business

    ''' <summary>A module under the workflow and its page.</summary>
    Public Class AdditionalModuleAttributesInfo

        Private _ModuleId As Integer = -1
        Private _TabId As Integer = -1

        Public Property ModuleId() As Integer
            Get
                Return _ModuleId
            End Get
            Set(ByVal value As Integer)
                _ModuleId = value
            End Set
        End Property

        Public Property TabId() As Integer
            Get
                Return _TabId
            End Get
            Set(ByVal value As Integer)
                _TabId = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' The links between a module and its copies: a draft (WorkFlow), a translation (Translate) or a
    ''' copy made with its page (PageWorkFlow). A copy has one link, to its origin.
    ''' </summary>
    Public Module MwLinkController

        ''' <summary>The link of a module that is a copy of another, or Nothing.</summary>
        Public Function GetModuleLinkCopy(ByVal moduleId As Integer) As MwLinkModulesEntity
            Using adapter As New ModuleWorkflowsAdapter
                Dim link As New MwLinkModulesEntity(moduleId)
                If adapter.FetchEntity(link) Then
                    Return link
                End If
            End Using
            Return Nothing
        End Function

        ''' <summary>The copies of a module linked to it in one way.</summary>
        Public Function GetModuleLinksByOrigin(ByVal originModuleId As Integer, ByVal linkType As LinkType) As EntityCollection(Of MwLinkModulesEntity)
            Dim links As New EntityCollection(Of MwLinkModulesEntity)
            Dim filter As New RelationPredicateBucket(New PredicateExpression(MwLinkModulesFields.ModuleIDOrigin = originModuleId))
            filter.PredicateExpression.Add(MwLinkModulesFields.LinkTypeID = linkType)
            Using adapter As New ModuleWorkflowsAdapter
                adapter.FetchEntityCollection(links, filter)
            End Using
            Return links
        End Function

        Public Sub UpdateModuleLink(ByVal originModuleId As Integer, ByVal copyModuleId As Integer, ByVal linkType As LinkType)
            Dim link As MwLinkModulesEntity = GetModuleLinkCopy(copyModuleId)
            If link Is Nothing Then
                link = New MwLinkModulesEntity(copyModuleId)
            End If
            link.ModuleIDOrigin = originModuleId
            link.LinkTypeID = linkType
            Using adapter As New ModuleWorkflowsAdapter
                adapter.SaveEntity(link)
            End Using
        End Sub

        Public Sub DeleteModuleLink(ByVal copyModuleId As Integer)
            Using adapter As New ModuleWorkflowsAdapter
                adapter.DeleteEntity(New MwLinkModulesEntity(copyModuleId))
            End Using
        End Sub

        ''' <summary>The module a translation was made from; a module that is no translation is its own origin.</summary>
        Public Function GetLocalizedModuleOrigineId(ByVal moduleId As Integer) As Integer
            Dim link As MwLinkModulesEntity = GetModuleLinkCopy(moduleId)
            If link IsNot Nothing AndAlso link.LinkTypeID = LinkType.Translate Then
                Return link.ModuleIDOrigin
            End If
            Return moduleId
        End Function

        ''' <summary>The translations of a module (of its origin, when it is one itself).</summary>
        Public Function GetLocalizedModuleLinkList(ByVal moduleId As Integer) As List(Of AdditionalModuleAttributesInfo)
            Dim result As New List(Of AdditionalModuleAttributesInfo)
            Dim originId As Integer = GetLocalizedModuleOrigineId(moduleId)
            For Each link As MwLinkModulesEntity In GetModuleLinksByOrigin(originId, LinkType.Translate)
                Dim info As New AdditionalModuleAttributesInfo
                info.ModuleId = link.ModuleIDCopy
                info.TabId = MwModuleController.GetTabIdByModuleId(link.ModuleIDCopy)
                result.Add(info)
            Next
            Return result
        End Function

    End Module

End Namespace
