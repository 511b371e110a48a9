<%@ WebHandler Language="C#" Class="SocialNetworking.Bitly" %>
