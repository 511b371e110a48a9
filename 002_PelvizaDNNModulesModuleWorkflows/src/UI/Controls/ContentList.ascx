<%@ Control Language="C#" AutoEventWireup="false" Inherits="Pelviza.DNN.Modules.ModuleWorkflows.UI.Controls.ContentList" %>
