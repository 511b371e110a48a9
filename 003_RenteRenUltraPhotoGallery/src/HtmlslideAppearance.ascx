<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.HtmlslideAppearance" %>
<%@ Register TagPrefix="upg" TagName="ucColorPicker" Src="~/DesktopModules/UltraMediaGallery/ucColorPicker.ascx" %>
<asp:RadioButtonList id="rdoTemplate" runat="server" />
<asp:RadioButtonList id="rdoSlideshow_Mode" runat="server" />
<asp:Panel id="pnlImageSlideshow" runat="server"></asp:Panel>
<asp:Panel id="pnlFreetextSlideshow" runat="server"></asp:Panel>
<asp:DropDownList id="rdoTransition_Image" runat="server" />
<asp:DropDownList id="rdoTransition_Caption" runat="server" />
<asp:DropDownList id="rdoTransition_Freetext" runat="server" />
<asp:DropDownList id="rdoEasing" runat="server" />
<asp:DropDownList id="cboMaxSlides" runat="server" />
<asp:DropDownList id="cboChooseSlides" runat="server" />
<asp:CheckBox id="chkDoAutoPlay" runat="server" />
<asp:DropDownList id="cboAutoPlay" runat="server" />
<asp:DropDownList id="cboLoopPlay" runat="server" />
<asp:CheckBoxList id="chkVisibility" runat="server" />
<asp:DropDownList id="cboArrowKey" runat="server" />
<asp:DropDownList id="cboMouseOver" runat="server" />
<upg:ucColorPicker id="backgroundColor" runat="server" />
<upg:ucColorPicker id="textColor" runat="server" />
<upg:ucColorPicker id="captionTitleColor" runat="server" />
<asp:DropDownList id="cboTextSize" runat="server" />
<asp:Button id="btnSave" runat="server" Text="btnSave" />
<asp:Button id="btnCancel" runat="server" Text="btnCancel" />
