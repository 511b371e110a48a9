<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.Presentation.ThreeDCarouselAppearance" %>
<asp:LinkButton id="cmdUpdate" runat="server" Text="cmdUpdate" />
<asp:LinkButton id="cmdCancel" runat="server" Text="cmdCancel" />
<asp:LinkButton id="cmdLoadDefault" runat="server" Text="cmdLoadDefault" />
<table id="tblContainer" runat="server"><tr><td></td></tr></table>
<asp:LinkButton id="cmdSaveAsDefault" runat="server" Text="cmdSaveAsDefault" />
<asp:Image id="imgLogo" runat="server" />
<asp:LinkButton id="cmdRemoveLogo" runat="server" Text="cmdRemoveLogo" />
<input type="file" id="fileLogo" runat="server" />
<asp:Label id="lblbackground" runat="server" />
<input type="file" id="fileBackground" runat="server" />
<asp:LinkButton id="cmdRemoveBackground" runat="server" Text="cmdRemoveBackground" />
<asp:DropDownList id="onClick" runat="server" />
