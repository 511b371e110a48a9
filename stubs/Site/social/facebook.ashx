<%-- Stand-in for Facebook's Graph feed post (code: stubs/SocialNetworking). --%>
<%@ WebHandler Language="C#" Class="SocialNetworking.Facebook" %>
