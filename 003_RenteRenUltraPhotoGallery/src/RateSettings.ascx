<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.RateSettings" %>
<table class="UMGSettings">
<tr><td>Template</td><td><asp:RadioButton id="rdoDefault" runat="server" GroupName="Template" Text="Default" /><br />
<asp:RadioButton id="rdoCustom" runat="server" GroupName="Template" Text="Custom:" /> <asp:DropDownList id="cboTemplates" runat="server" /></td></tr>
</table>
<asp:RadioButtonList id="optInfo" runat="server" Visible="false" />
<asp:Button id="btnUpdate" runat="server" Text="Update" /> <asp:Button id="btnCancel" runat="server" Text="Cancel" CausesValidation="false" />
