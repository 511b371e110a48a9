Namespace Providers

    ''' <summary>
    ''' A converter of contents between a module's item type and the workflow's ContentInfo; the
    ''' converters themselves come from IConverterProvider.
    ''' </summary>
    Public Interface IConverter
    End Interface

End Namespace
