<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.ModuleSettings" %>
<%@ Register TagPrefix="dnn" Namespace="DotNetNuke.UI.UserControls" Assembly="DotNetNuke" %>
<%@ Register TagPrefix="upg" TagName="Header" Src="~/DesktopModules/UltraMediaGallery/Header.ascx" %>
<%@ Register TagPrefix="upg" TagName="ucRolePicker" Src="~/DesktopModules/UltraMediaGallery/ucRolePicker.ascx" %>
<upg:Header id="ctlHeader" runat="server" />
<asp:Panel id="pnlCommunity" runat="server"></asp:Panel>
<asp:Panel id="pnlNoWatermark" runat="server"></asp:Panel>
<asp:Panel id="pnlHasWatermark" runat="server"></asp:Panel>
<asp:CheckBox id="chkAutoSync" runat="server" Text="Auto sync" />
<asp:DropDownList id="cboAutoSync" runat="server"><asp:ListItem Value="0">Never</asp:ListItem><asp:ListItem Value="5">5 minutes</asp:ListItem><asp:ListItem Value="15">15 minutes</asp:ListItem><asp:ListItem Value="60">60 minutes</asp:ListItem></asp:DropDownList>
<asp:TextBox id="txtRootFolder" runat="server" />
<asp:RadioButtonList id="lstProfileProviders" runat="server"><asp:ListItem Value="">DotNetNuke</asp:ListItem></asp:RadioButtonList>
<asp:TextBox id="txtProfileModuleId" runat="server" />
<asp:TextBox id="txtPrice" runat="server" />
<asp:Label id="lblLocked" runat="server" />
<asp:RadioButton id="rdoCommunity" runat="server" GroupName="Mode" Text="Community" />
<asp:RadioButton id="rdoFullFeaturedFlash" runat="server" GroupName="Category" AutoPostBack="true" Text="Full featured flash" />
<asp:RadioButton id="rdoSimpleFlash" runat="server" GroupName="Category" AutoPostBack="true" Text="Simple flash" />
<asp:RadioButton id="rdoHtml" runat="server" GroupName="Category" AutoPostBack="true" Text="Html" />
<asp:RadioButtonList id="rdoPresentations" runat="server" DataTextField="Name" DataValueField="ItemId" AutoPostBack="true" />
<asp:RadioButtonList id="rdoHtmlPresentations" runat="server" DataTextField="Name" DataValueField="Name" />
<asp:Button id="btnUpdate" runat="server" Text="Update" />
<asp:Button id="btnCancel" runat="server" Text="Cancel" CausesValidation="false" />
<asp:Button id="btnAmazonS3" runat="server" Text="Amazon s3" />
<asp:Button id="btnUploadWatermark" runat="server" Text="Upload watermark" />
<asp:CheckBox id="chkPopupVisibility" runat="server" Text="Popup visibility" />
<table id="tblGeneralSettings" runat="server"><tr><td></td></tr></table>
<asp:DropDownList id="cboModuleUserQuota" runat="server"><asp:ListItem Value="0">Unlimited</asp:ListItem><asp:ListItem Value="10">10</asp:ListItem><asp:ListItem Value="20">20</asp:ListItem><asp:ListItem Value="50">50</asp:ListItem><asp:ListItem Value="100">100</asp:ListItem></asp:DropDownList>
<asp:DropDownList id="cboModuleGalleryQuota" runat="server"><asp:ListItem Value="0">Unlimited</asp:ListItem><asp:ListItem Value="100">100</asp:ListItem><asp:ListItem Value="1000">1000</asp:ListItem></asp:DropDownList>
<asp:CheckBox id="chkShowCopyright" runat="server" Text="Show copyright" />
<asp:DropDownList id="cboPaymentProcessers" runat="server"><asp:ListItem Value="PayPal">PayPal</asp:ListItem></asp:DropDownList>
<asp:TextBox id="txtProcesserId" runat="server" />
<asp:TextBox id="txtOrderNotification" runat="server" />
<asp:DropDownList id="cboCurrency" runat="server"><asp:ListItem Value="USD">USD</asp:ListItem><asp:ListItem Value="EUR">EUR</asp:ListItem><asp:ListItem Value="GBP">GBP</asp:ListItem><asp:ListItem Value="AUD">AUD</asp:ListItem><asp:ListItem Value="CAD">CAD</asp:ListItem><asp:ListItem Value="JPY">JPY</asp:ListItem></asp:DropDownList>
<dnn:SectionHeadControl id="dshAdvancedOptions" runat="server" />
<table id="tblAdvancedOptions" runat="server"><tr><td></td></tr></table>
<asp:CheckBox id="chkSellSinglePhoto" runat="server" Text="Sell single photo" />
<asp:TextBox id="txtAlbumLogoWidth" runat="server" />
<asp:TextBox id="txtAlbumLogoHeight" runat="server" />
<asp:CheckBox id="chkViewPermission" runat="server" Text="View permission" />
<asp:RangeValidator id="RangeValidator19" runat="server" ControlToValidate="txtGalleryWidth" Type="Integer" MinimumValue="-1" MaximumValue="5000" Display="Dynamic" ErrorMessage="*" />
<asp:RangeValidator id="RangeValidator20" runat="server" ControlToValidate="txtGalleryHeight" Type="Integer" MinimumValue="-1" MaximumValue="5000" Display="Dynamic" ErrorMessage="*" />
<asp:TextBox id="txtGalleryWidth" runat="server" />
<asp:CheckBox id="chkUseOriginalFile" runat="server" Text="Use original file" />
<asp:CheckBox id="chkLinkOriginalFile" runat="server" Text="Link original file" />
<asp:CheckBox id="chkShowLicenseScreen" runat="server" Text="Show license screen" />
<asp:DropDownList id="cboFirstSortingField" runat="server"><asp:ListItem Value="CreatedDate">Created Date</asp:ListItem><asp:ListItem Value="TakenDate">Taken Date</asp:ListItem><asp:ListItem Value="Title">Title</asp:ListItem><asp:ListItem Value="FileName">File Name</asp:ListItem><asp:ListItem Value="Description">Description</asp:ListItem><asp:ListItem Value="Numeric">Numeric</asp:ListItem></asp:DropDownList>
<asp:DropDownList id="cboSecondSortingField" runat="server"><asp:ListItem Value="Disabled">Disabled</asp:ListItem><asp:ListItem Value="CreatedDate">Created Date</asp:ListItem><asp:ListItem Value="TakenDate">Taken Date</asp:ListItem><asp:ListItem Value="Title">Title</asp:ListItem><asp:ListItem Value="FileName">File Name</asp:ListItem><asp:ListItem Value="Description">Description</asp:ListItem><asp:ListItem Value="Numeric">Numeric</asp:ListItem></asp:DropDownList>
<asp:DropDownList id="cboThirdSortingField" runat="server"><asp:ListItem Value="Disabled">Disabled</asp:ListItem><asp:ListItem Value="CreatedDate">Created Date</asp:ListItem><asp:ListItem Value="TakenDate">Taken Date</asp:ListItem><asp:ListItem Value="Title">Title</asp:ListItem><asp:ListItem Value="FileName">File Name</asp:ListItem><asp:ListItem Value="Description">Description</asp:ListItem><asp:ListItem Value="Numeric">Numeric</asp:ListItem></asp:DropDownList>
<asp:DropDownList id="cboOrder" runat="server"><asp:ListItem Value="Ascending">Ascending</asp:ListItem><asp:ListItem Value="Descending">Descending</asp:ListItem></asp:DropDownList>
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
<asp:DropDownList id="cboWatermarkPosition" runat="server"><asp:ListItem Value="UpperLeft">Upper Left</asp:ListItem><asp:ListItem Value="UpperRight">Upper Right</asp:ListItem><asp:ListItem Value="Center">Center</asp:ListItem><asp:ListItem Value="LowerLeft">Lower Left</asp:ListItem><asp:ListItem Value="LowerRight">Lower Right</asp:ListItem></asp:DropDownList>
<input type="file" id="fileWatermark" runat="server" />
<asp:RadioButton id="rdoNormal" runat="server" GroupName="Mode" Text="Normal" />
<asp:RadioButton id="rdoPersonalGallery" runat="server" GroupName="Mode" Text="Personal gallery" />
<asp:RadioButton id="rdoProfileIntegration" runat="server" GroupName="Mode" Text="Profile integration" />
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
<asp:DropDownList id="cboMaxAlbums" runat="server"><asp:ListItem Value="0">Unlimited</asp:ListItem><asp:ListItem Value="1">1</asp:ListItem><asp:ListItem Value="3">3</asp:ListItem><asp:ListItem Value="5">5</asp:ListItem><asp:ListItem Value="10">10</asp:ListItem><asp:ListItem Value="20">20</asp:ListItem></asp:DropDownList>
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
<asp:DropDownList id="cboDefaultUpload" runat="server"><asp:ListItem Value="ClassicUpload">Classic Upload</asp:ListItem><asp:ListItem Value="ChooseFile">Choose File</asp:ListItem><asp:ListItem Value="AddFromURL">Add From URL</asp:ListItem><asp:ListItem Value="AddFromHTML">Add From HTML</asp:ListItem><asp:ListItem Value="CopyAndPaste">Copy And Paste</asp:ListItem></asp:DropDownList>
