<%@ Page Language="C#" Inherits="pdfview" %>
<!DOCTYPE html>
<html><head><title>pdfview</title>
<script>function Pdf_Init(text) { document.getElementById('dvPdf').textContent = text; }</script></head>
<body><form id="form1" runat="server"><pre id="dvPdf"></pre></form></body></html>
