<%@ WebHandler Language="C#" Class="PayPal.WebScr" %>
