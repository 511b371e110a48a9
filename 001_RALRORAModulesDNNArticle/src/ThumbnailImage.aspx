<%@ Page Language="C#" AutoEventWireup="false" Inherits="RALRORA.Modules.DNNArticle.ThumbnailImage" %>
