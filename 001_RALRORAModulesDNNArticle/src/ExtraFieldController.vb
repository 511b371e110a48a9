' Moves extra-field records between DataProvider readers and ExtraFieldInfo objects, and keeps
' each record's Content string in step with one of five typed settings objects.
' ExtraFieldController maps each reader row to an ExtraFieldInfo, assigning Type before Content,
' and sends the flat fields back for add, update and delete. ExtraFieldInfo picks the typed object
' from its Type string: setting Content deserializes XML into that object, and reading Content
' serializes the object back to XML. Tag, Title and GetValue read from the same chosen object and
' return an empty string for any Type they do not handle.
Imports System
Imports System.Collections.Generic
Imports System.Text
Imports System.Xml.Serialization
Imports System.IO

#Region "ExtraFieldController"
''' <summary>
''' Loads and saves extra-field rows through DataProvider. Each read method closes its reader in
''' Finally and passes read exceptions on to the caller.
''' </summary>
Public Class ExtraFieldController

    ''' <summary>
    ''' Returns Nothing when no row matches. A read error is passed on to the caller.
    ''' </summary>
    Public Function [Get](ByVal itemID As Integer, ByVal moduleId As Integer) As ExtraFieldInfo
        ' Only the first row is mapped; any further rows the reader holds are ignored.
        Dim dr As IDataReader = DataProvider.Instance.GetExtraField(itemID, moduleId)
        Dim objExtraField As ExtraFieldInfo = Nothing
        Try
            If dr.Read() Then
                objExtraField = New ExtraFieldInfo()
                ' Type must be assigned before Content, because the Content setter picks its
                ' deserialization target from Type; in the reverse order the typed object would
                ' keep its defaults.
                objExtraField.Type = CType(dr("Type"), String)
                ' A NULL Content skips the setter, leaving the freshly created typed objects at
                ' their defaults, so for a handled Type the Content property then reads back as
                ' their serialized XML.
                If dr("Content") IsNot DBNull.Value Then
                    objExtraField.Content = CType(dr("Content"), String)
                End If
                objExtraField.ModuleID = CType(dr("ModuleID"), Integer)
                objExtraField.ItemID = CType(dr("ItemID"), Integer)
                ' A NULL ViewOrder leaves the Integer default of 0.
                If dr("ViewOrder") IsNot DBNull.Value Then
                    objExtraField.ViewOrder = CType(dr("ViewOrder"), Integer)
                End If
            End If
        Catch ex As Exception
            Throw
        Finally
            dr.Close()
        End Try
        Return objExtraField
    End Function

    Public Function List() As List(Of ExtraFieldInfo)
        ' Maps every row with the same rules as Get; an empty result set gives an empty list,
        ' never Nothing.
        Dim dr As IDataReader = DataProvider.Instance.ListExtraField()
        Dim lstExtraField As New List(Of ExtraFieldInfo)
        Try
            While dr.Read()
                Dim objExtraField As New ExtraFieldInfo()
                objExtraField.Type = CType(dr("Type"), String)
                If dr("Content") IsNot DBNull.Value Then
                    objExtraField.Content = CType(dr("Content"), String)
                End If
                objExtraField.ModuleID = CType(dr("ModuleID"), Integer)
                objExtraField.ItemID = CType(dr("ItemID"), Integer)
                If dr("ViewOrder") IsNot DBNull.Value Then
                    objExtraField.ViewOrder = CType(dr("ViewOrder"), Integer)
                End If
                lstExtraField.Add(objExtraField)
            End While
        Catch ex As Exception
            Throw
        Finally
            dr.Close()
        End Try
        Return lstExtraField
    End Function


    Public Function GetByModules(ByVal moduleID As Integer) As List(Of ExtraFieldInfo)
        ' Same row mapping as List, over the rows DataProvider returns for the given module.
        Dim dr As IDataReader = DataProvider.Instance.GetExtraFieldByModules(moduleID)
        Dim lstExtraField As New List(Of ExtraFieldInfo)
        Try
            While dr.Read()
                Dim objExtraField As New ExtraFieldInfo()
                objExtraField.Type = CType(dr("Type"), String)
                If dr("Content") IsNot DBNull.Value Then
                    objExtraField.Content = CType(dr("Content"), String)
                End If
                objExtraField.ModuleID = CType(dr("ModuleID"), Integer)
                objExtraField.ItemID = CType(dr("ItemID"), Integer)
                If dr("ViewOrder") IsNot DBNull.Value Then
                    objExtraField.ViewOrder = CType(dr("ViewOrder"), Integer)
                End If
                lstExtraField.Add(objExtraField)
            End While
        Catch ex As Exception
            Throw
        Finally
            dr.Close()
        End Try
        Return lstExtraField
    End Function

    Public Function Add(ByVal objExtraField As ExtraFieldInfo) As Integer
        ' ItemID is not sent. Content is read through its getter, so the XML passed on is freshly
        ' serialized from the typed object for the current Type.
        Return DataProvider.Instance.AddExtraField(objExtraField.ModuleID, objExtraField.Content, objExtraField.Type, objExtraField.ViewOrder)
    End Function

    Public Sub Update(ByVal objExtraField As ExtraFieldInfo)
        ' Content here is also re-serialized from the typed object, so edits made through MyData,
        ' MySelector and the others reach the data layer without setting Content directly.
        DataProvider.Instance.UpdateExtraField(objExtraField.ItemID, objExtraField.ModuleID, objExtraField.Content, objExtraField.Type, objExtraField.ViewOrder)
    End Sub

    Public Sub Delete(ByVal itemID As Integer)
        DataProvider.Instance.DeleteExtraField(itemID)
    End Sub

End Class

''' <summary>
''' One extra field: the flat row values plus five typed settings objects, of which only the one
''' matching Type is used by Content, Tag, Title and GetValue.
''' </summary>
Public Class ExtraFieldInfo
    ''' <summary>
    ''' All five typed objects are created up front so the Content setter can call GetType on them
    ''' and the readers below never meet Nothing after plain construction.
    ''' </summary>
    Public Sub New()
        _myData = New MyDataType
        _myExpression = New MyExpressionType
        _mySelector = New MySelectorType
        _myTextBox = New MyTextBoxType
        _myHTML = New MyHTMLType
    End Sub

    Public Sub New(ByVal itemID As Integer, ByVal moduleID As Integer, ByVal content As String, ByVal type As String, ByVal viewOrder As Integer)
        ' Runs the parameterless constructor first for the typed objects, then assigns Type ahead
        ' of Content so the XML lands in the matching object.
        Me.New()
        Me.ItemID = itemID
        Me.ModuleID = moduleID
        Me.Type = type
        Me.Content = content
        Me.ViewOrder = viewOrder
    End Sub

    #Region " Private Members "

    Private _itemID As Integer
    Private _moduleID As Integer
    Private _content As String
    Private _type As String
    Private _viewOrder As Integer
    Private _myData As MyDataType
    Private _myExpression As MyExpressionType
    Private _mySelector As MySelectorType
    Private _myTextBox As MyTextBoxType
    Private _myHTML As MyHTMLType

#End Region

#Region " Public Members "

    Public Property ItemID() As Integer
        Get
            Return _itemID
        End Get
        Set(ByVal Value As Integer)
            _itemID = Value
        End Set
    End Property

    Public Property ModuleID() As Integer
        Get
            Return _moduleID
        End Get
        Set(ByVal Value As Integer)
            _moduleID = Value
        End Set
    End Property

    ''' <summary>
    ''' Serializes any object to an XML string using its runtime type; the Content getter repeats
    ''' the same steps inline for each case.
    ''' </summary>
    Private Function GetContent(ByVal obj As Object) As String
        Dim ser As New XmlSerializer(obj.GetType)
        Dim builder As New StringBuilder
        Dim writer As New System.IO.StringWriter(builder)
        ser.Serialize(writer, obj)
        Return builder.ToString
    End Function

    Public Property Content() As String
        Get
            Try

                ' Each read rebuilds _content from the current typed object, so text set through
                ' Content comes back re-serialized rather than verbatim; for an unmatched Type the
                ' stored string is returned unchanged.
                Select Case Me.Type
                    Case "Integer", "Decimal"
                        ' Only this branch checks for Nothing; when MyData is Nothing the last
                        ' stored string is returned.
                        If _myData IsNot Nothing Then
                            Dim ser As New XmlSerializer(_myData.GetType)
                            Dim builder As New StringBuilder
                            Dim writer As New System.IO.StringWriter(builder)
                            ser.Serialize(writer, _myData)
                            _content = builder.ToString
                        End If
                    Case "Expression"

                        Dim ser As New XmlSerializer(_myExpression.GetType)
                        Dim builder As New StringBuilder
                        Dim writer As New System.IO.StringWriter(builder)
                        ser.Serialize(writer, _myExpression)
                        _content = builder.ToString


                    Case "DropDownList"

                        Dim ser As New XmlSerializer(_mySelector.GetType)
                        Dim builder As New StringBuilder
                        Dim writer As New System.IO.StringWriter(builder)
                        ser.Serialize(writer, _mySelector)
                        _content = builder.ToString
                    Case "TextBox"

                        Dim ser As New XmlSerializer(_myTextBox.GetType)
                        Dim builder As New StringBuilder
                        Dim writer As New System.IO.StringWriter(builder)
                        ser.Serialize(writer, _myTextBox)
                        _content = builder.ToString
                    Case "HTML"

                        Dim ser As New XmlSerializer(_myHTML.GetType)
                        Dim builder As New StringBuilder
                        Dim writer As New System.IO.StringWriter(builder)
                        ser.Serialize(writer, _myHTML)
                        _content = builder.ToString
                End Select

            Catch ex As Exception

            End Try
            Return _content
        End Get
        Set(ByVal Value As String)
            _content = Value
            ' An empty or Nothing value (VB compares Nothing equal to "") is stored but not
            ' parsed, so the typed objects keep their prior state.
            If _content <> "" Then
                Try

                    ' Example: with Type "TextBox", the XML replaces _myTextBox; with Type still
                    ' Nothing no case matches and only the string is kept, until Type is set and
                    ' the next read replaces it with the serialized default object.
                    Select Case Me.Type
                        Case "Integer", "Decimal"

                            Dim reader As New StringReader(_content)
                            ' The serializer is built from the existing object's runtime type, so
                            ' that object must not be Nothing when Content is set.
                            Dim ser As New XmlSerializer(_myData.GetType)
                            _myData = CType(ser.Deserialize(reader), MyDataType)

                        Case "Expression"

                            Dim reader As New StringReader(_content)
                            Dim ser As New XmlSerializer(_myExpression.GetType)
                            _myExpression = CType(ser.Deserialize(reader), MyExpressionType)

                        Case "DropDownList"


                            Dim reader As New StringReader(_content)
                            Dim ser As New XmlSerializer(_mySelector.GetType)
                            _mySelector = CType(ser.Deserialize(reader), MySelectorType)

                        Case "TextBox"

                            Dim reader As New StringReader(_content)
                            Dim ser As New XmlSerializer(_myTextBox.GetType)
                            _myTextBox = CType(ser.Deserialize(reader), MyTextBoxType)

                        Case "HTML"

                            Dim reader As New StringReader(_content)
                            Dim ser As New XmlSerializer(_myHTML.GetType)
                            _myHTML = CType(ser.Deserialize(reader), MyHTMLType)
                    End Select
                Catch ex As Exception

                End Try

            End If
        End Set
    End Property
    Public Property Type() As String
        Get
            Return _type
        End Get
        Set(ByVal Value As String)
            _type = Value
        End Set
    End Property
    Public Property ViewOrder() As Integer
        Get
            Return _viewOrder
        End Get
        Set(ByVal Value As Integer)
            _viewOrder = Value
        End Set
    End Property

    Public Property MyData() As MyDataType
        Get
            Return _myData
        End Get
        Set(ByVal Value As MyDataType)
            _myData = Value
        End Set
    End Property

    Public Property MyExpression() As MyExpressionType
        Get
            Return _myExpression
        End Get
        Set(ByVal Value As MyExpressionType)
            _myExpression = Value
        End Set
    End Property

    Public Property MySelector() As MySelectorType
        Get
            Return _mySelector
        End Get
        Set(ByVal Value As MySelectorType)
            _mySelector = Value
        End Set
    End Property

    Public Property MyTextBox() As MyTextBoxType
        Get
            Return _myTextBox
        End Get
        Set(ByVal Value As MyTextBoxType)
            _myTextBox = Value
        End Set
    End Property

    Public Property MyHTML() As MyHTMLType
        Get
            Return _myHTML
        End Get
        Set(ByVal Value As MyHTMLType)
            _myHTML = Value
        End Set
    End Property

    ''' <summary>
    ''' Integer and Decimal share MyData; any other Type yields an empty string.
    ''' </summary>
    Public ReadOnly Property Tag() As String
        Get
            Dim Result As String = ""
            Select Case Me.Type
                Case "Integer"
                    Result = MyData.Tag
                Case "Decimal"
                    Result = MyData.Tag
                Case "Expression"
                    Result = MyExpression.Tag
                Case "DropDownList"
                    Result = MySelector.Tag
                Case "TextBox"
                    Result = MyTextBox.Tag
                Case "HTML"
                    Result = MyHTML.Tag
            End Select
            Return Result
        End Get
    End Property
    ''' <summary>
    ''' Same dispatch as Tag, reading Title from the chosen object.
    ''' </summary>
    Public ReadOnly Property Title() As String
        Get
            Dim Result As String = ""
            Select Case Me.Type
                Case "Integer"
                    Result = MyData.Title
                Case "Decimal"
                    Result = MyData.Title
                Case "Expression"
                    Result = MyExpression.Title
                Case "DropDownList"
                    Result = MySelector.Title
                Case "TextBox"
                    Result = MyTextBox.Title
                Case "HTML"
                    Result = MyHTML.Title
            End Select
            Return Result
        End Get
    End Property
    ''' <summary>
    ''' Returns the entered value, falling back to DefaultValue when it is empty or Nothing; for
    ''' example Val "" with DefaultValue "5" gives "5". Expression has no fallback and returns
    ''' Result as stored.
    ''' </summary>
    Public Function GetValue() As String
        Dim Result As String = ""
        Select Case Me.Type
            Case "Integer"
                If MyData.Val <> "" Then
                    Result = MyData.Val
                Else
                    Result = MyData.DefaultValue
                End If
            Case "Decimal"
                If MyData.Val <> "" Then
                    Result = MyData.Val
                Else
                    Result = MyData.DefaultValue
                End If
            Case "Expression"
                Result = MyExpression.Result
            Case "DropDownList"
                If MySelector.SelectedValue <> "" Then
                    Result = MySelector.SelectedValue
                Else
                    Result = MySelector.DefaultValue
                End If
            Case "TextBox"
                If MyTextBox.Text <> "" Then
                    Result = MyTextBox.Text
                Else
                    Result = MyTextBox.DefaultValue
                End If
            Case "HTML"
                If MyHTML.Text <> "" Then
                    Result = MyHTML.Text
                Else
                    Result = MyHTML.DefaultValue
                End If
        End Select
        Return Result
    End Function

