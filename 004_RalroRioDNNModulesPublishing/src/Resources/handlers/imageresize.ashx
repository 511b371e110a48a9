<%@ WebHandler Language="C#" Class="RalroRio.DNN.Modules.Publishing.ImageResizeHandler" %>
