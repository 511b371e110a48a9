<%@ Page Language="C#" AutoEventWireup="false" Inherits="RalroRio.DNN.Modules.Publishing.FckImageGalleryPage" %>
<!DOCTYPE html>
<html><head><title>Images</title></head><body><form id="Form" runat="server"><asp:Literal ID="litImages" runat="server" /></form></body></html>
