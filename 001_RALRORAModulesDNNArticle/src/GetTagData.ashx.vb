' Returns JSON autocomplete suggestions for tag input. It splits off the tags already typed before
' the last separator, looks up the module's stored tags that match the last fragment, and drops
' suggestions that already appear in the earlier text. Each suggestion carries the tag's item id
' as value and its text as display.
Imports System.Web
Imports System.Web.Services
Imports Newtonsoft.Json

Public Class GetTagData
    Implements System.Web.IHttpHandler

    Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim str As String = context.Request("value")
        Dim st As String = context.Request("st")
        Dim intModuleID As Integer = context.Request("moduleid")
        Dim NowValue As String = ""
        '如果有设置分隔符,则需要判断现有文本中是否有分隔符
        If st IsNot Nothing And st <> "" Then
            ' Example with st "," and value "news,spo": startpos is 4, so NowValue becomes "news"
            ' and str becomes "spo". A separator at position 0 is not treated as one.
            Dim startpos As Integer = str.LastIndexOf(st)
            If startpos > 0 Then
                '说明有设置过了
                NowValue = str.Substring(0, startpos)
                str = str.Substring(startpos + 1, str.Length - startpos - 1)
            End If
        End If
        ' When st is Nothing or empty, the separator array is empty and String.Split splits on
        ' white space, so strFinal is the last word.
        Dim strs() As String = str.Split(If(st, "").ToCharArray)
        Dim strFinal As String = strs(strs.Length - 1)
        Dim objController As New TagController
        Dim models As List(Of TagInfo) = objController.GetTagByString(intModuleID, strFinal)

        Dim result As New ArrayList
        For Each m As TagInfo In models
            result.Add(New Autocomplete(m.Itemid.ToString, m.Tag))
        Next
        Dim auto As New ArrayList
        For Each i As Autocomplete In result
            ' Matching is case-insensitive against the whole remaining str after trimming. A tag
            ' is skipped when its text occurs anywhere inside NowValue.
            If i.display.ToLower.Contains(str.ToLower.Trim) AndAlso NowValue.Contains(i.display) = False Then
                auto.Add(i)
            End If
        Next

        Dim strJson As String = JavaScriptConvert.SerializeObject(auto)
        context.Response.Write(strJson)


    End Sub

    ReadOnly Property IsReusable() As Boolean Implements System.Web.IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property
    Public Class Autocomplete
        Public Property value() As String
        Public Property display() As String

        Public Sub New(ByVal ids As String, ByVal disname As String)
            value = ids
            display = disname
        End Sub

    End Class
End Class
