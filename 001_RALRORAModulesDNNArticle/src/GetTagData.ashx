<%@ WebHandler Language="C#" Class="RALRORA.Modules.DNNArticle.GetTagData" %>
