<%@ Page Language="C#" AutoEventWireup="false" Inherits="RalroRio.DNN.Modules.Publishing.RecommendArticleHandlerPage" %>
