Imports System.ComponentModel
Imports System.Globalization
Imports Pelviza.DNN.Modules.ModuleWorkflows.Business
Imports Pelviza.Services

Namespace Providers

    ''' <summary>
    ''' The module flow of DNN's HTML module: one text per module (no items), of the module's
    ''' HtmlTextInfo type, reached by reflection through HtmlTextModuleController.
    ''' </summary>
    Public Class HtmlTextModuleFlow
        Implements IModuleFlow

        ''' <summary>
        ''' The HTML module's type is looked up by this full name at run time through
        ''' ReflectionHelper. Every type check in this file depends on that lookup.
        ''' </summary>
        Private Const HtmlTextInfoTypeName As String = "DotNetNuke.Modules.HTML.HtmlTextInfo"

        Public Function GetMainItemType() As Type Implements IModuleFlow.GetMainItemType
            Return ReflectionHelper.GetType(HtmlTextInfoTypeName)
        End Function

        Public Function GetContentTypes() As List(Of Type) Implements IModuleFlow.GetContentTypes
            ' The text type is the only content type.
            Return New List(Of Type)(New Type() {GetMainItemType()})
        End Function

        ''' <summary>
        ''' Answers False for any T. Together with GetModuleController(Of T) returning Nothing, this
        ''' means callers reach the controller only through GetModuleController(Type).
        ''' </summary>
        Public Function HasGenericController(Of T)() As Boolean Implements IModuleFlow.HasGenericController
            Return False
        End Function

        Public Function GetSourceItemType(ByVal destinationType As Type) As Type Implements IModuleFlow.GetSourceItemType
            ' Returns Nothing for any destination type.
            Return Nothing
        End Function

        Public Function GetModuleController(ByVal objType As Type) As IModuleController Implements IModuleFlow.GetModuleController
            ' Compares the requested type by identity with the resolved HtmlTextInfo type, and any
            ' other type gets Nothing.
            If objType Is GetMainItemType() Then
                Return New HtmlTextModuleController
            End If
            Return Nothing
        End Function

        Public Function GetModuleController(Of T)() As IModuleController(Of T) Implements IModuleFlow.GetModuleController
            Return Nothing
        End Function

        Public Function GetConverterProvider() As IConverterProvider Implements IModuleFlow.GetConverterProvider
            Return New HtmlTextConverterProvider
        End Function

        ''' <summary>A module holds one text, not a list of items.</summary>
        Public Function HasItems() As Boolean Implements IModuleFlow.HasItems
            Return False
        End Function

        ''' <summary>Turns a module's text into a content (HtmlTextModuleController.Convert).</summary>
        Private Class HtmlTextConverterProvider
            Implements IConverterProvider

            Public ReadOnly Property SourceTypes() As List(Of Type) Implements IConverterProvider.SourceTypes
                Get
                    ' The list is rebuilt, and the type resolved again, on each access.
                    Return New List(Of Type)(New Type() {ReflectionHelper.GetType(HtmlTextInfoTypeName)})
                End Get
            End Property

            Public Function GetDestinationTypes(ByVal sourceType As Type) As List(Of Type) Implements IConverterProvider.GetDestinationTypes
                Return New List(Of Type)(New Type() {GetType(ContentInfo)})
            End Function

            Public Function GetConverter(ByVal sourceType As Type, ByVal destType As Type) As TypeConverter Implements IConverterProvider.GetConverter
                ' Both checks must hold: the destination is ContentInfo and the source is the
                ' resolved HtmlTextInfo type.
                If destType Is GetType(ContentInfo) AndAlso SourceTypes.Contains(sourceType) Then
                    Return New HtmlTextConverter
                End If
                Return Nothing
            End Function

            Public Function GetConverter(Of T As Class, Y As Class)() As Converter(Of T, Y) Implements IConverterProvider.GetConverter
                ' Skips those checks and relies on HtmlTextModuleController.Convert. TryCast gives
                ' Nothing when the result is not a Y.
                Return Function(value As T) TryCast(HtmlTextModuleController.Convert(value), Y)
            End Function
        End Class

        Private Class HtmlTextConverter
            Inherits TypeConverter

            ''' <summary>
            ''' Reports only ContentInfo as a target, matching GetDestinationTypes.
            ''' </summary>
            Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
                Return destinationType Is GetType(ContentInfo)
            End Function

            Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
                ' destinationType is not checked again here, and the value goes straight to
                ' HtmlTextModuleController.Convert.
                Return HtmlTextModuleController.Convert(value)
            End Function
        End Class

    End Class

End Namespace
