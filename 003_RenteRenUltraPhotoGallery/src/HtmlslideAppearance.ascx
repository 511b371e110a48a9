<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.HtmlslideAppearance" %>
<%@ Register TagPrefix="upg" TagName="ucColorPicker" Src="~/DesktopModules/UltraMediaGallery/ucColorPicker.ascx" %>
<asp:RadioButtonList id="rdoTemplate" runat="server" />
<asp:RadioButtonList id="rdoSlideshow_Mode" runat="server" AutoPostBack="true"><asp:ListItem Value="Image" Selected="True">Image</asp:ListItem><asp:ListItem Value="Freetext">Free text</asp:ListItem></asp:RadioButtonList>
<asp:Panel id="pnlImageSlideshow" runat="server"><asp:DropDownList id="rdoTransition_Image" runat="server" /><asp:DropDownList id="rdoTransition_Caption" runat="server" /></asp:Panel>
<asp:Panel id="pnlFreetextSlideshow" runat="server"><asp:DropDownList id="rdoTransition_Freetext" runat="server" /></asp:Panel>
<asp:DropDownList id="rdoEasing" runat="server"><asp:ListItem Value="swing">Swing</asp:ListItem><asp:ListItem Value="linear">Linear</asp:ListItem></asp:DropDownList>
<asp:DropDownList id="cboMaxSlides" runat="server"><asp:ListItem Value="0">All</asp:ListItem><asp:ListItem Value="5">5</asp:ListItem><asp:ListItem Value="10">10</asp:ListItem><asp:ListItem Value="20">20</asp:ListItem></asp:DropDownList>
<asp:DropDownList id="cboChooseSlides" runat="server"><asp:ListItem Value="First">First</asp:ListItem><asp:ListItem Value="Random">Random</asp:ListItem></asp:DropDownList>
<asp:CheckBox id="chkDoAutoPlay" runat="server" />
<asp:DropDownList id="cboAutoPlay" runat="server"><asp:ListItem Value="True">Yes</asp:ListItem><asp:ListItem Value="False">No</asp:ListItem></asp:DropDownList>
<asp:DropDownList id="cboLoopPlay" runat="server"><asp:ListItem Value="True">Yes</asp:ListItem><asp:ListItem Value="False">No</asp:ListItem></asp:DropDownList>
<asp:CheckBoxList id="chkVisibility" runat="server"><asp:ListItem Value="Title">Title</asp:ListItem><asp:ListItem Value="Description">Description</asp:ListItem><asp:ListItem Value="TakenDate">Date</asp:ListItem><asp:ListItem Value="Link">Link</asp:ListItem></asp:CheckBoxList>
<asp:DropDownList id="cboArrowKey" runat="server"><asp:ListItem Value="Use">Use</asp:ListItem><asp:ListItem Value="DonotUse">Do not use</asp:ListItem></asp:DropDownList>
<asp:DropDownList id="cboMouseOver" runat="server"><asp:ListItem Value="Pause">Pause</asp:ListItem><asp:ListItem Value="None">None</asp:ListItem></asp:DropDownList>
<upg:ucColorPicker id="backgroundColor" runat="server" />
<upg:ucColorPicker id="textColor" runat="server" />
<upg:ucColorPicker id="captionTitleColor" runat="server" />
<asp:DropDownList id="cboTextSize" runat="server"><asp:ListItem Value="10">10</asp:ListItem><asp:ListItem Value="12">12</asp:ListItem><asp:ListItem Value="14">14</asp:ListItem><asp:ListItem Value="16">16</asp:ListItem></asp:DropDownList>
<asp:Button id="btnSave" runat="server" Text="btnSave" />
<asp:Button id="btnCancel" runat="server" Text="btnCancel" />
