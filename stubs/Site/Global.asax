<%@ Application Language="C#" Inherits="DotNetNuke.Common.Global" %>
