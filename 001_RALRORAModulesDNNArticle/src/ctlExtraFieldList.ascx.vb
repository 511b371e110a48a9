Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' The article's extra fields in the editor: one value control per field the module defines
''' (IntegerValue for Integer and Decimal, DropDownListValue, TextBoxValue, HTMLValue), filled from
''' the article's ExtraFields on the first request. ExtraValue gives the fields with their values as
''' the XML of a List(Of ExtraFieldInfo), the form DNNArticleInfo.GetExtraValue and the token
''' processors read.
''' </summary>
Partial Public Class ctlExtraFieldList
    Inherits EditConotrolBase

    Private fields As List(Of ExtraFieldInfo)

    ''' <summary>
    ''' Rebuilds the value controls on every request, postbacks included, because controls added in
    ''' code must exist again for their posted values to be read. Stored values are looked up only
    ''' on the first request, where they become the controls' starting values.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' Without a parent module there is no ModuleID to load fields for, so no controls are
        ' added and ExtraValue finds none to read.
        If _ParentModule Is Nothing Then Exit Sub
        fields = New ExtraFieldController().GetByModules(ModuleID)
        Dim stored As List(Of ExtraFieldInfo) = Nothing
        ' A Null ItemID means a new article, which has no stored values; on postbacks the controls
        ' hold what was posted, so stored values are not read again.
        If Not Page.IsPostBack AndAlso Not DotNetNuke.Common.Utilities.Null.IsNull(ItemID) Then
            Dim article As DNNArticleInfo = New DNNArticleController().GetDNNArticle(ModuleID, ItemID)
            If article IsNot Nothing AndAlso article.ExtraFields <> "" Then
                Try
                    ' Stored XML that fails to deserialize is treated like no stored values, so
                    ' each control falls back to its field's default instead of breaking the
                    ' editor.
                    stored = CType(New XmlSerializer(GetType(List(Of ExtraFieldInfo))).Deserialize(New StringReader(article.ExtraFields)), List(Of ExtraFieldInfo))
                Catch ex As Exception
                    stored = Nothing
                End Try
            End If
        End If
        For Each field As ExtraFieldInfo In fields
            Dim value As String = Nothing
            If stored IsNot Nothing Then
                For Each s As ExtraFieldInfo In stored
                    ' Stored values are matched to the current fields by ItemID: a stored entry
                    ' with no matching field is ignored, a field with no entry gets its default,
                    ' and if two entries share an ItemID the later one wins.
                    If s.ItemID = field.ItemID Then value = s.GetValue()
                Next
            End If
            AddValueControl(field, value)
        Next
    End Sub

    Private Sub AddValueControl(ByVal field As ExtraFieldInfo, ByVal value As String)
        ' The control is picked by the Type string; a Type matching none of the four cases adds no
        ' control, so ExtraValue leaves that field's value as loaded.
        Select Case field.Type
            Case "Integer", "Decimal"
                Dim c As IntegerValue = CType(LoadControl(TemplateSourceDirectory & "/IntegerValue.ascx"), IntegerValue)
                ' ExtraValue finds the control again with FindControl by this ID, "ef" plus the
                ' field's ItemID.
                c.ID = "ef" & field.ItemID.ToString
                plFields.Controls.Add(c)
                c.Title = field.MyData.Title
                c.HelpText = field.MyData.HelpText
                c.IsRequire = field.MyData.IsRequire
                ' Integer and Decimal share one control, and IsInteger tells it which kind of
                ' number it holds.
                c.IsInteger = (field.Type = "Integer")
                c.MinValue = field.MyData.MinValue
                c.MaxValue = field.MyData.MaxValue
                ' If(value, default) keeps a stored value whenever one was found, even an empty
                ' string, and uses the default only when none was. It is set on the first request
                ' alone so that posted input is not overwritten.
                If Not Page.IsPostBack Then c.DefaultValue = If(value, field.MyData.DefaultValue)
            Case "DropDownList"
                Dim c As DropDownListValue = CType(LoadControl(TemplateSourceDirectory & "/DropDownListValue.ascx"), DropDownListValue)
                c.ID = "ef" & field.ItemID.ToString
                plFields.Controls.Add(c)
                c.Title = field.MySelector.Title
                c.HelpText = field.MySelector.HelpText
                If Not Page.IsPostBack Then
                    c.Values = field.MySelector.Items
                    c.SelectedValue = If(value, field.MySelector.DefaultValue)
                End If
            Case "TextBox"
                Dim c As TextBoxValue = CType(LoadControl(TemplateSourceDirectory & "/TextBoxValue.ascx"), TextBoxValue)
                c.ID = "ef" & field.ItemID.ToString
                plFields.Controls.Add(c)
                c.Title = field.MyTextBox.Title
                c.HelpText = field.MyTextBox.HelpText
                c.IsRequire = field.MyTextBox.IsRequire
                ' A width of zero or less leaves the control's own width.
                If field.MyTextBox.Width > 0 Then c.TextBoxWidth = field.MyTextBox.Width
                ' Height is passed together with IsMultiLine in one call, whereas the HTML case
                ' sets a height only when it is positive.
                c.SetTextBoxHeight(field.MyTextBox.height, field.MyTextBox.IsMultiLine)
                If Not Page.IsPostBack Then c.InputValue = If(value, field.MyTextBox.DefaultValue)
            Case "HTML"
                Dim c As HTMLValue = CType(LoadControl(TemplateSourceDirectory & "/HTMLValue.ascx"), HTMLValue)
                c.ID = "ef" & field.ItemID.ToString
                plFields.Controls.Add(c)
                c.Title = field.MyHTML.Title
                c.HelpText = field.MyHTML.HelpText
                c.IsRequire = field.MyHTML.IsRequire
                If field.MyHTML.Width > 0 Then c.TextBoxWidth = field.MyHTML.Width
                If field.MyHTML.height > 0 Then c.TextBoxHeight = field.MyHTML.height
                If Not Page.IsPostBack Then c.InputValue = If(value, field.MyHTML.DefaultValue)
        End Select
    End Sub

    ''' <summary>The module's fields with the values entered, as XML.</summary>
    Public ReadOnly Property ExtraValue() As String
        Get
            If fields Is Nothing Then fields = New ExtraFieldController().GetByModules(ModuleID)
            For Each field As ExtraFieldInfo In fields
                Dim ctl As Control = plFields.FindControl("ef" & field.ItemID.ToString)
                ' Each control writes into the same part of its field (MyData, MySelector,
                ' MyTextBox or MyHTML) that AddValueControl read its settings from.
                If TypeOf ctl Is IntegerValue Then field.MyData.Val = CType(ctl, IntegerValue).InputValue
                If TypeOf ctl Is DropDownListValue Then field.MySelector.SelectedValue = CType(ctl, DropDownListValue).SelectedValue
                If TypeOf ctl Is TextBoxValue Then field.MyTextBox.Text = CType(ctl, TextBoxValue).InputValue
                If TypeOf ctl Is HTMLValue Then field.MyHTML.Text = CType(ctl, HTMLValue).InputValue
            Next
            Dim writer As New StringWriter()
            Dim serializer As New XmlSerializer(GetType(List(Of ExtraFieldInfo)))
            ' The whole list is serialized, definitions included, giving the same List(Of
            ' ExtraFieldInfo) XML that Page_Load deserializes and matches by ItemID.
            serializer.Serialize(writer, fields)
            Return writer.ToString
        End Get
    End Property
End Class