#End Region


End Class

#End Region

#Region "datatype"
''' <summary>
''' Settings shared by every typed object; as public fields they are what XmlSerializer writes into
''' Content. DefaultValue starts as "" so GetValue's fallback yields an empty string unless the XML
''' supplies one.
''' </summary>
Public Class AbstractDataType
    Public Tag As String
    Public Title As String
    Public HelpText As String
    Public DefaultValue As String = ""
    Public Val As String
    Public IsRequire As Boolean

End Class


''' <summary>
''' Settings for Integer and Decimal fields, with the bounds kept as strings.
''' </summary>
Public Class MyDataType
    Inherits AbstractDataType
    Public MaxValue As String
    Public MinValue As String
    Public IsInteger As Boolean
    ''' <summary>
    ''' XmlSerializer needs a public parameterless constructor on each typed class it deserializes.
    ''' </summary>
    Public Sub New()
    End Sub
End Class

''' <summary>
''' Settings for Expression fields; GetValue returns Result directly, with no DefaultValue fallback.
''' </summary>
Public Class MyExpressionType
    Inherits AbstractDataType
    Public Expression As String
    Public Result As String
    Public CalculateOrder As Integer
    Public OutPutFormat As String


    Public Sub New()
    End Sub
End Class

''' <summary>
''' Settings for DropDownList fields; GetValue returns SelectedValue, or DefaultValue when it is
''' empty.
''' </summary>
Public Class MySelectorType
    Inherits AbstractDataType
    Public Items As String
    Public SelectedValue As String

    Public Sub New()

    End Sub
End Class

''' <summary>
''' Settings for TextBox fields; GetValue returns Text, or DefaultValue when it is empty.
''' </summary>
Public Class MyTextBoxType

    Inherits AbstractDataType
    Public Width As Integer
    Public Text As String
    Public height As Integer
    Public IsMultiLine As Boolean


    Public Sub New()

    End Sub
End Class

''' <summary>
''' Settings for HTML fields, read the same way as TextBox through Text and DefaultValue.
''' </summary>
Public Class MyHTMLType
    Inherits AbstractDataType
    Public Width As Integer
    Public Text As String
    Public height As Integer

    Public Sub New()

    End Sub
End Class
#End Region
