' Receives PayPal instant payment notifications and settles gallery invoices. `Page_Load` first
' posts the raw notification back to PayPal for verification and logs every notification to a
' daily file. For a verified "completed" payment it checks the receiver, amount and currency
' against the invoice before finishing the invoice, emptying the buyer's cart and mailing buyer
' and seller. A "pending" payment only mails the buyer. The invoice, buyer and item names are lazy
' properties cached for the rest of the request, and the email templates read them through token
' replacement.
Imports DotNetNuke
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services.Localization
Imports RenteRen.License.core
Imports System.IO
Imports System.Net
Imports System.Text

Public Class IPN
	Inherits AspxPageBase

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	'NOTE: The following placeholder declaration is required by the Web Form Designer.
	'Do not delete or move it.
	Private designerPlaceholderDeclaration As System.Object

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

#Region "Private Methods"
	''' <summary>
	''' Reads the "invoice" form field first. If that yields zero or less, it falls back to
	''' "item_number".
	''' </summary>
	Private ReadOnly Property InvoiceId() As Integer
		Get
               Dim Parsed As Integer = Utility.SafeParse(Request.Form.Item("invoice"))
               If (Parsed <= 0) Then
                   Parsed = Utility.SafeParse(Request.Form.Item("item_number"))
               End If
               Return Parsed
		End Get
	End Property

	Private _InvoiceController As InvoiceController

	Private _Invoice As InvoiceInfo
	''' <summary>
	''' Looks the invoice up once per request and caches it. If no invoice matches, it stays
	''' Nothing, so later calls query again and `Page_Load` stops before using it.
	''' </summary>
	Private ReadOnly Property Invoice() As InvoiceInfo
		Get
			If _Invoice Is Nothing Then
				_Invoice = InvoiceController.GetInvoice(InvoiceId)
			End If
			Return _Invoice
		End Get
	End Property

	Private _Buyer As DotNetNuke.Entities.Users.UserInfo
	''' <summary>
	''' Loads the buyer from the invoice's portal and user ids. It needs a non-null invoice, which
	''' `Page_Load` checks first.
	''' </summary>
	Private ReadOnly Property Buyer() As DotNetNuke.Entities.Users.UserInfo
		Get
			If _Buyer Is Nothing Then
				_Buyer = (New DotNetNuke.Entities.Users.UserController).GetUser(Invoice.PortalId, Invoice.UserId)
			End If
			Return _Buyer
		End Get
	End Property

	''' <summary>
	''' Prefers "mc_gross" and falls back to "payment_gross". If both are missing, the value is
	''' Nothing, which VB's string comparison treats as equal to "", so the result is 0. Parsing
	''' with en-US culture keeps "12.50" as 12.5 whatever the server's culture is.
	''' </summary>
	Private ReadOnly Property Gross() As Decimal
		Get
			Dim value As String = ""
			If Request.Form.Item("mc_gross") Is Nothing Then
				value = Request.Form.Item("payment_gross")
			Else
				value = Request.Form.Item("mc_gross")
			End If


			If value = "" Then
				Return 0
			Else
                   Dim usCulture As New System.Globalization.CultureInfo("en-US")
				Return Decimal.Parse(value, usCulture)
			End If
		End Get
	End Property

	''' <summary>
	''' Lower-cases the status so the comparisons with "completed" and "pending" ignore case. A
	''' missing field stays Nothing, because VB treats Nothing as equal to "".
	''' </summary>
	Private ReadOnly Property PaymentStatus() As String
		Get
			Dim status As String = Request.Form.Item("payment_status")
			If status <> "" Then
				status = status.ToLower
			End If
			Return status
		End Get
	End Property

	''' <summary>
	''' Defaults to "USD" when the currency field is absent, so a notification without it must match
	''' invoices in that currency.
	''' </summary>
	Private ReadOnly Property Currency() As String
		Get
			If Request.Form.Item("mc_currency") Is Nothing Then
				Return "USD"
			Else
				Return Request.Form.Item("mc_currency")
               End If
           End Get
       End Property

       ''' <summary>
       ''' Falls back to the "business" field when "receiver_email" is absent.
       ''' </summary>
       Private ReadOnly Property Receiver() As String
           Get
               If Request.Form.Item("receiver_email") Is Nothing Then
                   Return Request.Form.Item("business")
               Else
                   Return Request.Form.Item("receiver_email")
               End If
           End Get
       End Property

       Dim _ItemName As String
       ''' <summary>
       ''' Joins the titles of the photos on the invoice's items with ", " and caches the result for
       ''' the request. Items whose photo cannot be found add no title.
       ''' </summary>
       Private ReadOnly Property ItemName() As String
           Get
               If _ItemName = "" Then
                   Dim InvoiceItems As ArrayList = InvoiceItemController.ListInvoiceItem(Invoice.ItemId)
                   For i As Integer = 0 To InvoiceItems.Count - 1
                       Dim InvoiceItem As InvoiceItemInfo = CType(InvoiceItems(i), InvoiceItemInfo)
                       If _ItemName <> "" Then
                           _ItemName &= ", "
                       End If
                       Dim Photo As PhotoInfo = PhotoController.Get(InvoiceItem.PhotoId)
                       If Not Photo Is Nothing Then
                           _ItemName &= Photo.Title
                       End If
                   Next
               End If
               Return _ItemName
           End Get
       End Property
