<%@ WebHandler Language="C#" Class="SocialNetworking.Facebook" %>
