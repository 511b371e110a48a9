<%@ WebHandler Language="C#" Class="SocialNetworking.Twitter" %>
