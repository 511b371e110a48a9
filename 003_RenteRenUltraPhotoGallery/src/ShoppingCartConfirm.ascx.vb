' Shows the signed-in user's cart with a formatted total and the terms of sale, then sends the
' user to PayPal on confirmation. GetCartItems moves any items held in session into the stored
' per-user cart before listing it, so Page_Load and cmdConfirm_Click work on the same list.
' Page_Load sends anonymous users to login. It disables checkout when the cart is empty, the total
' is not positive or no processor id is configured. cmdConfirm_Click requires agreement to the
' terms, builds an invoice from the cart, and redirects to a PayPal _xclick URL whose notify_url
' points at IPN.aspx.
Imports System.Text
Imports System.Security.Cryptography
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports DotNetNuke
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization

Public MustInherit Class ShoppingCartConfirm
    Inherits GlbControlBase

#Region " Web Form Designer Generated Code "

    'The Web Form Designer requires this call.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: The Web Form Designer requires this call.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Keeps the formatted cart total in ViewState so it survives postbacks. The getter falls back
    ''' to an empty string if the read throws.
    ''' </summary>
    Public Property Total() As String
        Get
            Try
                Return ViewState("CartItemTotal")
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal Value As String)
            ViewState("CartItemTotal") = Value
        End Set
    End Property

    ''' <summary>
    ''' Prices a single photo with the same lookup and host currency that Page_Load uses for the
    ''' total.
    ''' </summary>
    Public Function GetDisplayPrice(ByVal photoId As Integer) As String
        Dim objItemPrice As Decimal = Utility.GetItemPrice(photoId)
        Return Utility.FormatMoney(objItemPrice, HostSettingsController.GetHostSettings(PortalId, "Currency"), False)
    End Function

    ''' <summary>
    ''' When nothing is stored in session, the getter returns a new empty list. Changes to that list
    ''' are kept only if it is assigned back through the setter.
    ''' </summary>
    Public Property Session_CartItems() As ArrayList
        Get
            Dim objArrayList As Object = HttpContext.Current.Session("CartItems")
            If objArrayList Is Nothing Then
                Return New ArrayList
            Else
                Return CType(objArrayList, ArrayList)
            End If
        End Get
        Set(ByVal Value As ArrayList)
            HttpContext.Current.Session("CartItems") = Value
        End Set
    End Property

    Private Function GetCartItems() As ArrayList
        ' Anonymous users get only the session cart, and nothing is written to the store.
        If UserId <= 0 Then Return Session_CartItems
        Dim strCurrency As String = HostSettingsController.GetHostSettings(PortalId, "Currency")
        Dim objCartItemController As New CartItemController
        ' Each session item is stamped with the user and portal and saved. The session list is
        ' then cleared, so a later call, such as Page_Load followed by cmdConfirm_Click, does not
        ' add the same items twice.
        If Session_CartItems.Count > 0 Then
            Dim i As Integer
            For i = 0 To Session_CartItems.Count - 1
                Dim objCartItem As CartItemInfo = CType(Session_CartItems(i), CartItemInfo)
                objCartItem.UserId = UserId
                objCartItem.PortalId = PortalId
                objCartItemController.AddCartItem(objCartItem)
            Next
            Session_CartItems = Nothing
        End If

        ' The list is read back from the store, so it holds both the items just merged and any
        ' saved earlier.
        Dim objCartItems As ArrayList = objCartItemController.ListCartItem(PortalId, UserId)
        Return objCartItems
    End Function

    ''' <summary>
    ''' Returns the domain plus the resolved IPN.aspx path, with the portal alias passed as the
    ''' alias query parameter.
    ''' </summary>
    Private Function GetIPNURL(ByVal invoiceId As Integer) As String
        Dim returnUrl As String = GetDomain()
        returnUrl &= ResolveUrl("~/DesktopModules/UltraMediaGallery/IPN.aspx")
        returnUrl += "?alias=" & PortalSettings.PortalAlias.HTTPAlias
        Return returnUrl
    End Function

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        Try
            ' The redirect ends the response, so the cart is never built for anonymous users.
            If UserId <= 0 Then
                Response.Redirect(DotNetNuke.Common.Globals.NavigateURL(TabId, "Login"))
            End If
            ' The total and list are bound only on the first request. On postback, Total comes
            ' from ViewState.
            If Not Page.IsPostBack Then
                Dim objCartItems As ArrayList = GetCartItems()

                ' The total uses current prices from GetItemPrice for each photo. For example, two
                ' photos priced 2.50 and 1.50 give 4.00, formatted with the host currency.
                Dim cartTotal As Decimal = 0
                Dim i As Integer
                For i = 0 To objCartItems.Count - 1
                    Dim objCartItem As CartItemInfo = CType(objCartItems(i), CartItemInfo)
                    Dim objItemPrice As Decimal = Utility.GetItemPrice(objCartItem.PhotoId)
                    cartTotal = cartTotal + objItemPrice
                Next
                Me.Total = Utility.FormatMoney(cartTotal, HostSettingsController.GetHostSettings(PortalId, "Currency"), False)
                lstCartDetail.DataSource = objCartItems
                lstCartDetail.DataBind()
                ' The terms text comes from the local resource file, HTML-decoded, with
                ' [PORTALNAME] replaced by the portal name.
                Dim detail As String = Server.HtmlDecode(Localization.GetString("TermsDetail", Me.LocalResourceFile))
                If detail.IndexOf("[PORTALNAME]") >= 0 Then
                    detail = detail.Replace("[PORTALNAME]", PortalSettings.PortalName)
                End If
                If detail.IndexOf("[PORTALNAME]") > 0 Then
                    detail = detail.Replace("[PORTALNAME]", PortalSettings.PortalName)
                End If
                lblTermsDetail.Text = detail

                lnkContinue.NavigateUrl = Common.Globals.NavigateURL(TabId)
                ' Checkout is blocked when nothing was bound or the total is zero or negative.
                If lstCartDetail.Items.Count = 0 Or cartTotal <= 0 Then
                    cmdConfirm.Enabled = False
                    chkAgreeToTerms.Enabled = False
                End If
                ' The processor id is later sent as the PayPal business. Without it, checkout is
                ' disabled and a not-configured message is shown.
                If HostSettingsController.GetHostSettings(PortalId, "ProcesserId") = "" Then
                    cmdConfirm.Enabled = False
                    chkAgreeToTerms.Visible = False
                    lblMessage.Text = Localization.GetString("NotConfigured", Me.LocalResourceFile)
                End If
            End If
        Catch ex As Exception
            ProcessModuleLoadException(Me, ex)
        End Try
    End Sub

    Private Sub cmdConfirm_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdConfirm.Click
        ' The checkbox is checked on the server, so the confirmation never proceeds without
        ' agreement.
        If chkAgreeToTerms.Checked = False Then
            lblMessage.Text = Localization.GetString("MustAgreeToTerms", Me.LocalResourceFile)
            Exit Sub
        End If
        ' The cart is read again instead of trusting the page, so any items added to the session
        ' since loading are merged as well.
        Dim allCartItems As ArrayList = GetCartItems()
        If allCartItems.Count = 0 Then Exit Sub
        Dim itemName As String
        ' itemName is passed in unset and used after the call as the PayPal item name.
        Dim objInvoice As InvoiceInfo = InvoiceController.CreateInvoiceFromCartItems(allCartItems, HostSettingsController.GetHostSettings(PortalId, "Currency"), itemName)
        ' A missing invoice or one with a zero or negative total shows a generic error and does
        ' not redirect.
        If objInvoice Is Nothing Then
            lblMessage.Text = Localize("UnknownError")
        ElseIf objInvoice.Total <= 0 Then
            lblMessage.Text = Localize("UnknownError")
        Else
            Dim returnUrl As String
            ' The whole invoice is sold as a single item with quantity 1. The invoice id goes in
            ' item_number and invoice, the user id in custom, and the amount is formatted in en-US
            ' style before encoding.
            returnUrl = Utility.PayPalUrl & "?cmd=_xclick&business=" & Server.UrlEncode(HostSettingsController.GetHostSettings(PortalId, "ProcesserId"))
            returnUrl &= "&charset=" & Utility.UrlEncode("UTF-8")
            returnUrl &= "&item_name=" & Utility.UrlEncode(itemName)
            returnUrl &= "&item_number=" & objInvoice.ItemId.ToString()
            returnUrl &= "&invoice=" & objInvoice.ItemId.ToString()
            returnUrl &= "&quantity=1"
            returnUrl &= "&custom=" & UserInfo.UserID.ToString()
            returnUrl &= "&amount=" & Utility.UrlEncode(Utility.FormatEnUsMoney(objInvoice.Total))
            returnUrl &= "&currency_code=" & Utility.UrlEncode(HostSettingsController.GetHostSettings(PortalId, "Currency"))
            ' Both the return and the cancel links bring the user back to this tab.
            returnUrl &= "&return=" & Utility.UrlEncode(GetAbsoluteUrl(Common.Globals.NavigateURL(Me.TabId))) & "&cancel_return=" & Utility.UrlEncode(GetAbsoluteUrl(Common.Globals.NavigateURL(Me.TabId))) & ""
            returnUrl &= "&notify_url=" & Utility.UrlEncode(GetIPNURL(objInvoice.ItemId))
            returnUrl &= "&undefined_quantity=0&no_note=1&no_shipping=1"
            ' With debugOutput=True in the query string, the URL is shown on the client instead of
            ' redirecting.
            If Request.QueryString("debugOutput") = "True" Then
                RegisterClientError(returnUrl)
            Else
                Response.Redirect(returnUrl)
            End If
        End If
    End Sub
End Class
