' Base class for the module's web controls, built on DotNetNuke's PortalModuleBase, that bundles
' helpers used by the pages of the gallery. It reads and writes module settings, including long
' values split into numbered chunks. It also localizes list and grid text, builds absolute URLs,
' and registers client scripts, styles and alerts once per key. It resolves photo file paths
' through a one-entry album path cache and fills avatar tokens in templates. The profile provider
' used for avatars is cached per portal in the DotNetNuke data cache, so later calls reuse it.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities.Tabs.TabsController
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Entities.Modules.ModuleController
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.UI.Utilities

Public Class GlbControlBase
	Inherits DotNetNuke.Entities.Modules.PortalModuleBase

#Region " Common Functions "

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Gets the domain name. 
	''' </summary>
	''' <param name="req">HttpRequest object.</param>        
	''' <value>Domain name. Example: http://www.mydomain.com:8080.</value>
	''' -----------------------------------------------------------------------------
	Public Shared Function GetDomain(ByVal req As Web.HttpRequest) As String
		Dim strResult As String
		If req.IsSecureConnection Then
			strResult = "https://"
		Else
			strResult = "http://"
		End If
		strResult &= req.ServerVariables("SERVER_NAME")
		If req.ServerVariables("SERVER_PORT") <> "80" Then
			strResult &= ":" & req.ServerVariables("SERVER_PORT")
		End If
		Return strResult
	End Function

	Public Shared Function GetDomain() As String
		' Needs a live HttpContext; outside a request this overload cannot work.
		Return GetDomain(CType(HttpContext.Current.Request, Web.HttpRequest))
	End Function

#End Region

