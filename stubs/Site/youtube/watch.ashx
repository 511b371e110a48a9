<%-- Stand-in for YouTube's watch page (code: stubs/YouTube). --%>
<%@ WebHandler Language="C#" Class="YouTube.Watch" %>
