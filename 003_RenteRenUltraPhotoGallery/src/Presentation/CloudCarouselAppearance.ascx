<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.Presentation.CloudCarouselAppearance" %>
<asp:CheckBox id="chkbackground" runat="server" />
<asp:CheckBox id="chkmouseWheel" runat="server" />
<asp:CheckBox id="chkbringToFront" runat="server" />
<asp:DropDownList id="clickEvent" runat="server" />
<asp:DropDownList id="minScale" runat="server" />
<asp:DropDownList id="reflHeight" runat="server" />
<asp:DropDownList id="reflGap" runat="server" />
<asp:DropDownList id="reflOpacity" runat="server" />
<asp:TextBox id="xPos" runat="server" />
<asp:TextBox id="yPos" runat="server" />
<asp:TextBox id="xRadius" runat="server" />
<asp:TextBox id="yRadius" runat="server" />
<asp:DropDownList id="speed" runat="server" />
<asp:DropDownList id="autoRotate" runat="server" />
<asp:DropDownList id="autoRotateDelay" runat="server" />
<asp:LinkButton id="cmdUpdate" runat="server" Text="cmdUpdate" />
<asp:LinkButton id="cmdCancel" runat="server" Text="cmdCancel" />
