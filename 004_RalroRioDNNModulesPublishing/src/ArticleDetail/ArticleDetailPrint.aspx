<%@ Page Language="C#" AutoEventWireup="false" Inherits="RalroRio.DNN.Modules.Publishing.ArticleDetailPrintPage" %>
<!DOCTYPE html>
<html><head runat="server"><title></title></head><body onload="window.print()"><asp:Literal ID="litArticle" runat="server" /></body></html>
