<%-- Stand-in for DNN's Global.asax: the host's application, which installs the parts on start. --%>
<%@ Application Language="C#" Inherits="DotNetNuke.Common.Global" %>
