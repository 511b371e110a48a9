<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.ModuleSettings" %>
<%@ Register TagPrefix="dnn" Namespace="DotNetNuke.UI.UserControls" Assembly="DotNetNuke" %>
<%@ Register TagPrefix="upg" TagName="Header" Src="~/DesktopModules/UltraMediaGallery/Header.ascx" %>
<%@ Register TagPrefix="upg" TagName="ucRolePicker" Src="~/DesktopModules/UltraMediaGallery/ucRolePicker.ascx" %>
<upg:Header id="ctlHeader" runat="server" />
<asp:Panel id="pnlCommunity" runat="server"></asp:Panel>
<asp:Panel id="pnlNoWatermark" runat="server"></asp:Panel>
<asp:Panel id="pnlHasWatermark" runat="server"></asp:Panel>
<asp:CheckBox id="chkAutoSync" runat="server" Text="Auto sync" />
<asp:DropDownList id="cboAutoSync" runat="server" />
<asp:TextBox id="txtRootFolder" runat="server" />
<asp:RadioButtonList id="lstProfileProviders" runat="server" />
<asp:TextBox id="txtProfileModuleId" runat="server" />
<asp:TextBox id="txtPrice" runat="server" />
<asp:Label id="lblLocked" runat="server" />
<asp:RadioButton id="rdoCommunity" runat="server" Text="Community" />
<asp:RadioButton id="rdoFullFeaturedFlash" runat="server" Text="Full featured flash" />
<asp:RadioButton id="rdoSimpleFlash" runat="server" Text="Simple flash" />
<asp:RadioButton id="rdoHtml" runat="server" Text="Html" />
<asp:RadioButtonList id="rdoPresentations" runat="server" />
<asp:RadioButtonList id="rdoHtmlPresentations" runat="server" />
<asp:Button id="btnUpdate" runat="server" Text="Update" />
<asp:Button id="btnCancel" runat="server" Text="Cancel" CausesValidation="false" />
<asp:Button id="btnAmazonS3" runat="server" Text="Amazon s3" />
<asp:Button id="btnUploadWatermark" runat="server" Text="Upload watermark" />
<asp:CheckBox id="chkPopupVisibility" runat="server" Text="Popup visibility" />
<table id="tblGeneralSettings" runat="server"><tr><td></td></tr></table>
<asp:DropDownList id="cboModuleUserQuota" runat="server" />
<asp:DropDownList id="cboModuleGalleryQuota" runat="server" />
<asp:CheckBox id="chkShowCopyright" runat="server" Text="Show copyright" />
<asp:DropDownList id="cboPaymentProcessers" runat="server" />
<asp:TextBox id="txtProcesserId" runat="server" />
<asp:TextBox id="txtOrderNotification" runat="server" />
<asp:DropDownList id="cboCurrency" runat="server" />
<dnn:SectionHeadControl id="dshAdvancedOptions" runat="server" />
<table id="tblAdvancedOptions" runat="server"><tr><td></td></tr></table>
<asp:CheckBox id="chkSellSinglePhoto" runat="server" Text="Sell single photo" />
<asp:TextBox id="txtAlbumLogoWidth" runat="server" />
<asp:TextBox id="txtAlbumLogoHeight" runat="server" />
<asp:CheckBox id="chkViewPermission" runat="server" Text="View permission" />
<!-- TODO RangeValidator RangeValidator19 -->
<!-- TODO RangeValidator RangeValidator20 -->
<asp:TextBox id="txtGalleryWidth" runat="server" />
<asp:CheckBox id="chkUseOriginalFile" runat="server" Text="Use original file" />
<asp:CheckBox id="chkLinkOriginalFile" runat="server" Text="Link original file" />
<asp:CheckBox id="chkShowLicenseScreen" runat="server" Text="Show license screen" />
<asp:DropDownList id="cboFirstSortingField" runat="server" />
<asp:DropDownList id="cboSecondSortingField" runat="server" />
<asp:DropDownList id="cboThirdSortingField" runat="server" />
<asp:DropDownList id="cboOrder" runat="server" />
<asp:Button id="btnResortAll" runat="server" Text="Resort all" />
<asp:DropDownList id="lstDirectories" runat="server" />
<asp:TextBox id="txtThumbnailWidth" runat="server" />
<asp:TextBox id="txtThumbnailHeight" runat="server" />
<asp:TextBox id="txtRefreshInterval" runat="server" />
<asp:DropDownList id="dboPresentation" runat="server" />
<asp:TextBox id="txtGalleryHeight" runat="server" />
<asp:TextBox id="txtPhotoCount" runat="server" />
<asp:CheckBox id="chkShowLinkedDownload" runat="server" Text="Show linked download" />
<asp:HyperLink id="lnkOrder" runat="server" Text="Order" />
<asp:Label id="lblMessage" runat="server" />
<asp:Label id="lblWatermark" runat="server" />
<asp:LinkButton id="cmdRemoveWatermark" runat="server" Text="Remove watermark" CausesValidation="false" />
<asp:DropDownList id="cboWatermarkPosition" runat="server" />
<input type="file" id="fileWatermark" runat="server" />
<asp:RadioButton id="rdoNormal" runat="server" Text="Normal" />
<asp:RadioButton id="rdoPersonalGallery" runat="server" Text="Personal gallery" />
<asp:RadioButton id="rdoProfileIntegration" runat="server" Text="Profile integration" />
<asp:TextBox id="txtUserKey" runat="server" />
<upg:ucRolePicker id="RolePicker1" runat="server" />
<upg:ucRolePicker id="RolePicker2" runat="server" />
<upg:ucRolePicker id="RolePicker3" runat="server" />
<asp:CheckBox id="chkEncryptUserID" runat="server" Text="Encrypt user id" />
<asp:DropDownList id="cboDataSource" runat="server" />
<asp:Panel id="pnlNormalSettings" runat="server"></asp:Panel>
<asp:Panel id="pnlPersonalGallerySettings" runat="server"></asp:Panel>
<asp:Panel id="pnlProfileSettings" runat="server"></asp:Panel>
<asp:CheckBox id="chkFixedThumbnailSize" runat="server" Text="Fixed thumbnail size" />
<asp:DropDownList id="cboMaxAlbums" runat="server" />
<asp:TextBox id="txtPicnikAPIKey" runat="server" />
<asp:TextBox id="txtGoogleMapsAPIKey" runat="server" />
<asp:CheckBox id="chkUVGIntegration" runat="server" Text="Uvgintegration" />
<asp:CheckBox id="chkActiveSocialIntegration" runat="server" Text="Active social integration" />
<asp:TextBox id="txtActiveSocialAPIKey" runat="server" />
<asp:Label id="lblRssFeed" runat="server" />
<asp:Label id="lblEmbedCode" runat="server" />
<asp:Label id="lblQuotaApplyTo" runat="server" />
<upg:ucRolePicker id="ucQuotaExclude" runat="server" />
<asp:CheckBox id="chkSetPermissionByUser" runat="server" Text="Set permission by user" />
<asp:HyperLink id="lnkSeeDifference" runat="server" Text="See difference" />
<asp:CheckBox id="chkSupportImages" runat="server" Text="Support images" />
<asp:CheckBox id="chkSupportVideos" runat="server" Text="Support videos" />
<asp:CheckBox id="chkSupportAudios" runat="server" Text="Support audios" />
<asp:CheckBox id="chkSupportFlashs" runat="server" Text="Support flashs" />
<asp:DropDownList id="cboDefaultUpload" runat="server" />
