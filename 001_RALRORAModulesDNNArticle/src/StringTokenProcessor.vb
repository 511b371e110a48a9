Imports System.IO
Imports System.Xml
Imports DotNetNuke.Framework

''' <summary>
''' A single lazily created instance reads the enabled provider type names once and then runs every
''' template through them.
''' </summary>
Public Class StringTokenProcessor
    Private providers As List(Of String)
    Private Shared sharedins As StringTokenProcessor = Nothing
    ''' <summary>
    ''' Reads the provider manifest under the module folder. A missing file yields an empty list, so
    ''' Process then returns the template unchanged.
    ''' </summary>
    Private Function GetProviders() As List(Of String)
        Dim temp As New List(Of String)
        Dim XMLPath As String = System.Web.HttpContext.Current.Server.MapPath("~/desktopmodules/DnnArticle/Components/TokenProcessor/manifests/StringTokenProviders.xml")
        If File.Exists(XMLPath) = True Then
            Dim sr As StreamReader = File.OpenText(XMLPath)
            Dim str As String = sr.ReadToEnd()
            sr.Close()
            Dim xmlDoc As New XmlDocument()
            xmlDoc.LoadXml(str)
            Dim element As XmlNode = DotNetNuke.Common.Globals.GetContent(xmlDoc.InnerXml, "providers")

            For Each provider As XmlNode In element.SelectNodes("provider")
                ' Enable must parse as a Boolean ("true" or "false") or the exception leaves
                ' GetProviders and the constructor. Only enabled names are kept, in manifest
                ' order.
                Dim ProviderStatus As Boolean = Boolean.Parse(provider.SelectSingleNode("Enable").InnerText)
                Dim ProviderName As String = provider.SelectSingleNode("Name").InnerText
                If ProviderStatus Then
                    temp.Add(ProviderName)
                End If
            Next
        End If
        Return temp
    End Function

    Private Sub New()
        providers = GetProviders()
    End Sub
    Public Shared Function Instance() As StringTokenProcessor
        If sharedins Is Nothing Then
            sharedins = New StringTokenProcessor()
        End If
        Return sharedins
    End Function
    Public Function Process(obj As DNNArticleInfo, Template As String, HomeDirectory As String) As String
        Dim result As String = Template
        ' Providers are chained, so each one receives the previous one's output. A provider that
        ' cannot be created or that throws is logged and skipped, and the text stays as the prior
        ' provider left it.
        For Each provider As String In providers
            Try
                ' The configured name serves as both the type name and the cache key.
                Dim myProvider As IStringToken = CType(Reflection.CreateObject(provider, provider, True), IStringToken)
                result = myProvider.ProcessToken(obj, result, HomeDirectory)
            Catch ex As Exception
                DotNetNuke.Services.Exceptions.Exceptions.LogException(ex)
            End Try

        Next
        Return result
    End Function

End Class
