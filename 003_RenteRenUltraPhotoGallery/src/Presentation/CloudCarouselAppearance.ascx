<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.Presentation.CloudCarouselAppearance" %>
<asp:CheckBox id="chkbackground" runat="server" />
<asp:CheckBox id="chkmouseWheel" runat="server" />
<asp:CheckBox id="chkbringToFront" runat="server" />
<asp:DropDownList id="clickEvent" runat="server"><asp:ListItem Value="lightbox">Lightbox</asp:ListItem><asp:ListItem Value="link">Link</asp:ListItem><asp:ListItem Value="rawfile">Download</asp:ListItem><asp:ListItem Value="none">None</asp:ListItem></asp:DropDownList>
<asp:DropDownList id="minScale" runat="server"><asp:ListItem Value="0.3">0.3</asp:ListItem><asp:ListItem Value="0.5">0.5</asp:ListItem><asp:ListItem Value="0.7">0.7</asp:ListItem></asp:DropDownList>
<asp:DropDownList id="reflHeight" runat="server"><asp:ListItem Value="0">0</asp:ListItem><asp:ListItem Value="20">20</asp:ListItem><asp:ListItem Value="40">40</asp:ListItem></asp:DropDownList>
<asp:DropDownList id="reflGap" runat="server"><asp:ListItem Value="0">0</asp:ListItem><asp:ListItem Value="2">2</asp:ListItem><asp:ListItem Value="5">5</asp:ListItem></asp:DropDownList>
<asp:DropDownList id="reflOpacity" runat="server"><asp:ListItem Value="0.3">0.3</asp:ListItem><asp:ListItem Value="0.5">0.5</asp:ListItem><asp:ListItem Value="0.8">0.8</asp:ListItem></asp:DropDownList>
<asp:TextBox id="xPos" runat="server" />
<asp:TextBox id="yPos" runat="server" />
<asp:TextBox id="xRadius" runat="server" />
<asp:TextBox id="yRadius" runat="server" />
<asp:DropDownList id="speed" runat="server"><asp:ListItem Value="0.1">0.1</asp:ListItem><asp:ListItem Value="0.2">0.2</asp:ListItem><asp:ListItem Value="0.3">0.3</asp:ListItem></asp:DropDownList>
<asp:DropDownList id="autoRotate" runat="server"><asp:ListItem Value="no">No</asp:ListItem><asp:ListItem Value="left">Left</asp:ListItem><asp:ListItem Value="right">Right</asp:ListItem></asp:DropDownList>
<asp:DropDownList id="autoRotateDelay" runat="server"><asp:ListItem Value="1000">1000</asp:ListItem><asp:ListItem Value="1500">1500</asp:ListItem><asp:ListItem Value="3000">3000</asp:ListItem></asp:DropDownList>
<asp:LinkButton id="cmdUpdate" runat="server" Text="cmdUpdate" />
<asp:LinkButton id="cmdCancel" runat="server" Text="cmdCancel" />
