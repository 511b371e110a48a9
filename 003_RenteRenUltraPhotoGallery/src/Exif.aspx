<%@ Page Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.Exif" %>
<!DOCTYPE html>
<html><head runat="server"><title>EXIF</title></head>
<body><form id="Form1" runat="server">
<asp:Button id="Button1" runat="server" Text="Information" OnClientClick="document.getElementById('tblBasic').style.display='';document.getElementById('tblExif').style.display='none';return false;" />
<asp:Button id="Button2" runat="server" Text="EXIF" OnClientClick="document.getElementById('tblBasic').style.display='none';document.getElementById('tblExif').style.display='';return false;" />
<asp:Button id="Button3" runat="server" Text="Close" OnClientClick="window.close();return false;" />
<div><asp:Image id="imgLarge" runat="server" Style="max-width:400px" /></div>
<table id="tblBasic" runat="server">
<tr><td class="SubHead">Title</td><td class="Normal"><asp:Label id="lblTitle" runat="server" /></td></tr>
<tr><td class="SubHead">Description</td><td class="Normal"><asp:Label id="lblDescription" runat="server" /></td></tr>
<tr><td class="SubHead">Author</td><td class="Normal"><asp:Label id="lblCreator" runat="server" /></td></tr>
<tr><td class="SubHead">Added</td><td class="Normal"><asp:Label id="lblCreatedDate" runat="server" /></td></tr>
</table>
<table id="tblExif" runat="server">
<tr><td class="SubHead"><asp:Label id="Label1" runat="server" resourcekey="EquipMake" /></td><td class="Normal"><asp:Label id="lblEquipMake" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label2" runat="server" resourcekey="EquipModel" /></td><td class="Normal"><asp:Label id="lblEquipModel" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label3" runat="server" resourcekey="Orientation" /></td><td class="Normal"><asp:Label id="lblOrientation" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label4" runat="server" resourcekey="Orientation" /></td><td class="Normal"><asp:Label id="lblExifOrientation" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label5" runat="server" resourcekey="XResolution" /></td><td class="Normal"><asp:Label id="lblExifXResolution" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label6" runat="server" resourcekey="YResolution" /></td><td class="Normal"><asp:Label id="lblExifYResolution" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label7" runat="server" resourcekey="ExposureTime" /></td><td class="Normal"><asp:Label id="lblExifExposureTime" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label8" runat="server" resourcekey="ColorSpace" /></td><td class="Normal"><asp:Label id="lblExifColorSpace" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label9" runat="server" resourcekey="ShutterSpeed" /></td><td class="Normal"><asp:Label id="lblExifShutterSpeed" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label10" runat="server" resourcekey="Aperture" /></td><td class="Normal"><asp:Label id="lblExifAperture" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label11" runat="server" resourcekey="Flash" /></td><td class="Normal"><asp:Label id="lblExifFlash" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label12" runat="server" resourcekey="Make" /></td><td class="Normal"><asp:Label id="lblExifMake" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label13" runat="server" resourcekey="Model" /></td><td class="Normal"><asp:Label id="lblExifModel" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label14" runat="server" resourcekey="Resolution" /></td><td class="Normal"><asp:Label id="lblExifResolution" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label15" runat="server" resourcekey="YCbCrPositioning" /></td><td class="Normal"><asp:Label id="lblExifYCbCrPositioning" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label16" runat="server" resourcekey="ExifVersion" /></td><td class="Normal"><asp:Label id="lblExifExifVersion" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label17" runat="server" resourcekey="FNumber" /></td><td class="Normal"><asp:Label id="lblExifFNumber" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label18" runat="server" resourcekey="DateTimeOriginal" /></td><td class="Normal"><asp:Label id="lblExifDateTimeOriginal" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label19" runat="server" resourcekey="ResolutionUnit" /></td><td class="Normal"><asp:Label id="lblExifResolutionUnit" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label20" runat="server" resourcekey="ExposureProgram" /></td><td class="Normal"><asp:Label id="lblExifExposureProgram" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label21" runat="server" resourcekey="DateTimeDigitized" /></td><td class="Normal"><asp:Label id="lblExifDateTimeDigitized" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label22" runat="server" resourcekey="ComponentsConfiguration" /></td><td class="Normal"><asp:Label id="lblExifComponentsConfiguration" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label23" runat="server" resourcekey="ShutterSpeedValue" /></td><td class="Normal"><asp:Label id="lblExifShutterSpeedValue" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label24" runat="server" resourcekey="ApertureValue" /></td><td class="Normal"><asp:Label id="lblExifApertureValue" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label25" runat="server" resourcekey="ExposureBiasValue" /></td><td class="Normal"><asp:Label id="lblExifExposureBiasValue" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label26" runat="server" resourcekey="MaxApertureValue" /></td><td class="Normal"><asp:Label id="lblExifMaxApertureValue" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label27" runat="server" resourcekey="MeteringMode" /></td><td class="Normal"><asp:Label id="lblExifMeteringMode" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label28" runat="server" resourcekey="FocalLength" /></td><td class="Normal"><asp:Label id="lblExifFocalLength" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label29" runat="server" resourcekey="FlashPixVersion" /></td><td class="Normal"><asp:Label id="lblExifFlashPixVersion" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label30" runat="server" resourcekey="ExifImageWidth" /></td><td class="Normal"><asp:Label id="lblExifExifImageWidth" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label31" runat="server" resourcekey="ExifImageHeight" /></td><td class="Normal"><asp:Label id="lblExifExifImageHeight" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label32" runat="server" resourcekey="ExposureIndex" /></td><td class="Normal"><asp:Label id="lblExifExposureIndex" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label33" runat="server" resourcekey="SensingMethod" /></td><td class="Normal"><asp:Label id="lblExifSensingMethod" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label34" runat="server" resourcekey="FileSource" /></td><td class="Normal"><asp:Label id="lblExifFileSource" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label35" runat="server" resourcekey="SceneType" /></td><td class="Normal"><asp:Label id="lblExifSceneType" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label36" runat="server" resourcekey="CustomRendered" /></td><td class="Normal"><asp:Label id="lblExifCustomRendered" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label37" runat="server" resourcekey="ExposureMode" /></td><td class="Normal"><asp:Label id="lblExifExposureMode" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label38" runat="server" resourcekey="LightSource" /></td><td class="Normal"><asp:Label id="lblExifLightSource" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label39" runat="server" resourcekey="DigitalZoomRatio" /></td><td class="Normal"><asp:Label id="lblExifDigitalZoomRatio" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label40" runat="server" resourcekey="FocalLengthin35mmFilm" /></td><td class="Normal"><asp:Label id="lblExifFocalLengthin35mmFilm" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label41" runat="server" resourcekey="SceneCaptureType" /></td><td class="Normal"><asp:Label id="lblExifSceneCaptureType" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label42" runat="server" resourcekey="GainControl" /></td><td class="Normal"><asp:Label id="lblExifGainControl" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label43" runat="server" resourcekey="Contrast" /></td><td class="Normal"><asp:Label id="lblExifContrast" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label44" runat="server" resourcekey="Saturation" /></td><td class="Normal"><asp:Label id="lblExifSaturation" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label45" runat="server" resourcekey="Sharpness" /></td><td class="Normal"><asp:Label id="lblExifSharpness" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label46" runat="server" resourcekey="SubjectDistance" /></td><td class="Normal"><asp:Label id="lblExifSubjectDistance" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label47" runat="server" resourcekey="Compression" /></td><td class="Normal"><asp:Label id="lblExifCompression" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label48" runat="server" resourcekey="ThumbnailOffset" /></td><td class="Normal"><asp:Label id="lblExifThumbnailOffset" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label49" runat="server" resourcekey="ThumbnailLength" /></td><td class="Normal"><asp:Label id="lblExifThumbnailLength" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label50" runat="server" resourcekey="ThumbnailData" /></td><td class="Normal"><asp:Label id="lblExifThumbnailData" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label51" runat="server" resourcekey="InteroperabilityIndex" /></td><td class="Normal"><asp:Label id="lblExifInteroperabilityIndex" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label52" runat="server" resourcekey="InteroperabilityVersion" /></td><td class="Normal"><asp:Label id="lblExifInteroperabilityVersion" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label53" runat="server" resourcekey="DataPrecision" /></td><td class="Normal"><asp:Label id="lblExifDataPrecision" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label54" runat="server" resourcekey="ImageHeight" /></td><td class="Normal"><asp:Label id="lblExifImageHeight" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label55" runat="server" resourcekey="ImageWidth" /></td><td class="Normal"><asp:Label id="lblExifImageWidth" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label56" runat="server" resourcekey="NumberofComponents" /></td><td class="Normal"><asp:Label id="lblExifNumberofComponents" runat="server" /></td></tr>
<tr><td class="SubHead"><asp:Label id="Label57" runat="server" resourcekey="Component1" /></td><td class="Normal"><asp:Label id="lblExifComponent1" runat="server" /></td></tr>
<tr><td class="SubHead">Component2</td><td class="Normal"><asp:Label id="lblExifComponent2" runat="server" /></td></tr>
<tr><td class="SubHead">Component3</td><td class="Normal"><asp:Label id="lblExifComponent3" runat="server" /></td></tr>
</table>
</form></body></html>
