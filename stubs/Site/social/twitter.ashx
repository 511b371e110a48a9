<%-- Stand-in for Twitter's status update (code: stubs/SocialNetworking). --%>
<%@ WebHandler Language="C#" Class="SocialNetworking.Twitter" %>
