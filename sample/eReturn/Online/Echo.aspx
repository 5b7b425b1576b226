<%@ Page Language="C#" %>
<%-- Sample page of the launcher (pjtonline1.exe): answers with the URL path and query it was asked for, and keeps them in Echo.txt beside it. --%>
<% System.IO.File.WriteAllText(Server.MapPath("Echo.txt"), Request.Url.PathAndQuery + "\n" + Request.QueryString["b"]); %><%= Server.HtmlEncode(Request.Url.PathAndQuery) %>
