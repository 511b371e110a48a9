<%-- Stand-in for PayPal's checkout page and payment notification check (code: stubs/PayPal). --%>
<%@ WebHandler Language="C#" Class="PayPal.WebScr" %>
