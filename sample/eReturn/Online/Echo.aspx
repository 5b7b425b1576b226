<%@ Page Language="C#" %>
<%-- Sample page of the launcher (pjtonline1.exe): answers with the URL path and query it was asked for, and keeps them, with each query value as ASP.NET reads it, in Echo.txt beside it. --%>
<% var s = Request.Url.PathAndQuery; foreach (string k in Request.QueryString) s += "\n" + k + "=" + Request.QueryString[k]; System.IO.File.WriteAllText(Server.MapPath("Echo.txt"), s); %><%= Server.HtmlEncode(Request.Url.PathAndQuery) %>
