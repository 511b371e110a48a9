' Reads and writes DotNetNuke host settings, either under a plain key or under a per-portal key
' made by adding an underscore and the portal id to the key. The getters read the shared
' Globals.HostSettings table, and the setters write through the DotNetNuke host settings
' controller.
Imports System.Security.Cryptography
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services.FileSystem
Imports DotNetNuke.Services.EventQueue
Imports DotNetNuke.Services.Log.EventLog
Imports DotNetNuke.Services.Localization

Public Class HostSettingsController
	Public Shared Function GetHostSettings(ByVal portalId As Integer, ByVal strKey As String) As String
		' The per-portal key is built as key, underscore, portal id, so a key of Price with
		' portalId 3 looks up Price_3. SetHostSettings builds the key the same way.
		If DotNetNuke.Common.Globals.HostSettings.Contains(strKey & "_" & portalId.ToString) Then
			Return DotNetNuke.Common.Globals.HostSettings.Item(strKey & "_" & portalId.ToString)
		Else
			' A missing key returns an empty string rather than Nothing, so callers cannot tell an
			' absent setting from one stored as empty.
			Return ""
		End If
	End Function

	Public Shared Sub SetHostSettings(ByVal portalId As Integer, ByVal strKey As String, ByVal strValue As String)
		Dim objHostSettingsController As New DotNetNuke.Entities.Host.HostSettingsController
		' Writes under the same key_portalId form that the two-argument getter reads.
		objHostSettingsController.UpdateHostSetting(strKey & "_" & portalId.ToString, strValue)
	End Sub

	''' <summary>
	''' These overloads use the key with no portal suffix. The same missing-key rule applies.
	''' </summary>
	Public Shared Function GetHostSettings(ByVal strKey As String) As String
		If DotNetNuke.Common.Globals.HostSettings.Contains(strKey) Then
			Return DotNetNuke.Common.Globals.HostSettings.Item(strKey)
		Else
			Return ""
		End If
	End Function

	Public Shared Sub SetHostSettings(ByVal strKey As String, ByVal strValue As String)
		Dim objHostSettingsController As New DotNetNuke.Entities.Host.HostSettingsController
		objHostSettingsController.UpdateHostSetting(strKey, strValue)
	End Sub
End Class
