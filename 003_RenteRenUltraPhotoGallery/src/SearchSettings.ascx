<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.SearchSettings" %>
<table class="UMGSettings">
<tr><td>Gallery</td><td><asp:DropDownList id="cboModules" runat="server" /></td></tr>
<tr><td>Match</td><td><asp:RadioButton id="rdoString" runat="server" GroupName="SearchMode" Text="Any text" /> <asp:RadioButton id="rdoWord" runat="server" GroupName="SearchMode" Text="Whole words" /></td></tr>
<tr id="trResultsMode" runat="server"><td>Results open</td><td><asp:RadioButton id="rdoChosenPresentation" runat="server" GroupName="ResultsMode" Text="In the gallery" /> <asp:RadioButton id="rdoLightbox" runat="server" GroupName="ResultsMode" Text="In the lightbox" /></td></tr>
</table>
<asp:Button id="btnUpdate" runat="server" Text="Update" /> <asp:Button id="btnCancel" runat="server" Text="Cancel" CausesValidation="false" />
