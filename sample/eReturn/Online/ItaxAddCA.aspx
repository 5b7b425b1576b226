<%@ Page Language="C#" Inherits="ItaxAddCA" %>
<!DOCTYPE html>
<html><head><title>Add CA</title><style>.clsRed{color:red}.clsBlue{color:blue}.alert-danger{color:red}.box2{border:1px solid green;padding:8px}</style>
<script>
function Init() { document.getElementById('btnLoad').click(); }
function SendCaptcha() { document.getElementById('hdn1').value = document.getElementById('txtCaptcha').value; Init(); }
function NewCaptcha() { document.getElementById('hdn1').value = '2'; Init(); }
</script></head>
<body><form id="form1" runat="server">
<span id="spnInfo" runat="server"></span><div id="dvResult" runat="server"></div>
<asp:HiddenField ID="hdn1" runat="server" />
<asp:Button ID="btnLoad" runat="server" OnClick="btnLoad_Click" style="display:none" />
<asp:Panel ID="Panel1" runat="server">
<%= System.IO.File.ReadAllText(Server.MapPath("~/IMG/captcha.svg")) %> <input id="txtCaptcha" type="text" />
<input type="button" value="Submit" onclick="SendCaptcha()" /> <input type="button" value="New image" onclick="NewCaptcha()" />
</asp:Panel>
<asp:Panel ID="Panel2" runat="server">
<asp:RadioButtonList ID="rdbtnSelect" runat="server"><asp:ListItem Value="1">Yes, proceed with the change</asp:ListItem><asp:ListItem Value="0">No</asp:ListItem></asp:RadioButtonList>
<asp:Button ID="btnSubmit" runat="server" Text="Submit" OnClick="btnSubmit_Click" />
</asp:Panel>
</form></body></html>
