#Region " Namespaces "

Imports RenteRen.Core
Imports System.Web
Imports System.IO

#End Region

''' <summary>
''' Base for standalone .aspx pages. The module id comes from the query string rather than from
''' a module context.
''' </summary>
Public Class AspxPageBase
    Inherits DotNetNuke.Framework.PageBase

#Region "Private Member Variables"

    ''' <summary>
    ''' Filled on the first read of CurrentPortalSettings and then reused for the rest of this page
    ''' instance.
    ''' </summary>
    Private objPortalSettings As DotNetNuke.Entities.Portals.PortalSettings

#End Region

#Region "Other Properties"

    Public ReadOnly Property ModuleId() As Integer
        Get
            ' Parsed from the query string on every read, with nothing cached.
            Return CType(Utility.SafeToInt(Me.Request.QueryString("ModuleId")), Integer)
        End Get
    End Property

#End Region

#Region "Other Methods"

    Public ReadOnly Property CurrentPortalSettings() As DotNetNuke.Entities.Portals.PortalSettings
        Get
            If objPortalSettings Is Nothing Then
                objPortalSettings = DotNetNuke.Entities.Portals.PortalController.GetCurrentPortalSettings
            End If

            Return objPortalSettings
        End Get
    End Property

#End Region

#Region "Event Handlers"

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' customized: multilanguage
        If Me.LocalResourceFile.ToLower.EndsWith(".aspx.resx") Then
            Dim lang As String = Me.PageCulture.Name()
            ' The culture name goes in before the trailing ".resx", so "Gallery.aspx.resx" with
            ' culture "de-DE" becomes "Gallery.aspx.de-DE.resx".
            Dim ChangeTo As String = Me.LocalResourceFile.Substring(0, Me.LocalResourceFile.Length - 5) & "." & lang & Me.LocalResourceFile.Substring(Me.LocalResourceFile.Length - 5)
            ' If no file exists for that culture, the neutral resource file stays in use.
            If File.Exists(Me.Server.MapPath(ChangeTo)) Then
                Me.LocalResourceFile = ChangeTo
            End If
        End If

    End Sub

#End Region

#Region "Public Methods"

    Public Function EnsureUrlPrefix(ByVal url As String) As String

        ' URLs that are already absolute pass through unchanged, matched without regard to case.
        If url.ToLower.StartsWith("http://") Or url.ToLower.StartsWith("https://") Then
            Return url
        End If

        Dim returlInfo As String = If(Me.Request.IsSecureConnection, "https://", "http://") + Me.Request.ServerVariables("SERVER_NAME")
        If Me.Request.ServerVariables("SERVER_PORT") <> If(Me.Request.IsSecureConnection, "443", "80") Then
            returlInfo &= ":" & Me.Request.ServerVariables("SERVER_PORT")
        End If

        ' The relative url is appended as is, so it needs its own leading slash.
        Return returlInfo & url

    End Function

#End Region

End Class
