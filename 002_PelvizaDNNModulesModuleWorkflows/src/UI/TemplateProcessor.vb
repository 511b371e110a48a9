' Loads the wrapper settings of module mid and fetches the pages for its related contents, sorted
' by page. Each page's content is registered as a token object before all tokens in the input are
' replaced once. With no related pages, no objects are registered, but the input still passes
' through ReplaceAllTokens.
Imports Pelviza.DNN.Layout
Imports Pelviza.DNN.Modules.ModuleWorkflows.Settings
Imports Pelviza.DNN.Modules.ModuleWorkflows.Business
Imports Pelviza.DNN.Settings
Imports Pelviza.DNN.Services
Imports DotNetNuke.Common.Utilities

Namespace UI
    ''' <summary>
    ''' Template Processor willing to generate tokens for page workflow
    ''' tokens
    ''' </summary>
    ''' <remarks></remarks>
    Public Class TemplateProcessor
        Implements ITemplateProcessor


        Public Function ProcessTemplate(ByVal input As String, ByVal mid As Integer) As String Implements ITemplateProcessor.ProcessTemplate
            Dim result As String = input
            Dim iContent As Integer = 0
            Dim contentName As String = ""
            Dim contentTitle As String = ""
            Dim AdvancedTokenReplace As New AdvancedTokenReplace

            Dim wrapperSettings As WrapperSettings = _
                SettingsController.GetModuleSettings(Of WrapperSettings)(SettingsScope.ModuleSettings, mid)
            Dim pages As SortedDictionary(Of PageInfo, ContentInfo) = PageController.GetPageContents(wrapperSettings.WrapperContent.RelatedContents)

            ' The prefix follows sorted key order: with three pages, the first is Content0 and the
            ' last is Content2.
            For Each _page As PageInfo In pages.Keys
                AdvancedTokenReplace.SetObjectReplace(pages(_page), "Content" & CStr(iContent))
                iContent += 1
            Next

            result = AdvancedTokenReplace.ReplaceAllTokens(result)

            Return result
        End Function
    End Class
End Namespace
