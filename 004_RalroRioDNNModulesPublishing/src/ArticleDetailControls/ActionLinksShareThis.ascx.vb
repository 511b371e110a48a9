Imports RalroRio.DNN.Modules.Publishing.DAL
Imports DotNetNuke.Services.Localization
Imports System.Web.UI.WebControls
Namespace ArticleDetailControls
    ''' <summary>
    ''' Share-this action link. It renders the portal's ShareThis script and HTML settings in the
    ''' same way _ActionLinks does.
    ''' </summary>
    Public Class ActionLinksShareThis
        Inherits PFDetailUserControl

        Protected ltlShareThisScript As Literal

        Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)
            LoadData()
        End Sub

        Public Overrides Sub LoadData()
            Dim settingShareThisHTML As InfoGlobalSettings = New ControllerGlobalSettings().GetGlobalSettingByNameDB(PortalId, Common.GlobalSettingsKeys.ShareThisLink.ToString)
            Dim strhareThisHTML As String = ""
            Dim settingShareThisScript As InfoGlobalSettings = New ControllerGlobalSettings().GetGlobalSettingByNameDB(PortalId, Common.GlobalSettingsKeys.ShareThisButton.ToString)
            Dim strhareThisScript As String = ""

            ' A setting that is absent or holds only whitespace is skipped. Otherwise its value is
            ' used untrimmed.
            If Not settingShareThisHTML Is Nothing AndAlso Not String.IsNullOrEmpty(settingShareThisHTML.SettingValue.Trim) Then
                strhareThisHTML = settingShareThisHTML.SettingValue
            End If

            If Not settingShareThisScript Is Nothing AndAlso Not String.IsNullOrEmpty(settingShareThisScript.SettingValue.Trim) Then
                strhareThisScript = settingShareThisScript.SettingValue
            End If

            ' The script is written before the HTML even though it is fetched second. If both are
            ' empty, the literal is left unchanged, and this check runs on every load.
            If ((strhareThisScript.Length > 0) Or (strhareThisHTML.Length > 0)) Then
                ltlShareThisScript.Text = "<div class='linkShareThis'>" & strhareThisScript & strhareThisHTML & "</div>"
            End If

        End Sub

    End Class
End Namespace
