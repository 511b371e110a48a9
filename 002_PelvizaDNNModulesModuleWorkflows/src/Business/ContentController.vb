Imports Pelviza.DNN.Modules.ModuleWorkflows.Providers
Imports Pelviza.DNN.Modules.ModuleWorkflows.Settings
Imports Pelviza.DNN.Settings

Namespace Business

    ''' <summary>
    ''' The contents of the modules under the workflow, through their module flow. A module of one
    ''' content (a flow without items, like the HTML module) has the content 0, kept in its wrapper
    ''' settings (WrapperContent) while the module holds its item. A module of items has one content
    ''' per item, kept in its content list under the flow's key; an item's query-string value is its
    ''' content id. The text of a content comes from its item, through the flow's converter.
    ''' </summary>
    Public Class ContentController

        Public Enum UpdateType
            ''' <summary>The content's own record: title, metadata, categories, related contents, status.</summary>
            Settings
        End Enum

        Private Shared Function MainController(ByVal moduleId As Integer, ByRef flow As IModuleFlow) As IModuleController
            flow = ModuleFlowFactory.GetModuleFlowByModuleId(moduleId)
            If flow Is Nothing Then
                Return Nothing
            End If
            Return flow.GetModuleController(flow.GetMainItemType)
        End Function

        ''' <summary>The item as a content, when the flow converts its items to contents; else Nothing.</summary>
        Private Shared Function ToContent(ByVal flow As IModuleFlow, ByVal item As Object) As ContentInfo
            If item Is Nothing OrElse flow.GetConverterProvider Is Nothing Then
                Return Nothing
            End If
            Dim converter As System.ComponentModel.TypeConverter = flow.GetConverterProvider.GetConverter(item.GetType, GetType(ContentInfo))
            If converter Is Nothing Then
                Return Nothing
            End If
            Return CType(converter.ConvertTo(item, GetType(ContentInfo)), ContentInfo)
        End Function

        ''' <summary>The content a request shows in a module, or -1 when there is none.</summary>
        Public Function GetContentId(ByVal moduleId As Integer, ByVal request As HttpRequest) As Integer
            Dim flow As IModuleFlow = Nothing
            Dim controller As IModuleController = MainController(moduleId, flow)
            If controller Is Nothing Then
                Return -1
            End If
            If Not flow.HasItems Then
                Return If(controller.GetItem(moduleId) IsNot Nothing, 0, -1)
            End If
            Dim contentId As Integer
            If Integer.TryParse(request.Params(controller.GetQueryString), contentId) Then
                Return contentId
            End If
            Return -1
        End Function

        ''' <summary>A content of a module, or Nothing. With a user, that user's content (the first he wrote, when contentId is 0 or less).</summary>
        Public Function GetContent(ByVal moduleId As Integer, ByVal contentId As Integer, Optional ByVal userId As Integer = -1) As ContentInfo
            Dim flow As IModuleFlow = Nothing
            Dim controller As IModuleController = MainController(moduleId, flow)
            If controller Is Nothing Then
                Return Nothing
            End If
            Dim content As ContentInfo
            If Not flow.HasItems Then
                Dim item As Object = controller.GetItem(moduleId)
                If item Is Nothing OrElse contentId > 0 Then
                    Return Nothing
                End If
                content = SettingsController.GetModuleSettings(Of WrapperSettings)(SettingsScope.ModuleSettings, moduleId).WrapperContent
                content.ContentID = 0
                Dim converted As ContentInfo = ToContent(flow, item)
                If converted IsNot Nothing Then
                    content.ContentText = converted.ContentText
                    content.Summary = converted.Summary
                End If
            ElseIf userId <> -1 Then
                content = GetContentList(moduleId).Find(Function(c) c.AuthorID = userId AndAlso (contentId <= 0 OrElse c.ContentID = contentId))
                If content Is Nothing Then
                    Return Nothing
                End If
            Else
                Dim list As New ContentListController(controller, moduleId)
                Dim item As Object = controller.GetItem(moduleId, contentId)
                If list.ContentList.ContainsKey(contentId) Then
                    content = list.ContentList(contentId)
                Else
                    content = ToContent(flow, item)
                    If content Is Nothing Then
                        Return Nothing
                    End If
                    content.ContentID = contentId
                End If
                Dim converted As ContentInfo = ToContent(flow, item)
                If converted IsNot Nothing Then
                    content.ContentText = converted.ContentText
                    content.Summary = converted.Summary
                End If
            End If
            content.ModuleID = moduleId
            Return content
        End Function

        ''' <summary>The contents of a module, all or those of one status.</summary>
        Public Function GetContentList(ByVal moduleId As Integer, Optional ByVal status As StatusType = StatusType.Any) As List(Of ContentInfo)
            Dim result As New List(Of ContentInfo)
            Dim flow As IModuleFlow = Nothing
            Dim controller As IModuleController = MainController(moduleId, flow)
            If controller Is Nothing Then
                Return result
            End If
            If Not flow.HasItems Then
                Dim content As ContentInfo = GetContent(moduleId, 0)
                If content IsNot Nothing Then
                    result.Add(content)
                End If
            Else
                Dim list As New ContentListController(controller, moduleId)
                result.AddRange(list.ContentList.Values)
                For Each item As Object In controller.GetItems(moduleId)
                    Dim converted As ContentInfo = ToContent(flow, item)
                    If converted IsNot Nothing AndAlso Not list.ContentList.ContainsKey(converted.ContentID) Then
                        result.Add(converted)
                    End If
                Next
                For Each content As ContentInfo In result
                    content.ModuleID = moduleId
                Next
            End If
            If status <> StatusType.Any Then
                result.RemoveAll(Function(c) c.Status <> status)
            End If
            Return result
        End Function

        Public Function GetContentCategories(ByVal moduleId As Integer, ByVal contentId As Integer) As List(Of CategoryInfo)
            Return CategoryController.GetCategories(GetContent(moduleId, contentId))
        End Function

        ''' <summary>Adds a content as a new item of a module of items (through the flow's converter) and returns its id; -1 when the module cannot take it.</summary>
        Public Function AddContent(ByVal moduleId As Integer, ByVal content As ContentInfo) As Integer
            Dim flow As IModuleFlow = Nothing
            Dim controller As IModuleController = MainController(moduleId, flow)
            If controller Is Nothing OrElse Not flow.HasItems OrElse flow.GetConverterProvider Is Nothing Then
                Return -1
            End If
            Dim item As Object = flow.GetConverterProvider.GetConverter(GetType(ContentInfo), flow.GetMainItemType).ConvertTo(content, flow.GetMainItemType)
            content.ContentID = controller.AddItem(moduleId, item)
            content.ModuleID = moduleId
            UpdateContent(moduleId, content, UpdateType.Settings)
            Return content.ContentID
        End Function

        Public Sub UpdateContent(ByVal moduleId As Integer, ByVal content As ContentInfo, ByVal type As UpdateType)
            Dim flow As IModuleFlow = Nothing
            Dim controller As IModuleController = MainController(moduleId, flow)
            If controller Is Nothing Then
                Exit Sub
            End If
            If Not flow.HasItems Then
                Dim settings As WrapperSettings = SettingsController.GetModuleSettings(Of WrapperSettings)(SettingsScope.ModuleSettings, moduleId)
                settings.WrapperContent = content
                SettingsController.SetModuleSettings(Of WrapperSettings)(SettingsScope.ModuleSettings, moduleId, settings)
            Else
                Dim list As New ContentListController(controller, moduleId)
                list.UpdateContent(content)
            End If
        End Sub

        ''' <summary>Removes a content's record (a module of one content keeps it).</summary>
        Public Sub DeleteContent(ByVal moduleId As Integer, ByVal contentId As Integer, ByVal type As UpdateType)
            Dim flow As IModuleFlow = Nothing
            Dim controller As IModuleController = MainController(moduleId, flow)
            If controller IsNot Nothing AndAlso flow.HasItems Then
                Dim list As New ContentListController(controller, moduleId)
                list.RemoveContent(contentId)
            End If
        End Sub

    End Class

End Namespace
