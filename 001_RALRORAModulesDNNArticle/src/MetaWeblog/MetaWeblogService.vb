' Shared, stateless helpers for MetaWeblog support build URLs relative to the application root and
' fetch localized text from the module's shared resource file, falling back to a caller-supplied
' default.
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Framework
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization

Namespace MetaWeblog
Public Class MetaWeblogService
    Public Shared Function IsNullOrEmpty(ByVal value As String) As Boolean
        If value Is Nothing OrElse value = String.Empty Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' providerKey is not used. A root application path of "/" is cleared so the result does not
    ''' start with "//": TabId 5 gives "/DesktopModules/dnnarticle/postredirect.aspx?tab=5", while
    ''' "/site" gives "/site/DesktopModules/...?tab=5".
    ''' </summary>
    Public Shared Function GetRedirectUrl(ByVal providerKey As String, ByVal TabId As Integer) As String
        Dim appPath As String = HttpContext.Current.Request.ApplicationPath
        If appPath = "/" Then appPath = String.Empty

        Return appPath & "/DesktopModules/dnnarticle/postredirect.aspx?tab=" & TabId.ToString
    End Function

    Public Shared ReadOnly Property ManifestFilePath() As String
        Get
            Return "/DesktopModules/DNNArticle/manifests/wlwdnnarticle_new.xml"
        End Get
    End Property

    ''' <summary>
    ''' An empty lookup result is replaced by defaultvalue.
    ''' </summary>
    Public Shared Function GetString(ByVal key As String, ByVal defaultvalue As String) As String
        Dim res As String = Localization.GetString(key, pubModule.GetSharedResourceFile)
        If res = "" Then
            res = defaultvalue
        End If
        Return res
    End Function
End Class
End Namespace