#End Region


       ''' <summary>
       ''' Writes "UNVERIFIED" or "OK" as the reply body. Every other branch, including an unknown
       ''' invoice and a failed check, returns an empty body after logging.
       ''' </summary>
       Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
           Dim myLogger As New EventLog(GetIPNLogFile)
           If Not IsIPNVerified() Then
               myLogger.Log("UNVERIFIED : " & vbNewLine & GetTransactionDetail())
               Response.Write("UNVERIFIED")
           Else
               myLogger.Log("VERIFIED : " & vbNewLine & GetTransactionDetail())

               ' A verified notification for an unknown invoice is logged but changes nothing.
               If Invoice Is Nothing Then
                   Exit Sub
               End If

               If PaymentStatus = "completed" Then
				' The receiver must equal the portal's "ProcesserId" host setting exactly. A
				' mismatch is logged and nothing is recorded.
				If (HostSettingsController.GetHostSettings(Invoice.PortalId, "ProcesserId") <> Receiver) Then
					myLogger.Log("IPN Canceled, Expected Receiver:" & HostSettingsController.GetHostSettings(Invoice.PortalId, "ProcesserId") & ", Received Receiver:" & Receiver)
					Exit Sub
				End If

				' Underpayment is rejected and overpayment is accepted. For example, a total of
				' 10.00 with a gross of 9.99 is logged and stops here, while a gross of 10.50
				' passes on.
				If (Invoice.Total > Gross) Then
					myLogger.Log("IPN Canceled, Expected Gross:" & Invoice.Total.ToString() & ", Received Gross:" & Gross.ToString())
					Exit Sub
				End If

				' The comparison is exact and case-sensitive, and a missing currency field counts
				' as "USD".
				If (Currency <> Invoice.Currency) Then
					myLogger.Log("IPN Canceled, Expected Currency:" & Invoice.Currency & ", Received Currency:" & Currency)
					Exit Sub
				End If

				'Update the invoice status to "Finished"
                   InvoiceController.FinishInvoice(Invoice.ItemId, Gross, GetTransactionDetail())

                   'Clean the shopping cart
                   Dim CartItemController As New CartItemController
                   ' The invoice is finished with the paid gross and the full form dump before the
                   ' cart is emptied. Both happen before any mail is attempted, so a mail failure
                   ' cannot undo them.
                   CartItemController.EmptyCartItem(Invoice.UserId)

                   Try
                       Dim imageContent As String = Utility.ReadText(Server.MapPath("~/DesktopModules/UltraMediaGallery/Texts/CompletedInvoice.txt"))
                       ProcessEmailToken(imageContent)
                       ' In each template, the first line is the subject and the rest is the
                       ' trimmed body. A template with no line break makes `Substring` throw, and
                       ' the empty Catch then skips that mail silently.
                       Dim Subject As String = imageContent.Substring(0, imageContent.IndexOf(vbNewLine))
                       Dim Body As String = imageContent.Substring(imageContent.IndexOf(vbNewLine)).Trim

                       DotNetNuke.Services.Mail.Mail.SendMail(PortalSettings.Email, Buyer.Membership.Email, "", Subject, Body, "", "html", "", "", "", "")
                   Catch ex As Exception
                   End Try

                   Try
                       Dim imageContent As String = Utility.ReadText(Server.MapPath("~/DesktopModules/UltraMediaGallery/Texts/NotifySellerEmail.txt"))
                       ProcessEmailToken(imageContent)
                       Dim Subject As String = imageContent.Substring(0, imageContent.IndexOf(vbNewLine))
                       Dim Body As String = imageContent.Substring(imageContent.IndexOf(vbNewLine)).Trim
                       ' The seller copy goes to the address in the portal's "OrderNotification"
                       ' host setting instead of to the buyer.
                       DotNetNuke.Services.Mail.Mail.SendMail(PortalSettings.Email, HostSettingsController.GetHostSettings(Invoice.PortalId, "OrderNotification"), "", _
                        Subject, Body, "", "html", "", "", "", "")
                       'send the email notification to admin
                   Catch ex As Exception
                   End Try

                   ' "OK" is written only after a completed payment has been recorded.
                   Response.Write("OK")
               ElseIf PaymentStatus = "pending" Then
                   ' Pending payments leave the invoice and cart untouched and only tell the
                   ' buyer.
                   Try
                       Dim imageContent As String = Utility.ReadText(Server.MapPath("~/DesktopModules/UltraMediaGallery/Texts/PendingInvoice.txt"))
                       ProcessEmailToken(imageContent)
                       Dim Subject As String = imageContent.Substring(0, imageContent.IndexOf(vbNewLine))
                       Dim Body As String = imageContent.Substring(imageContent.IndexOf(vbNewLine)).Trim
                       DotNetNuke.Services.Mail.Mail.SendMail(PortalSettings.Email, Buyer.Membership.Email, "", Subject, Body, "", "html", "", "", "", "")
                       'End of send PendingInvoice notice
                   Catch ex As Exception
                   End Try
               End If
           End If
       End Sub

       Private Function IsIPNVerified() As Boolean
           ' Reads the whole request body as ASCII bytes. The original field order and encoding
           ' are kept, because the body is echoed back for verification.
           Dim strResponse As String = Encoding.ASCII.GetString(Request.BinaryRead(Request.ContentLength))
           Dim pptrRequest As HttpWebRequest
           pptrRequest = DirectCast(WebRequest.Create(Utility.PayPalUrl & "?"), HttpWebRequest)
           pptrRequest.Method = "POST"
           pptrRequest.ContentType = "application/x-www-form-urlencoded"
           ' Sends the same body back with "&cmd=_notify-validate" added. `ContentLength` is the
           ' string length, which equals the byte count because the ASCII writer emits one byte
           ' per character.
           Dim strNewValue As String = strResponse & "&cmd=_notify-validate"
           pptrRequest.ContentLength = strNewValue.Length

           'Writes the Request to the stream.
           Dim pstrIO As New StreamWriter(pptrRequest.GetRequestStream, Encoding.ASCII)
           pstrIO.Write(strNewValue)
           pstrIO.Close()

           'Response
           Dim pptrResponse As HttpWebResponse = DirectCast(pptrRequest.GetResponse, HttpWebResponse)
           Dim pstrmReceiveStream As Stream = pptrResponse.GetResponseStream
           Dim pencReadStream As Encoding = Encoding.GetEncoding("utf-8")
           Dim preadstrmReadStream As New StreamReader(pstrmReceiveStream, pencReadStream)
           Dim pcharBuffer(256) As [Char]
           Dim pintCount As Integer = preadstrmReadStream.Read(pcharBuffer, 0, 256)
           Dim pstrResponse As String
           ' Only the first chunk of up to 256 characters is compared, and it must be exactly
           ' "VERIFIED". An empty reply skips the loop, and the function returns the Boolean
           ' default, False. The answer is closed either way, so its connection is free again.
           Do While (pintCount > 0)
               pstrResponse = New [String](pcharBuffer, 0, pintCount)
               pintCount = preadstrmReadStream.Read(pcharBuffer, 0, 256)

               If pstrResponse = "VERIFIED" Then
                   IsIPNVerified = True
               Else
                   IsIPNVerified = False
               End If
               Exit Do
           Loop
           preadstrmReadStream.Close()
           pptrResponse.Close()
       End Function


       ''' <summary>
       ''' Builds one "key = value" line per posted form field. The same text goes to the log file
       ''' and to `FinishInvoice`.
       ''' </summary>
       Private Function GetTransactionDetail() As String
           Dim strOutput As String = ""
           For Each key As String In Request.Form
               strOutput &= key & " = " & Request.Form.Item(key) & vbNewLine
           Next
           Return strOutput
       End Function

       ''' <summary>
       ''' Uses an IPNLog folder next to the page, creating it if needed. The file name is the
       ''' prefix, a dash, the day as yyyyMMdd and ".txt", so each day's notifications share one
       ''' file.
       ''' </summary>
       Private Function GetIPNLogFile() As String
           Dim path As String = Server.MapPath("IPNLog")
           If Not Directory.Exists(path) Then
               Directory.CreateDirectory(path)
           End If

           Return path & "\" & GetUniquePrefix() & "-" & DateTime.Now.ToString("yyyyMMdd") & ".txt"
       End Function


       ''' <summary>
       ''' Derives a prefix from the site's physical root path and caches it. The prefix is the
       ''' upper-cased middle character, then the path length, then the sum of the character codes.
       ''' For example, "abcd" gives "C" + "4" + "394" = "C4394".
       ''' </summary>
       Private Function GetUniquePrefix() As String
           Dim CacheKey As String = "IPNLogFilePrefix"
           If DataCache.GetCache(CacheKey) Is Nothing Then
               Dim path As String = Server.MapPath("~")
               Dim attachc As String = ""
               Dim pathChars As Char() = path.ToCharArray
               Dim intpathtotal As Integer = 0
               For i As Integer = 0 To pathChars.Length - 1
                   intpathtotal += Asc(pathChars(i))
                   ' `CInt` rounds halves to even, so a length of 5 gives 2.5, which becomes 2.
                   ' The middle character is then the third one.
                   If i = CInt(path.Length / 2) Then
                       attachc = CType(pathChars(i), String)
                       attachc = attachc.ToUpper
                   End If

               Next

               Dim result As String = attachc
               result = (result + path.Length.ToString)
               result = (result + intpathtotal.ToString)
               ' The prefix is cached, so later requests reuse it without walking the path again.
               DataCache.SetCache(CacheKey, result)
               Return result
           Else
               Return CType(DataCache.GetCache(CacheKey), String)
           End If
       End Function


       ''' <summary>
       ''' Replaces each known token in the caller's string, since it is passed `ByRef`. `Invoice`,
       ''' `Buyer` and `ItemName` are loaded only when their token appears. Any exception stops the
       ''' replacement, and tokens not yet replaced stay in the text as they are.
       ''' </summary>
       Private Sub ProcessEmailToken(ByRef strContent As String)
           Try
               If (strContent.IndexOf("[PORTALNAME]") >= 0) Then
                   strContent = strContent.Replace("[PORTALNAME]", PortalSettings.PortalName)
               End If

               If (strContent.IndexOf("[INVOICEID]") >= 0) Then
                   strContent = strContent.Replace("[INVOICEID]", Invoice.ItemId.ToString)
               End If

               If (strContent.IndexOf("[PAIDAMOUNT]") >= 0) Then
                   strContent = strContent.Replace("[PAIDAMOUNT]", Gross.ToString)
               End If

               If (strContent.IndexOf("[PAYMENTDATE]") >= 0) Then
                   strContent = strContent.Replace("[PAYMENTDATE]", DateTime.Now.ToString)
               End If
               If (strContent.IndexOf("[CUSTOMERNAME]") >= 0) Then
                   strContent = strContent.Replace("[CUSTOMERNAME]", Buyer.DisplayName)
               End If

               If (strContent.IndexOf("[INVOICEDATE]") >= 0) Then
                   strContent = strContent.Replace("[INVOICEDATE]", Invoice.CreatedDate.ToString)
               End If

               If (strContent.IndexOf("[CUSTOMEREMAIL]") >= 0) Then
                   strContent = strContent.Replace("[CUSTOMEREMAIL]", Buyer.Membership.Email)
               End If

               If (strContent.IndexOf("[ITEMNAME]") >= 0) Then
                   strContent = strContent.Replace("[ITEMNAME]", ItemName)
               End If
           Catch ex As Exception

           End Try
       End Sub

   End Class