#Region " Module Settings "
	''' ----------------------------------------------------------------------------
	''' <summary>
	''' Gets Module controller.
	''' </summary>
	''' <value>Module controller.</value>
	''' ----------------------------------------------------------------------------
	Dim objModuleController As New ModuleController
	Public ReadOnly Property ModuleController() As ModuleController
		Get
			' The field is created with New, so this branch runs only if the field is cleared; the
			' fallback controller it returns is not stored.
			If objModuleController Is Nothing Then
				Return New ModuleController
			Else
				Return objModuleController
			End If
		End Get
	End Property

	''' ----------------------------------------------------------------------------
	''' <summary>
	''' Module setting hashtable.
	''' </summary>
	''' <value>Setting value.</value>
	''' ----------------------------------------------------------------------------
	Default Public Property ModuleSetting(ByVal key As String) As String
		Get
			Dim settingKey As String = key.ToString
			' A missing key yields an empty string, so callers cannot tell an absent setting from
			' one saved as empty.
			If Settings.Contains(settingKey) Then
				Return CType(Settings(settingKey), String)
			Else
				Return ""
			End If
		End Get
		Set(ByVal Value As String)
			Dim settingKey As String = key.ToString
			' Persists directly through the module controller for this ModuleId.
			ModuleController.UpdateModuleSetting(ModuleId, settingKey, Value)
		End Set
	End Property

	''' <summary>
	''' Stores a value of any length as chunks of at most 2000 characters under key_0, key_1 and so
	''' on; the getter joins consecutive chunks from key_0 and stops at the first missing index.
	''' </summary>
	Public Property LongModuleSetting(ByVal key As String) As String
		Get
			Dim strBuffer As New System.Text.StringBuilder
			Dim i As Integer = 0
			Do While Settings.Contains(key & "_" & i.ToString)
				strBuffer.Append(Settings(key & "_" & i.ToString))
				i += 1
			Loop
			Return strBuffer.ToString
		End Get
		Set(ByVal Value As String)
			' Clear multi-rows settings
			Dim j As Integer = 0
			' Old chunks are removed first so that a shorter new value does not leave stale
			' trailing chunks that the getter would append.
			Do While Settings.Contains(key & "_" & j.ToString)
				ModuleController.DeleteModuleSetting(ModuleId, key & "_" & j.ToString)
				j += 1
			Loop

			j = 0
			Dim intTotal As Integer = 0
			' For a 4500-character value: chunk 0 and chunk 1 take 2000 each, then (2+1)*2000
			' exceeds 4500, so chunk 2 takes 500 and the total reaches 4500. An empty value writes
			' no chunk, so the getter then returns "".
			Do While Value.Length > intTotal
				Dim intLength As Integer = 2000
				If (j + 1) * 2000 > Value.Length Then intLength = Value.Length - j * 2000
				ModuleController.UpdateModuleSetting(ModuleId, key & "_" & j.ToString, Value.Substring(j * 2000, intLength))
				j += 1
				intTotal += intLength
			Loop
		End Set
	End Property


	''' ----------------------------------------------------------------------------
	''' <summary>
	''' Uses CultureInfo to display proper text for each item
	''' </summary>
	''' <param name="cboControl">Dropdownlist control..</param>
	''' <remarks>
	''' </remarks>
	''' ----------------------------------------------------------------------------
	Public Sub LocalizeDropDownList(ByVal cboControl As System.Web.UI.WebControls.ListControl)
		For i As Integer = 0 To cboControl.Items.Count - 1
			Dim cultureName As String = cboControl.Items(i).Text
			' The resource key is the item text, or the value when the text is empty, with spaces
			' removed, so "Sort Order" looks up "SortOrder". An empty lookup keeps the original
			' text.
			If cultureName = "" Then cultureName = cboControl.Items(i).Value
			Dim strValue As String = Localization.GetString(cultureName.Replace(" ", ""), LocalResourceFile)
			If strValue <> "" Then cboControl.Items(i).Text = strValue
		Next i
	End Sub

	''' ----------------------------------------------------------------------------
	''' <summary>
	''' Uses CultureInfo to display proper text for each item
	''' </summary>
	''' <param name="cboControl">DataGrid control.</param>
	''' <remarks>
	''' </remarks>
	''' ----------------------------------------------------------------------------
	Public Sub LocalizeDataGrid(ByRef cboControl As System.Web.UI.WebControls.DataGrid)
		For i As Integer = 0 To cboControl.Columns.Count - 1
			' Blank headers are skipped; other headers use the same space-stripped key rule as the
			' drop-down list.
			If cboControl.Columns(i).HeaderText.Trim <> "" Then
				Dim strCulture As String = Localization.GetString(cboControl.Columns(i).HeaderText.Replace(" ", ""), LocalResourceFile)
				If strCulture <> "" Then cboControl.Columns(i).HeaderText = strCulture
			End If
		Next i
	End Sub

	Public Shared Sub MakeSelection(ByVal cboControl As System.Web.UI.WebControls.DropDownList, ByVal strValue As String)
		Dim itm As ListItem = cboControl.Items.FindByValue(strValue)
		If itm IsNot Nothing Then
			' The existing selection is cleared first because a DropDownList throws when more than
			' one item is selected. A value that is not found leaves the selection unchanged.
			If cboControl.SelectedIndex >= 0 Then
				cboControl.SelectedIndex = -1
			End If
			itm.Selected = True
		End If
	End Sub

	Public Shared Sub MakeSelection(ByVal cboControl As System.Web.UI.WebControls.RadioButtonList, ByVal strValue As String)
		Dim itm As ListItem = cboControl.Items.FindByValue(strValue)
		If itm IsNot Nothing Then
			If cboControl.SelectedIndex >= 0 Then
				cboControl.SelectedIndex = -1
			End If
			itm.Selected = True
		End If
	End Sub

	''' ----------------------------------------------------------------------------
	''' <summary>
	''' Gets localized text.
	''' </summary>
	''' <param name="strKey">Key value.</param>
	''' <returns>Localized string.</returns>
	''' ----------------------------------------------------------------------------
	Public Function Localize(ByVal strKey As String) As String
		' The shared resource file wins. The local file is used when the shared result is empty or
		' begins with "resx:" in any case.
		Dim strValue As String = Localization.GetString(strKey, SharedResourceFile)
		If strValue = "" Then
			Return Localization.GetString(strKey, LocalResourceFile)
		Else
			If strValue.ToLower.StartsWith("resx:") Then
				Return Localization.GetString(strKey, LocalResourceFile)
			Else
				Return strValue
			End If
		End If
	End Function

	Public Function GetAbsoluteUrl(ByVal url As String) As String
		If (url.ToLower.StartsWith("http://") Or url.ToLower.StartsWith("https://")) Then Return url
		Return "http://" & PortalSettings.PortalAlias.HTTPAlias & url
	End Function

	Public Shared Function GetAbsoluteUrl(ByVal url As String, ByVal portalSettings As DotNetNuke.Entities.Portals.PortalSettings) As String
		If (url.ToLower.StartsWith("http://") Or url.ToLower.StartsWith("https://")) Then Return url
		' Unlike the instance overload, the scheme follows the current request's connection.
		If System.Web.HttpContext.Current.Request.IsSecureConnection Then
			Return "https://" & portalSettings.PortalAlias.HTTPAlias & url
		Else
			Return "http://" & portalSettings.PortalAlias.HTTPAlias & url
		End If
	End Function

#End Region

#Region " Scripting "

	Public Sub RegisterClientError(ByVal message As String)
		' In Visual Basic, comparing a String to Nothing is also true for "", so an empty message
		' shows the generic text.
		If message = Nothing Then
			RegisterScriptBlock("UPGERROR", "alert('Unknown error');")
		Else
			' Single quotes are escaped so the message stays inside the JavaScript string literal;
			' RegisterScriptBlock keeps only the first block under "UPGERROR".
			RegisterScriptBlock("UPGERROR", "alert('" & message.Replace("'", "\'") & "');")
		End If
	End Sub

	Public Sub RegisterClientError_Ajax(ByVal message As String)
		' Registers through ScriptManager so the alert also runs after partial postbacks; message
		' must not be Nothing here.
		ScriptManager.RegisterClientScriptBlock(Page, Me.GetType(), "UPGERROR", "alert('" & message.Replace("'", "\'") & "');", True)
	End Sub

	Public Sub RegisterCssStyle(ByVal strCssPath As String)
		' Uses the page control with ID "CSS" when present and skips the file when an HtmlLink
		' with the same href is already there.
		Dim headControl As Control = Me.Page.FindControl("CSS")
		If Not (headControl Is Nothing) Then
			For i As Integer = 0 To headControl.Controls.Count - 1
				Dim ctl As Control = headControl.Controls(i)
				If TypeOf (ctl) Is Web.UI.HtmlControls.HtmlLink Then
					If CType(ctl, Web.UI.HtmlControls.HtmlLink).Attributes("href") = strCssPath Then Exit Sub
				End If
			Next i
			Dim objCtrl As New Web.UI.HtmlControls.HtmlGenericControl("link")
			objCtrl.Attributes("rel") = "stylesheet"
			objCtrl.Attributes("type") = "text/css"
			objCtrl.Attributes("href") = strCssPath
			headControl.Controls.Add(objCtrl)
		Else
			Dim scriptBlock As String
			scriptBlock = "<link rel=""stylesheet"" type=""text/css"" href=""" & strCssPath & """ />"
			' Without that container the link tag is registered as a client script block keyed by
			' the file name without extension.
			ClientAPI.RegisterClientScriptBlock(Me.Page, System.IO.Path.GetFileNameWithoutExtension(strCssPath), scriptBlock)
		End If
	End Sub

	Public Sub RegisterScriptLibrary(ByVal fileName As String)
		' The key is the file name without extension, e.g. "jquery.min.js" gives "jquery.min".
		RegisterScriptLibrary(System.IO.Path.GetFileNameWithoutExtension(fileName), fileName)
	End Sub
	Public Sub RegisterScriptLibrary(ByVal key As String, ByVal fileName As String)
		If fileName.ToLower = "jquery.min.js" Then
			' Converting a missing item to Boolean gives False, so jQuery is skipped only when the
			' request flag was set to true.
			If CType(HttpContext.Current.Items("jQueryRequested"), Boolean) Then Exit Sub
		End If
		If Page.ClientScript.IsClientScriptIncludeRegistered(key) Then
		Else
			' A full URL is included as is; a bare file name resolves under the module's Scripts
			' folder.
			If Utility.IsURL(fileName) Then
				Page.ClientScript.RegisterClientScriptInclude(Page.GetType, key, fileName)
			Else
				Page.ClientScript.RegisterClientScriptInclude(Page.GetType, key, ResolveUrl("~/DesktopModules/UltraMediaGallery/Scripts/" + fileName))
			End If
		End If
	End Sub

	Public Sub RegisterScriptBlock(ByVal key As String, ByVal block As String)
		If Page.ClientScript.IsClientScriptBlockRegistered(key) Then
		Else
			' The block is wrapped in a script tag, and a key already registered on the page is
			' ignored.
			Page.ClientScript.RegisterClientScriptBlock(Page.GetType, key, "<script type='text/javascript'>" + block + "</script>")
		End If
	End Sub

#End Region

#Region " Module Requests "
	''' ----------------------------------------------------------------------------
	''' <summary>
	''' Gets all of modules that match modulename in current portal.
	''' </summary>
	''' <param name="moduleName">Module definitionName of module to include.</param>
	''' <returns>An array of ModuleInfo.</returns>
	''' ----------------------------------------------------------------------------
	Public Function GetModuleInstances(ByVal moduleName As String) As ArrayList
		' Returns ModuleInfo objects for the current portal whose module definition matches
		' moduleName.
		Return CBO.FillCollection(DotNetNuke.Data.DataProvider.Instance().GetModuleByDefinition(PortalId, moduleName), GetType(ModuleInfo))
	End Function
