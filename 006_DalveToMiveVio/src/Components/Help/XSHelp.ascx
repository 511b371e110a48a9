<%@ Control Language="C#" AutoEventWireup="false" Inherits="DalveTo.MiveVio.XSHelp" %>
<img id="imgHelp" runat="server" style="cursor:pointer" /><span id="spnHelp" runat="server" class="Help" style="display:none"></span>
