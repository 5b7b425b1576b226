<%@ Page Language="C#" Inherits="ITaxGet26AS" %>
<!DOCTYPE html>
<html><head><title>ITaxGet26AS</title><style>.clsRed{color:red}.clsBlue{color:blue}.alert-danger{color:red}.box2{border:1px solid green;padding:8px}</style>
<script>function Init() { document.getElementById('btnLoad').click(); }</script></head>
<body><form id="form1" runat="server">
<span id="spnInfo" runat="server"></span><div id="dvResult" runat="server"></div>
<asp:Button ID="btnLoad" runat="server" OnClick="btnLoad_Click" style="display:none" />
</form></body></html>
