<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.Presentation.CloudCarouselAppearance" %>
<table>
<tr><td>First photo as background</td><td><asp:CheckBox id="chkbackground" runat="server" /></td></tr>
<tr><td>Turn with the mouse wheel</td><td><asp:CheckBox id="chkmouseWheel" runat="server" /></td></tr>
<tr><td>Bring a clicked photo to the front</td><td><asp:CheckBox id="chkbringToFront" runat="server" /></td></tr>
<tr><td>When a photo is clicked</td><td><asp:DropDownList id="clickEvent" runat="server"><asp:ListItem Value="lightbox">Lightbox</asp:ListItem><asp:ListItem Value="link">Link</asp:ListItem><asp:ListItem Value="rawfile">Download</asp:ListItem><asp:ListItem Value="none">None</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>Scale of the farthest photo</td><td><asp:DropDownList id="minScale" runat="server"><asp:ListItem Value="0.3">0.3</asp:ListItem><asp:ListItem Value="0.5">0.5</asp:ListItem><asp:ListItem Value="0.7">0.7</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>Reflection height (pixels)</td><td><asp:DropDownList id="reflHeight" runat="server"><asp:ListItem Value="0">0</asp:ListItem><asp:ListItem Value="20">20</asp:ListItem><asp:ListItem Value="40">40</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>Gap above the reflection (pixels)</td><td><asp:DropDownList id="reflGap" runat="server"><asp:ListItem Value="0">0</asp:ListItem><asp:ListItem Value="2">2</asp:ListItem><asp:ListItem Value="5">5</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>Reflection opacity</td><td><asp:DropDownList id="reflOpacity" runat="server"><asp:ListItem Value="0.3">0.3</asp:ListItem><asp:ListItem Value="0.5">0.5</asp:ListItem><asp:ListItem Value="0.8">0.8</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>Center from the left (pixels, empty: middle)</td><td><asp:TextBox id="xPos" runat="server" /></td></tr>
<tr><td>Center from the top (pixels, empty: middle)</td><td><asp:TextBox id="yPos" runat="server" /></td></tr>
<tr><td>Horizontal radius (pixels)</td><td><asp:TextBox id="xRadius" runat="server" /></td></tr>
<tr><td>Vertical radius (pixels)</td><td><asp:TextBox id="yRadius" runat="server" /></td></tr>
<tr><td>Turning speed</td><td><asp:DropDownList id="speed" runat="server"><asp:ListItem Value="0.1">0.1</asp:ListItem><asp:ListItem Value="0.2">0.2</asp:ListItem><asp:ListItem Value="0.3">0.3</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>Turn by itself</td><td><asp:DropDownList id="autoRotate" runat="server"><asp:ListItem Value="no">No</asp:ListItem><asp:ListItem Value="left">Left</asp:ListItem><asp:ListItem Value="right">Right</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>Time between turns (milliseconds)</td><td><asp:DropDownList id="autoRotateDelay" runat="server"><asp:ListItem Value="1000">1000</asp:ListItem><asp:ListItem Value="1500">1500</asp:ListItem><asp:ListItem Value="3000">3000</asp:ListItem></asp:DropDownList></td></tr>
</table>
<asp:LinkButton id="cmdUpdate" runat="server" Text="Update" />
<asp:LinkButton id="cmdCancel" runat="server" Text="Cancel" />
