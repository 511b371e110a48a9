Imports System.ComponentModel

Namespace Providers

    ''' <summary>
    ''' This is the Interface for the Exchange Provider Feature.
    ''' </summary>
    Public Interface IConverterProvider

        ReadOnly Property SourceTypes() As List(Of Type)
        Function GetDestinationTypes(ByVal sourceType As Type) As List(Of Type)

        Function GetConverter(ByVal sourceType As Type, ByVal destType As Type) As TypeConverter

        Function GetConverter(Of T As {Class}, Y As {Class})() As Converter(Of T, Y)

    End Interface

End Namespace
