<%@ WebHandler Language="C#" Class="RALRORA.Modules.DNNArticle.MetaWeblog.BlogPost" %>
