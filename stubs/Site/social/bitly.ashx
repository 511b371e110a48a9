<%-- Stand-in for bit.ly's short-link service (code: stubs/SocialNetworking). --%>
<%@ WebHandler Language="C#" Class="SocialNetworking.Bitly" %>
