' Reads and edits the site's web.config to register or remove the AjaxPro handler factory, and
' reads the request timeout. Every member loads the file fresh into an XmlDocument, and Enable and
' Disable write it back with Save. ASP.NET restarts the application when web.config changes. The
' AjaxPro assembly name is worked out once, from the bin folder, and cached in a shared field that
' the add, remove and lookup paths all use.
Imports System.Web
Imports System.Xml

Public Class WebDotConfigController

    ''' <summary>
    ''' Cached for the application domain and never reset, so adding or removing the DLL later is
    ''' not noticed until the application restarts.
    ''' </summary>
    Private Shared _ajaxproAssemblyName As String


    Private Shared ReadOnly Property AjaxproAssemblyName(ByVal context As HttpContext) As String
        Get
            ' In VB, comparing Nothing with "" gives True, so the first access probes the bin
            ' folder.
            If _ajaxproAssemblyName = "" Then
                If System.IO.File.Exists(context.Server.MapPath("~/bin/Ajaxpro.2.dll")) Then
                    _ajaxproAssemblyName = "AjaxPro.2"
                Else
                    _ajaxproAssemblyName = "AjaxPro"
                End If
            End If


            Return _ajaxproAssemblyName
        End Get
    End Property

    ''' <summary>
    ''' Nothing checks whether an entry already exists, so each call appends another add element.
    ''' Callers can consult IsAjaxDotNetEnabled first.
    ''' </summary>
    Public Shared Sub EnableAjaxDotNet(ByVal context As HttpContext)

        Dim strWebDotConfig As String = context.Server.MapPath("~/web.config")

        Dim objDoc As New XmlDocument
        objDoc.Load(strWebDotConfig)

        Dim objXMLHandlersAjaxNode As XmlNode
        Dim objXMLElement As XmlElement

        Dim objXMLHandlersNode As XmlNode
        ' The system.web/httpHandlers element is created when it is missing.
        objXMLHandlersNode = objDoc.DocumentElement.SelectSingleNode("//system.web/httpHandlers")
        If objXMLHandlersNode Is Nothing Then
            Dim objSystemWebNode As XmlNode = objDoc.DocumentElement.SelectSingleNode("//system.web")
            If objSystemWebNode Is Nothing Then
                objSystemWebNode = objDoc.DocumentElement.AppendChild(objDoc.CreateElement("system.web"))
            End If
            objXMLHandlersNode = objSystemWebNode.AppendChild(objDoc.CreateElement("httpHandlers"))
        End If

        objXMLElement = objDoc.CreateElement("add")
        objXMLElement.SetAttribute("verb", "POST,GET")
        objXMLElement.SetAttribute("path", "ajaxpro/*.ashx")
        objXMLElement.SetAttribute("type", "AjaxPro.AjaxHandlerFactory, " + AjaxproAssemblyName(context) + "")

        objXMLHandlersNode.AppendChild(objXMLElement)

        ' The IIS integrated-mode handlers section gets an entry only if it already exists; unlike
        ' httpHandlers, it is never created.
        objXMLHandlersAjaxNode = objDoc.DocumentElement.SelectSingleNode("//system.webServer/handlers")

        If Not objXMLHandlersAjaxNode Is Nothing Then

            Dim objXMLElement2 As XmlElement
            objXMLElement2 = objDoc.CreateElement("add")
            objXMLElement2.SetAttribute("name", "Ajaxpro")
            objXMLElement2.SetAttribute("verb", "POST,GET")
            objXMLElement2.SetAttribute("path", "ajaxpro/*.ashx")
            objXMLElement2.SetAttribute("type", "AjaxPro.AjaxHandlerFactory, " + AjaxproAssemblyName(context) + "")
            objXMLElement2.SetAttribute("resourceType", "Unspecified")
            objXMLElement2.SetAttribute("preCondition", "integratedMode")

            objXMLHandlersAjaxNode.AppendChild(objXMLElement2)

        End If

        objDoc.Save(strWebDotConfig)
    End Sub

    Public Shared Sub DisableAjaxDotNet(ByVal context As HttpContext)

        Dim strWebDotConfig As String = context.Server.MapPath("~/web.config")

        Dim objDoc As New XmlDocument
        objDoc.Load(strWebDotConfig)

        Dim objXMLNode As XmlNode
        ' Matches on the exact type string built from the cached assembly name. Entries written
        ' under the other assembly name are not found, and only the first match in each section is
        ' removed.
        objXMLNode = objDoc.DocumentElement.SelectSingleNode("//system.web/httpHandlers/add[@type='AjaxPro.AjaxHandlerFactory, " + AjaxproAssemblyName(context) + "'][@path='ajaxpro/*.ashx']")
        If Not objXMLNode Is Nothing Then
            objXMLNode.ParentNode.RemoveChild(objXMLNode)
        End If

        objXMLNode = objDoc.DocumentElement.SelectSingleNode("//system.webServer/handlers/add[@type='AjaxPro.AjaxHandlerFactory, " + AjaxproAssemblyName(context) + "'][@path='ajaxpro/*.ashx']")
        If Not objXMLNode Is Nothing Then
            objXMLNode.ParentNode.RemoveChild(objXMLNode)
        End If

        objDoc.Save(strWebDotConfig)
    End Sub

    ''' <summary>
    ''' Checks only the system.web/httpHandlers entry; the system.webServer entry does not affect
    ''' the result.
    ''' </summary>
    Public Shared ReadOnly Property IsAjaxDotNetEnabled(ByVal context As HttpContext) As Boolean
        Get
            Dim strWebDotConfig As String = context.Server.MapPath("~/web.config")

            Dim objDoc As New XmlDocument
            objDoc.Load(strWebDotConfig)

            Dim objXMLNode As XmlNode
            objXMLNode = objDoc.DocumentElement.SelectSingleNode("//system.web/httpHandlers/add[@type='AjaxPro.AjaxHandlerFactory, " + AjaxproAssemblyName(context) + "'][@path='ajaxpro/*.ashx']")
            If Not objXMLNode Is Nothing Then
                Return True
            Else : Return False
            End If

        End Get
    End Property

    ''' <summary>
    ''' Returns executionTimeout from httpRuntime as a Double; for example, "110" gives 110.0. It
    ''' returns 60.0 when the element is missing, or when the attribute is missing or cannot be
    ''' parsed, because GetAttribute returns "" and Double.Parse then throws.
    ''' </summary>
    Public Shared ReadOnly Property ExecutionTimeout(ByVal context As HttpContext) As Double
        Get
            Dim strWebDotConfig As String = context.Server.MapPath("~/web.config")

            Dim objDoc As New XmlDocument
            objDoc.Load(strWebDotConfig)

            Dim objXMLElement As XmlElement
            objXMLElement = objDoc.DocumentElement.SelectSingleNode("//system.web/httpRuntime")

            If Not objXMLElement Is Nothing Then
                Try
                    Return Double.Parse(objXMLElement.GetAttribute("executionTimeout"))
                Catch ex As Exception
                    Return 60.0
                End Try
            Else
                Return 60.0
            End If

        End Get
    End Property

End Class
