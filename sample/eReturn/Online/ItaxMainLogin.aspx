<%@ Page Language="C#" Inherits="ItaxMainLogin" %>
<!DOCTYPE html>
<html><head><title>e-Filing Login</title><style>.clsRed{color:red}.clsBlue{color:blue}.alert-danger{color:red}.box2{border:1px solid green;padding:8px}</style></head>
<body><form id="form1" runat="server">
<p id="spnMsg" runat="server"></p><div id="dvResult" runat="server"></div>
<asp:Panel ID="pnlCaptcha" runat="server" Visible="false">
<%= System.IO.File.ReadAllText(Server.MapPath("~/IMG/captcha.svg")) %> <input name="txtCaptcha" type="text" /><br />
<asp:Panel ID="pnlEverify" runat="server">
e-Verification <select name="ddlEverify"><option value="ITRV">ITR-V to CPC</option><option value="EVC">EVC</option>
<option value="ADH">Aadhaar OTP (already generated)</option><option value="ADHGEN">Aadhaar OTP (generate now)</option></select>
EVC / OTP <input name="txtCode" type="text" />
</asp:Panel>
<asp:Button ID="btnLogin" runat="server" Text="Upload" OnClick="btnLogin_Click" />
</asp:Panel>
</form></body></html>
