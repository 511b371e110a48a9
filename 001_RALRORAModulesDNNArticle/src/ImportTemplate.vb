' Describes how imported XML maps onto article fields, and converts that mapping to and from an
' XML string with XmlSerializer. The string properties name the root element, the repeating item
' element and the source field for each article value, and the output of SaveTemplate is the input
' LoadTemplate expects.
Imports System.IO
Imports System.Xml.Serialization
Imports System.Text

Public Class ImportTemplate
    Public Property FileName() As String
    Public Property RootName() As String
    Public Property ItemNodeName() As String
    Public Property TitleField() As String
    Public Property ContentField() As String
    Public Property SummaryField() As String
    Public Property ImageURLField() As String
    Public Property ExpireDateField() As String
    Public Property PublishDateField() As String
    Public Property RelatedURLField() As String
    Public Property CreatedByUser() As String

    Public Shared Function LoadTemplate(ByVal s As String) As ImportTemplate
        Dim tp As New ImportTemplate
        ' Any parse or type failure is swallowed, so callers receive the empty template built
        ' above rather than an exception.
        Try
            Dim objReader As New System.IO.StringReader(s)
            Dim x As New XmlSerializer(tp.GetType())
            tp = CType(x.Deserialize(objReader), ImportTemplate)
        Catch ex As Exception
        End Try

        Return tp
    End Function

    Public Shared Function SaveTemplate(ByVal tp As ImportTemplate) As String
        Dim ret As String = ""
        ' Nothing yields an empty string rather than serialized XML.
        If Not tp Is Nothing Then
            Dim x As New XmlSerializer(tp.GetType)
            Dim content As New StringBuilder
            Dim objWriter As New StringWriter(content)
            x.Serialize(objWriter, tp)
            ret = content.ToString
        End If

        Return ret
    End Function

End Class
