Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Entities.Modules.Actions
Imports DotNetNuke.Security
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.UI.Utilities

Public MustInherit Class ShoppingCart
	Inherits GlbControlBase
	Implements IActionable, IClientAPICallbackEventHandler

	Private designerPlaceholderDeclaration As System.Object

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Try
			If Not Page.IsPostBack Then
            ' Checkout opens the ConfirmOrder control and passes this module's ID as mid.
            lnkCheckout.NavigateUrl = NavigateURL(TabId, "ConfirmOrder", "mid=" & ModuleId.ToString)
			End If
		Catch exc As Exception
			ProcessModuleLoadException(Me, exc)
		End Try

		'Register required scripts...
		If DotNetNuke.UI.Utilities.ClientAPI.BrowserSupportsFunctionality(ClientAPI.ClientFunctionality.DHTML) = True Then
			ClientAPI.RegisterClientReference(Me.Page, ClientAPI.ClientNamespaceReferences.dnn)
			ClientAPI.RegisterClientReference(Me.Page, ClientAPI.ClientNamespaceReferences.dnn_xml)
			ClientAPI.RegisterClientReference(Me.Page, ClientAPI.ClientNamespaceReferences.dnn_xmlhttp)
		End If
		RegisterScriptLibrary("Event.js")
	End Sub

	Public ReadOnly Property ModuleActions() As ModuleActionCollection Implements IActionable.ModuleActions
		Get
			Dim Actions As New ModuleActionCollection
			' Exposes one Module Settings menu action, limited to Edit access.
			Actions.Add(GetNextActionID, Localize(ModuleActionType.ModuleSettings), ModuleActionType.ModuleSettings, "", "", EditUrl("ModuleSettings"), False, SecurityAccessLevel.Edit, True, False)
			Return Actions
		End Get
	End Property

	''' <summary>
	''' Fills title and description from the photo record. If the photo is missing, both ByRef
	''' values keep what the caller passed in.
	''' </summary>
	Private Sub GetDownloadInfo(ByVal photoId As Integer, ByRef title As String, ByRef description As String)
		Dim photoObj As PhotoInfo = PhotoController.Get(photoId)
		If photoObj Is Nothing Then Exit Sub

		title = photoObj.Title
		description = photoObj.Description
	End Sub

	Private Function GetCartItems() As ArrayList
		' Visitors with UserId zero or below keep their cart only in session state.
		If UserId <= 0 Then Return Session_CartItems

		Dim currency As String = HostSettingsController.GetHostSettings(PortalId, "Currency")
		Dim objController As New CartItemController

		' For a signed-in user, any session items are stamped with the user and portal, saved
		' through the controller, and the session list is cleared. After that the database is the
		' only cart store.
		If Session_CartItems.Count > 0 Then
			For index As Integer = 0 To Session_CartItems.Count - 1
				Dim oldItem As CartItemInfo = CType(Session_CartItems(index), CartItemInfo)
				oldItem.UserId = UserId
				oldItem.PortalId = PortalId
				objController.AddCartItem(oldItem)
			Next
			Session_CartItems = Nothing
		End If

		Dim newArray As ArrayList = objController.ListCartItem(PortalId, UserId)
		Return newArray
	End Function

	''' <summary>
	''' Removes the first item whose DownloadId matches. For session carts a miss returns the
	''' InvalidItem message. For signed-in users a miss still returns an empty string.
	''' </summary>
	Private Function RemoveCartItem(ByVal downloadId As Integer) As String
		If UserId <= 0 Then
			Dim arrList As ArrayList = Session_CartItems
			For index As Integer = 0 To arrList.Count - 1
				Dim itemObj As CartItemInfo = CType(arrList(index), CartItemInfo)
				If itemObj.DownloadId = downloadId Then
					arrList.RemoveAt(index)
					' Session_CartItems hands back a new list when none is stored, so the edited
					' list must be assigned back to persist.
					Session_CartItems = arrList
					Return ""
				End If
			Next
			Return Localize("InvalidItem")
		Else
			Dim objController As New CartItemController()
			Dim arrList As ArrayList = objController.ListCartItem(PortalId, UserId)
			For index As Integer = 0 To arrList.Count - 1
				Dim itemObj As CartItemInfo = CType(arrList(index), CartItemInfo)
				If itemObj.DownloadId = downloadId Then
					objController.DeleteCartItem(itemObj.ItemId)
					Return ""
				End If
			Next
			Return ""
		End If
	End Function

	Private Function AddCartItem(ByVal photoId As Integer, ByVal tn As String) As String
		Dim title As String = ""
		Dim description As String = ""

		Call GetDownloadInfo(photoId, title, description)
		Dim itemObj As New CartItemInfo()
		itemObj.Description = description
		itemObj.PhotoId = photoId
		' DownloadId is set to the photo ID, so the delete links and RemoveCartItem identify items
		' by photo.
		itemObj.DownloadId = photoId
		itemObj.PortalId = PortalId
		itemObj.Title = title
		itemObj.Tn = tn
		itemObj.UserId = UserId
		itemObj.CreatedDate = DateTime.Now

		If UserId <= 0 Then
			Dim arrList As ArrayList = Session_CartItems
			For index As Integer = 0 To arrList.Count - 1
				Dim itm As CartItemInfo = CType(arrList(index), CartItemInfo)
				' Duplicates are judged by PhotoId alone. A repeat add returns AlreadyAdded and
				' leaves the cart unchanged.
				If itm.PhotoId = photoId Then
					Return Localize("AlreadyAdded")
				End If
			Next
			arrList.Add(itemObj)
			Session_CartItems = arrList
			Return ""
		Else
			If PhotoController.IsUserPurchased(photoId, UserId) Then
				Return Localize("AlreadyPurchased")
			End If

			Dim objController As New CartItemController
			' A non-positive return from the controller is treated as the item already being in
			' the stored cart.
			If (objController.AddCartItem(itemObj) <= 0) Then
				Return Localize("AlreadyAdded")
			End If
			Return ""
		End If
	End Function

	''' <summary>
	''' Handles callbacks of the form "add|photoId|thumbnailUrl" or "remove|downloadId". Any other
	''' type only re-renders the cart. The reply is the cart HTML, prefixed by a message and "|"
	''' when one was produced.
	''' </summary>
	Public Function RaiseClientAPICallbackEvent(ByVal eventArgument As String) As String Implements IClientAPICallbackEventHandler.RaiseClientAPICallbackEvent
		Dim result As String = ""

		Dim arrString As String() = eventArgument.Split("|".ToCharArray)
		Dim callbackType As String = arrString(0)
		result = ""

		Select Case callbackType
			Case "add" : result = AddCartItem(Utility.SafeParse(arrString(1)), arrString(2))
				If result = "" Then
					' A count of exactly one right after a successful add means this was the first
					' item, so the AddedFirstItem message is returned.
					If GetCartItems.Count = 1 Then
						result = Localize("AddedFirstItem")
					End If
				End If
			Case "remove" : result = RemoveCartItem(Utility.SafeParse(arrString(1)))
		End Select

		Dim currency As String = HostSettingsController.GetHostSettings(PortalId, "Currency")
		' Re-reading the cart here also moves any remaining session items into the database for a
		' signed-in user, as GetCartItems does.
		Dim arrList As ArrayList = GetCartItems()
      Dim html As String = "		<table cellPadding=3 cellSpacing=0 width=100% border=0> " & vbCrLf & _
                              "	<tr>" & vbCrLf & _
                              "		<td class=CartItem_Header width=20>&nbsp;</td>" & vbCrLf & _
                              "		<td class=CartItem_Header>" & Localize("Thumbnail") & "</td>" & vbCrLf & _
                              "		<td class=CartItem_Header>" & Localize("ItemDetail") & "</td>" & vbCrLf & _
                              "		<td class=CartItem_Header>" & Localize("Price") & "(" & currency & ")</td>" & vbCrLf & _
                              "	</tr>" & vbCrLf

		Dim total As Decimal = 0
		For index As Integer = 0 To arrList.Count - 1
			Dim itmObj As CartItemInfo = CType(arrList(index), CartItemInfo)

         Dim c As String = "<img src='" & ResolveUrl("~/images/delete.gif") & "' style='cursor:hand' onclick='RemoveItem(" & itmObj.DownloadId.ToString & ")'>"
			Dim cssClass As String = "CartItem_Normal"
			' Rows alternate styles: even indexes use CartItem_Normal and odd ones use
			' CartItem_Alternating.
			If index Mod 2 = 1 Then cssClass = "CartItem_Alternating"

			' If pricing or rendering a row throws, that row is left out of both the table and the
			' total.
			Try
				Dim ItemPrice As Decimal = Utility.GetItemPrice(itmObj.PhotoId)
				html &= "<tr><td class=" & cssClass & ">" & c & "</td><td class=" & cssClass & "><img src=""" & System.Web.HttpUtility.HtmlEncode(itmObj.Tn) & """></td><td class=" & cssClass & "><span class=CartItem_ItemHeader>" & System.Web.HttpUtility.HtmlEncode(itmObj.Title) & "</span><br>" & System.Web.HttpUtility.HtmlEncode(itmObj.Description) & "</td><td class=" & cssClass & " align=right>" & Utility.FormatMoney(ItemPrice, currency, False) & "</td></tr>"
				' The total sums only the rendered rows. For example, prices 2.50 and 1.25 give
				' 3.75.
				total += ItemPrice
			Catch exc As Exception
			End Try
		Next
		html &= "<tr><td colspan=4 class=CartItem_Footer align=right>" & Localize("Total") & ": " & Utility.FormatMoney(total, HostSettingsController.GetHostSettings(PortalId, "Currency"), False) & "</td></tr>"

      html &= "	</table>"

      ' A message from an add or remove goes before the HTML, separated by "|". Otherwise the
      ' reply is the HTML alone.
      If result <> "" Then
         Return result & "|" & html
      Else
         Return html
      End If
   End Function

   Public Property Session_CartItems() As ArrayList
      Get
         ' A missing session entry yields a fresh list that is not stored. Changes to it are lost
         ' unless assigned back through the setter.
         Dim objList As Object = System.Web.HttpContext.Current.Session("CartItems")
         If objList Is Nothing Then
            Return New ArrayList
         Else
            Return CType(objList, ArrayList)
         End If
      End Get
      Set(ByVal Value As ArrayList)
         System.Web.HttpContext.Current.Session("CartItems") = Value
      End Set
   End Property

   'This call is required by the Web Form Designer.
   <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

   End Sub

   Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
      'CODEGEN: This method call is required by the Web Form Designer
      'Do not modify it using the code editor.
      InitializeComponent()
   End Sub

End Class
