Imports DotNetNuke.Services.Localization
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Namespace ArticleDetailControls

    ''' <summary>
    ''' Email action link. It builds the client functions that show, hide and send the email panel,
    ''' and it loads the bundled jQuery copy (PFPu.jQ) that the other action-link scripts call.
    ''' </summary>
    Public Class ActionLinksEmail
        Inherits PFDetailUserControl

        Protected pnlEmail As HtmlControl
        Protected imgEmail As HtmlImage
        Protected linkEmail As Label
        Protected lblRequiredFields As Label
        Protected lblFromAddress As Label
        Protected lblToAddress As Label
        Protected lblMessage As Label
        Protected error_Email As Label

        Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)
            LoadData()
        End Sub

        ''' <summary>
        ''' This runs on every load, postbacks included, so the script and the localized labels are
        ''' rebuilt on each request.
        ''' </summary>
        Public Overrides Sub LoadData()
            Dim strScript As String = "/* SHOW THE EMAIL PANEL */ " & vbCrLf & _
                    "function showEmailPanel() { " & vbCrLf & _
                    "document.getElementById(""" & pnlEmail.ClientID & """).className = ""email_form""; " & vbCrLf & _
                    "//SHARE THIS " & vbCrLf & _
                    "//stcloseWidget(); " & vbCrLf & _
                    "document.getElementById(""tbFromAddress"").focus();" & vbCrLf & _
                    "} " & vbCrLf & _
                    "/* HIDE THE EMAIL PANEL */ " & vbCrLf & _
                    "function hideEmailPanel() { " & vbCrLf & _
                    "document.getElementById(""" & pnlEmail.ClientID & """).className = ""email_form hidden""; " & vbCrLf & _
                    "}" & vbCrLf & vbCrLf & _
                    "function sendemail()" & vbCrLf & _
                    "{" & vbCrLf & _
                    "if(validateEmail(document.getElementById(""tbFromAddress"").value) && validateEmail(document.getElementById(""tbToAddress"").value)){" & vbCrLf & _
                    "document.getElementById(""" & error_Email.ClientID & """).innerHTML =""""" & ";" & vbCrLf & _
                    "var getUrl = '" & ResolveUrl(Common.PathToArticleDetail + "Controls/EmailHandler.aspx") & "'; PFPu.jQ.get(getUrl, { to: document.getElementById(""tbToAddress"").value, from: document.getElementById(""tbFromAddress"").value, msg: document.getElementById(""tbMessage"").value, ArticleID: " & ArticleID.ToString & ", TabID: " & TabId.ToString & " }, null );hideEmailPanel();" & vbCrLf & _
                    "document.getElementById(""tbToAddress"").value='';" & vbCrLf & _
                    "document.getElementById(""tbFromAddress"").value='';" & vbCrLf & _
                    "document.getElementById(""tbMessage"").value='';" & vbCrLf & _
                    "}" & vbCrLf & _
                    "else" & vbCrLf & _
                    "{" & vbCrLf & _
                    "document.getElementById(""" & error_Email.ClientID & """).innerHTML =""" + DotNetNuke.Services.Localization.Localization.GetString("error_Email", LocalResourceFile) + """;" & vbCrLf & _
                    "}" & vbCrLf & _
                    "}" & vbCrLf & vbCrLf & _
                    "function validateEmail(elementValue){  " & vbCrLf & _
                    "var emailPattern = /^[a-zA-Z0-9._-]+@[a-zA-Z0-9.-]+\.[a-zA-Z]{2,4}$/;  " & vbCrLf & _
                    "return emailPattern.test(elementValue);" & vbCrLf & _
                    "}"


            ' A second registration with the Page type and the key "email" is ignored. With two
            ' instances on one page, only the first instance's ClientIDs reach the script.
            Page.ClientScript.RegisterClientScriptBlock(GetType(Page), "email", strScript, True)

            ' The jQuery set is added once per page, and its parts must stay in this order. The
            ' first block saves any jQuery already on the page, the includes load the bundled
            ' jQuery and its plugins, and the last block moves the bundled copy to PFPu.jQ with
            ' noConflict(true). It then restores the page's own jQuery, or keeps the bundled one
            ' as jQuery if the page had none.
            If Not Page.ClientScript.IsClientScriptBlockRegistered("jQueryNoConflictPFPu1") Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Page), "jQueryNoConflictPFPu1", "var tempPFPu = {}; if(typeof jQuery != 'undefined'){tempPFPu.jQ=jQuery;}", True)
                Page.ClientScript.RegisterClientScriptInclude("jqueryPFPu", ResolveUrl("~/DesktopModules/Ralroriopublish/Resources/scripts/jquery-1.3.2.min.js"))
                Page.ClientScript.RegisterClientScriptInclude("jqueryscrollPFPu", ResolveUrl("~/DesktopModules/Ralroriopublish/Resources/scripts/jquery.scrollable.js"))
                Page.ClientScript.RegisterClientScriptInclude("modalPFPu", ResolveUrl("~/DesktopModules/RalroRioPublish/Resources/scripts/modal.js"))
                Page.ClientScript.RegisterClientScriptInclude("imageResize", ResolveUrl(Common.PathToResources & "scripts/slideshow/imageResize.js"))
                Page.ClientScript.RegisterClientScriptBlock(GetType(Page), "jQueryNoConflictPFPu2", "if(typeof tempPFPu.jQ == 'undefined'){tempPFPu.jQ=jQuery.noConflict();} var PFPu = {}; PFPu.jQ =jQuery.noConflict(true); jQuery = tempPFPu.jQ;", True)
            End If
            ' The icon and labels come from the shared LocalResourceFile.
            imgEmail.Src = ResolveUrl(Common.PathToArticleDetail & "Controls/images/email_icon.gif")
            linkEmail.Text = DotNetNuke.Services.Localization.Localization.GetString("linkEmail", LocalResourceFile)
            lblRequiredFields.Text = DotNetNuke.Services.Localization.Localization.GetString("lblRequiredFields", LocalResourceFile)
            lblFromAddress.Text = DotNetNuke.Services.Localization.Localization.GetString("lblFromAddress", LocalResourceFile)
            lblToAddress.Text = DotNetNuke.Services.Localization.Localization.GetString("lblToAddress", LocalResourceFile)
            lblMessage.Text = DotNetNuke.Services.Localization.Localization.GetString("lblMessage", LocalResourceFile)
        End Sub

    End Class

End Namespace