#End Region

#Region " Navigation Component "
	''' ----------------------------------------------------------------------------
	''' <summary>
	''' Gets the page.
	''' </summary>
	''' <value>Page.</value>
	''' ----------------------------------------------------------------------------
	Public ReadOnly Property Base() As DotNetNuke.Framework.CDefault
		Get
			' Page is converted to CDefault on return, so this throws when the hosting page is of
			' another type.
			Return Page
		End Get
	End Property

	Public Sub SimpleReturn()
		' Redirects to the current tab's default URL, which ends the current response.
		Response.Redirect(Globals.NavigateURL())
	End Sub

	Public Sub AppendToPageTitle(ByVal strTitle As String)
		Dim strCurTitle As String = Base.Title
		' Returns early so that repeated calls with the same title do not stack it.
		If strCurTitle.EndsWith(strTitle) Then Exit Sub

		strCurTitle &= " > " & strTitle
		' Removes the tab name segment: "Portal > Gallery" on tab "Gallery" plus "Sunset" becomes
		' "Portal > Gallery > Sunset", then "Portal > Sunset".
		strCurTitle = strCurTitle.Replace(" > " & PortalSettings.ActiveTab.TabName, "")
		Base.Title = strCurTitle
	End Sub
#End Region

#Region " Data "
	Public ReadOnly Property SharedResourceFile() As String
		Get
			' Swaps the last path segment of LocalResourceFile for "SharedResourceFile", so
			' ".../App_LocalResources/View.ascx" becomes
			' ".../App_LocalResources/SharedResourceFile"; the path must contain "/".
			Return LocalResourceFile.Substring(0, LocalResourceFile.LastIndexOf("/")) & "/SharedResourceFile"
		End Get
	End Property

	Public ReadOnly Property Locale() As String
		Get
			' Requires the hosting page to derive from PageBase.
			Return CType(Page, DotNetNuke.Framework.PageBase).PageCulture.Name
		End Get
	End Property

	''' <summary>
	''' One-entry cache per control instance, so a list of photos from the same album needs only one
	''' album lookup.
	''' </summary>
	Private _lastAlbumId As Integer = 0
	Private _lastAlbumPath As String = ""
	Private Function GetAlbumPath(ByVal intAlbumId As Integer) As String
		If intAlbumId = _lastAlbumId Then Return _lastAlbumPath
		_lastAlbumId = intAlbumId
		' The album path is the portal home directory plus the album's ServerPath_Left and a
		' trailing "/".
		_lastAlbumPath = PortalSettings.HomeDirectory + AlbumController.Get(intAlbumId).ServerPath_Left & "/"
		Return _lastAlbumPath
	End Function

	Public Sub FormatedFilePaths(ByVal objPhotoInfo As PhotoInfo, ByRef strLarge As String, ByRef strThumbnail As String, ByRef strRes As String)
		strLarge = objPhotoInfo.Src
		strThumbnail = objPhotoInfo.TnSrc
		strRes = objPhotoInfo.ResName
		' With album path "/P/A/", Src "a.jpg" and empty TnSrc, the thumbnail becomes
		' "/P/A/thumbs/a.jpg" and the large image "/P/A/a.jpg". Values that are already URLs are
		' kept, and an empty Src or ResName stays empty.
		If strThumbnail = "" Then strThumbnail = strLarge
		If Not Utility.IsURL(strThumbnail) Then strThumbnail = GetAlbumPath(objPhotoInfo.AlbumId) + "thumbs/" + strThumbnail
		If Not strLarge = "" And Not Utility.IsURL(strLarge) Then strLarge = GetAlbumPath(objPhotoInfo.AlbumId) + strLarge
		If Not strRes = "" And Not Utility.IsURL(strRes) Then strRes = GetAlbumPath(objPhotoInfo.AlbumId) + "Downloads/" + strRes
	End Sub

	Public ReadOnly Property PreferedProfileProvider() As RenteRen.Profile.ProfileProvider
		Get
			' The provider is built from the host settings "ProfileProvider" and "ProfileModuleId"
			' and cached per portal; a Nothing result is not cached, so it is rebuilt on the next
			' call.
			Dim strKey As String = "PreferedProfileProvider_" & PortalId.ToString
			Dim objProvider As Profile.ProfileProvider = CType(DotNetNuke.Common.Utilities.DataCache.GetCache(strKey), Profile.ProfileProvider)
			If objProvider Is Nothing Then
				objProvider = Profile.ProfileProvider.Instance(HostSettingsController.GetHostSettings(PortalId, "ProfileProvider"), PortalSettings, Utility.SafeToInt(HostSettingsController.GetHostSettings(PortalId, "ProfileModuleId")))
				If objProvider Is Nothing Then
					Return objProvider
				Else
					DotNetNuke.Common.Utilities.DataCache.SetCache(strKey, objProvider)
					Return objProvider
				End If
			Else
				Return objProvider
			End If
		End Get
	End Property

	Public Sub ReplaceAvatar(ByRef template As String, ByVal portalId As Integer, ByVal userId As Integer)
		' The template must contain "[AVATAR". The text between it and the next "]" is the width
		' suffix whose first character is dropped, so "[AVATAR:48]" gives width='48' and
		' "[AVATAR]" gives no width.
		Dim intStart As Integer = template.IndexOf("[AVATAR") + "[AVATAR".Length
		Dim intEnd As Integer = template.IndexOf("]", intStart)
		Dim strWidth As String = template.Substring(intStart, intEnd - intStart)
		Dim strStyle As String = ""
		If strWidth <> "" Then strStyle = " width='" & strWidth.Substring(1) & "'"
		Dim objProvider As Profile.ProfileProvider = PreferedProfileProvider
		Dim strUrl As String = ""
		If objProvider IsNot Nothing Then
			' Only positive user ids are asked for an avatar; otherwise, or when the provider
			' returns "", the module's Images/Avatar.jpg is used.
			If userId > 0 Then _
			strUrl = objProvider.GetAvatar(portalId, userId)
		End If
		If strUrl = "" Then strUrl = ResolveUrl(ModulePath + "Images/Avatar.jpg")
		' Replace swaps every copy of that exact token in the template, not only the first one
		' found.
		template = template.Replace("[AVATAR" & strWidth & "]", "<div><img src='" & strUrl & "'" & strStyle & " border='0'></div>")
	End Sub
#End Region

End Class
