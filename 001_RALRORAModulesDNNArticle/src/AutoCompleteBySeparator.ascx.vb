' Renders a text box and attaches a client-side autocomplete plugin that splits the typed input by
' a separator. A host calls InitJS, which adds the stylesheet link and the plugin script, loads
' the bundled jQuery only when the site's DotNetNuke major version is below 5, and then sets
' JSLoaded. On later loads, Page_Load sees that flag and registers a document-ready script that
' binds the plugin to the text box, using AjaxUrl, PostKey, splitTotal and MaxInputLength. Those
' settings live in ViewState and survive postbacks, while ModulePath and TextBoxCssClass are plain
' fields that must be set again on each request.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports DotNetNuke
Imports DotNetNuke.Common.Utilities

Partial Class AutoCompleteBySeparator
    Inherits Framework.UserControlBase

    ''' <summary>
    ''' Default limit passed to the plugin; the setter only replaces it with a positive value.
    ''' </summary>
    Private DimMaxInputLength As Integer = 30
    Private DimTextBoxCssClass As String '文本框的CssClass
    ''' <summary>
    ''' Used as a URL prefix with "javascript/…" and "css/…" appended directly, so it must end with
    ''' a path separator.
    ''' </summary>
    Private DimModulePath As String = Null.NullString '模块的目录


    Public Property AjaxUrl() As String
        Get
            '返回asmx服务路径
            If Not Null.IsNull(ViewState("ashxName")) Then
                Return CType(ViewState("ashxName"), String)
            Else
                Return "ajax.ashx"
                '默认访问路径
            End If
        End Get
        Set(ByVal Value As String)
            ViewState("ashxName") = Value
        End Set
    End Property

    Public Property PostKey() As String
        Get
            '返回获取的key value 还从服务器获取就是一个变量值 search=a 默认就是serch 返回禄a
            If Not Null.IsNull(ViewState("postVar")) Then
                Return CType(ViewState("postVar"), String)
            Else
                Return "value" '默认post到服务器value
            End If
        End Get
        Set(ByVal Value As String)
            ViewState("postVar") = Value
        End Set
    End Property

    Public Property splitTotal() As String
        Get
            If Not Null.IsNull(ViewState("SplitTotal")) Then
                Return CType(ViewState("SplitTotal"), String)
            Else
                Return ","
            End If
        End Get
        Set(ByVal Value As String)
            ViewState("SplitTotal") = Value
        End Set
    End Property

    Public Property MaxInputLength() As Integer
        Get
            Return DimMaxInputLength
        End Get
        Set(ByVal Value As Integer)
            ' For example, setting 0, -5 or Null.NullInteger leaves the previous value, such as
            ' 30, in place.
            If Not Value = Null.NullInteger And Value > 0 Then DimMaxInputLength = Value
        End Set
    End Property

    Public Property Width() As Unit
        Get
            Return inputtxt.Width
        End Get
        Set(ByVal Value As Unit)
            inputtxt.Width = Value
        End Set
    End Property

    Public Property Text() As String
        Get
            Return inputtxt.Text
        End Get
        Set(ByVal Value As String)
            inputtxt.Text = Value
        End Set
    End Property

    Public Property TextBoxCssClass() As String
        Get
            Return DimTextBoxCssClass
        End Get
        Set(ByVal Value As String)
            DimTextBoxCssClass = Value
        End Set
    End Property

    Public Property ModulePath() As String
        Get
            Return DimModulePath
        End Get
        Set(ByVal Value As String)
            DimModulePath = Value
        End Set
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Because the flag is kept in ViewState, the ready script is registered again on postbacks
        ' even when InitJS is not called again.
        If JSLoaded = True Then
            AddJavascript()
        End If
    End Sub

#Region "Initialize JS & Style"

    Public Property JSLoaded() As Boolean
        Get
            If ViewState("JSLoaded") IsNot Nothing Then
                Return CType(ViewState("JSLoaded"), Boolean)
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            ViewState("JSLoaded") = value
        End Set
    End Property

    Public Sub InitJS()
        Dim Page As Page = Me.Page

        AddCSS()
        ' Before version 5 jQuery is loaded from the module folder and aliased to j with
        ' noConflict. The key is registered under the Page type, which this check looks up, so
        ' several instances load it only once.
        If Not IsVersion5() AndAlso Not Page.ClientScript.IsClientScriptBlockRegistered("jquery.min.js") Then
            Dim headerLit As New Literal
            headerLit.Text = "<script type=""text/javascript"" src=""" & Me.ModulePath & "javascript/jquery.min.js""></script>"
            Page.Header.Controls.Add(headerLit)
            Page.ClientScript.RegisterClientScriptBlock(GetType(Page), "jquery.min.js", "var j = jQuery.noConflict();", True)
        End If

        If Not Page.ClientScript.IsClientScriptBlockRegistered("AutoCompleteSplit.js") Then
            Dim jsLink As String = "<script type=""text/javascript"" src=""" & Me.ModulePath & "javascript/AutoCompleteSplit.js""></script>"
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "AutoCompleteSplit.js", jsLink)
        End If

        JSLoaded = True
    End Sub

    Private Sub AddCSS()
        Dim StyleLit As New Literal
        StyleLit.Text = "<link rel=""Stylesheet"" type=""text/css"" href=""" & Me.ModulePath & "css/autocomplete.css"" />"
        Me.Page.Header.Controls.Add(StyleLit)
    End Sub

    Private Sub AddJavascript()

        ' Leaves the text box's own CssClass alone when no class was supplied.
        If Not Me.TextBoxCssClass Is Nothing And Not Me.TextBoxCssClass = "" Then
            inputtxt.CssClass = Me.TextBoxCssClass
        End If

        ' With the defaults and a ClientID of "x", this produces j('#x').ACSplit({
        ' ajax:'ajax.ashx', useCache: false, postVar:'value',splittotal:',', maxInputLength:30 })
        ' inside a ready handler.
        Dim script = "j(function(){ j('#" & inputtxt.ClientID & "').ACSplit({ ajax:'" & Me.AjaxUrl & "', useCache: false, postVar:'" & Me.PostKey & "',splittotal:'" & Me.splitTotal & "', maxInputLength:" & Me.MaxInputLength.ToString & " });  });"
        If IsVersion5() Then
            ' On version 5 and later the j alias is never defined here, so each "j(" and "j." is
            ' rewritten to use $.
            script = script.Replace("j(", "$(").Replace("j.", "$.")
        End If
        ' The key includes this control's ClientID, so each instance on a page registers its own
        ' binding.
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Page), "document.ready" & Me.ClientID, script & vbCrLf, True)
    End Sub

    Private Function IsVersion5() As Boolean
        ' Reads the major number of the most recently created version row.
        Dim sql As String = "select top 1 major from {objectQualifier}Version order by CreatedDate desc"
        Dim dr As IDataReader = DotNetNuke.Data.DataProvider.Instance().ExecuteSQL(sql)
        Try
            If dr.Read Then
                Dim major As Integer = CType(dr(0), Integer)
                If major >= 5 Then
                    Return True
                End If
            End If
        Catch
        Finally
            ' Closes the reader on every path, including the early return of True.
            dr.Close()
        End Try
        Return False
    End Function

#End Region

End Class
