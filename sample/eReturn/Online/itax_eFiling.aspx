<%@ Page Language="C#" Inherits="itax_eFiling" %>
<!DOCTYPE html>
<html><head><title>Upload Return</title><style>.clsRed{color:red}.clsBlue{color:blue}.alert-danger{color:red}.box2{border:1px solid green;padding:8px}</style>
<script>
function disableBackButton1() { window.history.forward(); }
function Init() { document.getElementById('btnSubmit').click(); }
function Call_GetAck() {
  var x = new XMLHttpRequest();
  x.onload = function () { document.getElementById('spAck').innerHTML = JSON.parse(x.responseText).Result; };
  x.open('GET', 'GetAck_AfterEfile.aspx'); x.send();
}
</script></head>
<body><form id="form1" runat="server">
<asp:HiddenField ID="hdnCode" runat="server" /><asp:HiddenField ID="hdn_noRegDscFlag" runat="server" /><asp:HiddenField ID="hdn_EvcOption" runat="server" />
<asp:HiddenField ID="hdn_bankAccNo" runat="server" /><asp:HiddenField ID="hdn_bankId" runat="server" /><asp:HiddenField ID="hdn_nbUserId" runat="server" />
<asp:HiddenField ID="hdn_sec44AB" runat="server" /><asp:HiddenField ID="hdn_sec92E" runat="server" /><asp:HiddenField ID="hdn_captchaCode" runat="server" />
<asp:HiddenField ID="hdn_Everify" runat="server" /><asp:HiddenField ID="hdnPan" runat="server" /><asp:HiddenField ID="hdnAY" runat="server" />
<asp:HiddenField ID="hdnFType" runat="server" /><asp:HiddenField ID="hdnAudit_44AB" runat="server" /><asp:HiddenField ID="hdnDSC" runat="server" />
<asp:HiddenField ID="hdnFPath" runat="server" ClientIDMode="Static" /><asp:HiddenField ID="hdnSig" runat="server" ClientIDMode="Static" />
<asp:HiddenField ID="hdnEncKey" runat="server" ClientIDMode="Static" /><asp:HiddenField ID="hdnCerChain" runat="server" ClientIDMode="Static" />
<span id="spnInfo" runat="server"></span><span id="sp_lblMsg" runat="server"></span>
<asp:Button ID="btnSubmit" runat="server" OnClick="btnSubmit_Click" style="display:none" />
<div id="dvMain" runat="server"><div id="dvDSC_Usb" runat="server"></div>
<asp:Button ID="btnSign" runat="server" Text="Upload with DSC" OnClick="btnSubmit_Click" /></div>
<div id="dvAadhaarOtp" runat="server">Aadhaar OTP <input id="txtadhOtp" runat="server" type="text" />
<asp:Button ID="btnOtp" runat="server" Text="Upload" OnClick="btnSubmit_Click" /></div>
<div id="dvResult" runat="server"></div>
</form></body></html>
