Imports System.Reflection
Imports Pelviza.DNN.Modules.ModuleWorkflows.Business
Imports Pelviza.DNN.Modules.ModuleWorkflows.Settings
Imports Pelviza.Services
Imports Pelviza.DNN.Settings

Namespace Providers

    ''' <summary>
    ''' Adapts DNN's HTML module to the workflow controller interface without a compile-time
    ''' reference to it. The HtmlTextController is created from its type name and its methods are
    ''' invoked by reflection. Properties of the HTML info type, which is HtmlTextModuleFlow's main
    ''' item type, are read and written through a name-to-PropertyInfo dictionary. A module has at
    ''' most one HTML item, so GetItems returns zero or one entry. Adding updates the existing text
    ''' when there is one, and deleting blanks the content and saves it rather than removing it.
    ''' Counts, last item and version lookups return 0, and comments are ignored.
    ''' </summary>
    Public Class HtmlTextModuleController
        Implements Pelviza.DNN.Modules.ModuleWorkflows.Providers.IModuleController


#Region " Private Members "

        ''' <summary>
        ''' One HTML controller instance is created on first use and shared by all instances of this
        ''' class.
        ''' </summary>
        Private Shared _Controller As Object

        ''' <summary>
        ''' Copies the module ID, HTML, summary, creation date and creating user from an HTML info
        ''' object into a new ContentInfo, reading each value by reflection.
        ''' </summary>
        Public Shared Function Convert(ByVal obj As Object) As ContentInfo

            Dim result As New ContentInfo

            Dim ID As Integer = CInt(HtmlInfoProperties(HtmlTextInfoProperty.ModuleId.ToString).GetValue(obj, Nothing))
            Dim desktopHtml As String = CStr(HtmlInfoProperties(HtmlTextInfoProperty.DeskTopHTML.ToString).GetValue(obj, Nothing))
            Dim desktopSummary As String = CStr(HtmlInfoProperties(HtmlTextInfoProperty.DesktopSummary.ToString).GetValue(obj, Nothing))
            Dim date_created As Date = CType(HtmlInfoProperties(HtmlTextInfoProperty.CreatedDate.ToString).GetValue(obj, Nothing), Date)
            Dim user_created As Integer = CInt(HtmlInfoProperties(HtmlTextInfoProperty.CreatedByUser.ToString).GetValue(obj, Nothing))
            result.AuthorID = user_created
            result.ContentID = 0
            result.ModuleID = ID
            result.Summary = desktopSummary
            result.ContentText = desktopHtml
            result.CreatedDate = date_created
            Return result
        End Function

#End Region

#Region " Private Properties "

        Private ReadOnly Property Controller() As Object
            Get
                If _Controller Is Nothing Then
                    _Controller = ReflectionHelper.CreateObject("DotNetNuke.Modules.HTML.HtmlTextController")
                End If
                Return _Controller
            End Get
        End Property

        ''' <summary>
        ''' Each access constructs a new HtmlTextModuleFlow and requests a properties dictionary for
        ''' its main item type.
        ''' </summary>
        Private Shared ReadOnly Property HtmlInfoProperties() As Dictionary(Of String, PropertyInfo)

            Get
                Return ReflectionHelper.GetPropertiesDictionary(New HtmlTextModuleFlow().GetMainItemType)
            End Get
        End Property

#End Region

#Region " Public Methods "

        ''' <summary>
        ''' An empty key selects the module's default view control.
        ''' </summary>
        Public Function GetControlKey() As String Implements IModuleController.GetControlKey
            Return ""
        End Function

        Public Function GetQueryString() As String Implements IModuleController.GetQueryString
            ' Items are addressed by module ID alone, passed in the "mid" query parameter.
            Return "mid"
        End Function

        Public Function GetEditControlKey() As String Implements IModuleController.GetEditControlKey
            Return "Edit"
        End Function

        Public Function GetEditQueryString() As String Implements IModuleController.GetEditQueryString
            Return "mid"
        End Function

        Public Function AddItem(ByVal moduleID As Integer, ByVal item As Object) As Integer Implements IModuleController.AddItem
            ' The module ID is written into the item before saving, so the item is stored against
            ' the module given, whatever it held before.
            HtmlInfoProperties(HtmlTextInfoProperty.ModuleId.ToString).SetValue(item, moduleID, Nothing)
            Dim text As Object = Controller.GetType.GetMethod(HtmlTextControllerMethod.GetHtmlText.ToString).Invoke(Controller, New Object() {moduleID})
            ' Each module has at most one HTML record, so existing text is updated and a new
            ' record is added only when none exists.
            If Not (text Is Nothing) Then
                Controller.GetType.GetMethod(HtmlTextControllerMethod.UpdateHtmlText.ToString).Invoke(Controller, New Object() {item})
            Else
                Controller.GetType.GetMethod(HtmlTextControllerMethod.AddHtmlText.ToString).Invoke(Controller, New Object() {item})
            End If
        End Function

        Public Sub DeleteItem(ByVal item As Object) Implements IModuleController.DeleteItem
            ' Deleting blanks the HTML and summary and saves the item, so the record itself
            ' remains.
            HtmlInfoProperties(HtmlTextInfoProperty.DeskTopHTML.ToString).SetValue(item, "", Nothing)
            HtmlInfoProperties(HtmlTextInfoProperty.DesktopSummary.ToString).SetValue(item, "", Nothing)
            Controller.GetType.GetMethod(HtmlTextControllerMethod.UpdateHtmlText.ToString).Invoke(Controller, New Object() {item})
        End Sub

        ''' <summary>
        ''' pKey is ignored, because the module ID alone identifies the single HTML item.
        ''' </summary>
        Public Function GetItem(ByVal moduleId As Integer, ByVal ParamArray pKey() As Object) As Object Implements IModuleController.GetItem
            Return Controller.GetType.GetMethod(HtmlTextControllerMethod.GetHtmlText.ToString).Invoke(Controller, New Object() {moduleId})
        End Function

        Public Function GetItems(ByVal moduleId As Integer) As List(Of Object) Implements IModuleController.GetItems
            ' Returns an empty list when the module has no HTML text, and otherwise a list holding
            ' that one item.
            Dim Result As New List(Of Object)
            Dim htmlText As Object = Controller.GetType.GetMethod(HtmlTextControllerMethod.GetHtmlText.ToString).Invoke(Controller, New Object() {moduleId})
            If Not (htmlText Is Nothing) Then
                Result.Add(htmlText)
            End If
            Return Result
        End Function

        ''' <summary>
        ''' Counting is not provided for the HTML module, so 0 is returned for any module.
        ''' </summary>
        Public Function GetItemsCountG(ByVal moduleID As Integer) As Integer Implements IModuleController.GetItemsCountG
            Return 0
        End Function

        Public Function GetLastItemG(ByVal moduleID As Integer) As Integer Implements IModuleController.GetLastItemG
            Return 0
        End Function

        Public Sub UpdateItem(ByVal item As Object) Implements IModuleController.UpdateItem
            Controller.GetType.GetMethod(HtmlTextControllerMethod.UpdateHtmlText.ToString).Invoke(Controller, New Object() {item})
        End Sub

        Public Function GetDisplayProperties() As List(Of String) Implements IModuleController.GetDisplayProperties
            ' Only the HTML body is listed for display.
            Dim result As New List(Of String)
            result.Add(HtmlTextInfoProperty.DeskTopHTML.ToString)
            Return result
        End Function


        Public Function GetItemIdFromVersionId(ByVal VersionId As Integer) As Integer Implements IModuleController.GetItemIdFromVersionId
            'Version Manager probably not useful enough
            Return 0
        End Function

        Public Sub AddComment(ByVal commentaire As Object) Implements IModuleController.AddComment
            'internal DNN Comment Manager unsupported
        End Sub

        Public Function GetScope() As SettingsScope Implements IModuleController.GetScope
            Return SettingsScope.ModuleSettings
        End Function

        Public Function GetCacheKey() As String Implements IModuleController.GetCacheKey
            ' The cache key comes from the flow type's name, not from this controller's own type.
            Return GetType(HtmlTextModuleFlow).FullName
        End Function

#End Region

    End Class

End Namespace
