<%@ WebHandler Language="C#" Class="RALRORA.Modules.DNNArticle.GetCSS" %>
