<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.HtmlslideAppearance" %>
<%@ Register TagPrefix="upg" TagName="ucColorPicker" Src="~/DesktopModules/UltraMediaGallery/ucColorPicker.ascx" %>
<table>
<tr><td>Template</td><td><asp:RadioButtonList id="rdoTemplate" runat="server" /></td></tr>
<tr><td>Slideshow mode</td><td><asp:RadioButtonList id="rdoSlideshow_Mode" runat="server" AutoPostBack="true"><asp:ListItem Value="Image" Selected="True">Image</asp:ListItem><asp:ListItem Value="Freetext">Free text</asp:ListItem></asp:RadioButtonList></td></tr>
</table>
<asp:Panel id="pnlImageSlideshow" runat="server"><table>
<tr><td>Image transition</td><td><asp:DropDownList id="rdoTransition_Image" runat="server" /></td></tr>
<tr><td>Caption transition</td><td><asp:DropDownList id="rdoTransition_Caption" runat="server" /></td></tr>
</table></asp:Panel>
<asp:Panel id="pnlFreetextSlideshow" runat="server"><table>
<tr><td>Text transition</td><td><asp:DropDownList id="rdoTransition_Freetext" runat="server" /></td></tr>
</table></asp:Panel>
<table>
<tr><td>Easing</td><td><asp:DropDownList id="rdoEasing" runat="server"><asp:ListItem Value="swing">Swing</asp:ListItem><asp:ListItem Value="linear">Linear</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>Number of slides</td><td><asp:DropDownList id="cboMaxSlides" runat="server"><asp:ListItem Value="0">All</asp:ListItem><asp:ListItem Value="5">5</asp:ListItem><asp:ListItem Value="10">10</asp:ListItem><asp:ListItem Value="20">20</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>Slides shown</td><td><asp:DropDownList id="cboChooseSlides" runat="server"><asp:ListItem Value="First">First</asp:ListItem><asp:ListItem Value="Random">Random</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>Play automatically</td><td><asp:CheckBox id="chkDoAutoPlay" runat="server" /></td></tr>
<tr><td>Start playing on load</td><td><asp:DropDownList id="cboAutoPlay" runat="server"><asp:ListItem Value="True">Yes</asp:ListItem><asp:ListItem Value="False">No</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>Loop</td><td><asp:DropDownList id="cboLoopPlay" runat="server"><asp:ListItem Value="True">Yes</asp:ListItem><asp:ListItem Value="False">No</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>Show with each slide</td><td><asp:CheckBoxList id="chkVisibility" runat="server"><asp:ListItem Value="Title">Title</asp:ListItem><asp:ListItem Value="Description">Description</asp:ListItem><asp:ListItem Value="TakenDate">Date</asp:ListItem><asp:ListItem Value="Link">Link</asp:ListItem></asp:CheckBoxList></td></tr>
<tr><td>Arrow keys and mouse wheel</td><td><asp:DropDownList id="cboArrowKey" runat="server"><asp:ListItem Value="Use">Use</asp:ListItem><asp:ListItem Value="DonotUse">Do not use</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>When the mouse is over a slide</td><td><asp:DropDownList id="cboMouseOver" runat="server"><asp:ListItem Value="Pause">Pause</asp:ListItem><asp:ListItem Value="None">None</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>Background color</td><td><upg:ucColorPicker id="backgroundColor" runat="server" /></td></tr>
<tr><td>Text color</td><td><upg:ucColorPicker id="textColor" runat="server" /></td></tr>
<tr><td>Title color</td><td><upg:ucColorPicker id="captionTitleColor" runat="server" /></td></tr>
<tr><td>Text size (pixels)</td><td><asp:DropDownList id="cboTextSize" runat="server"><asp:ListItem Value="10">10</asp:ListItem><asp:ListItem Value="12">12</asp:ListItem><asp:ListItem Value="14">14</asp:ListItem><asp:ListItem Value="16">16</asp:ListItem></asp:DropDownList></td></tr>
</table>
<asp:Button id="btnSave" runat="server" Text="Save" />
<asp:Button id="btnCancel" runat="server" Text="Cancel" />
