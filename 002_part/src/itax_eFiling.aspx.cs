/*
 * Code-behind page that uploads a prepared return file to the e-filing portal, either unsigned or
 * signed with a USB token applet. On the first GET, Page_Load checks the query string against a
 * clock-derived code and reads one-time session values into hidden fields. It then picks one of
 * three outcomes: refuse, auto-submit through the client Init() script, or render the signing
 * applet. The applet writes the signature and chain into hidden inputs. btnSubmit_Click then posts
 * those fields with the file using cookies and values stored in session, shows the portal's result
 * and logs out.
 */
using System;
using System.Text.RegularExpressions;
using System.Web;
using System.Net;
using System.Net.Security;
using System.IO;
using System.Web.Security;
using System.Security.Cryptography.X509Certificates;
using System.Collections.Specialized;
using System.Security.Cryptography;


public partial class itax_eFiling : System.Web.UI.Page
{
    /// <summary>
    /// Hidden fields carry the values decoded in Page_Load across the postback, so btnSubmit_Click
    /// reads them from view state instead of from session, which Page_Load has already cleared.
    /// </summary>
    protected System.Web.UI.WebControls.HiddenField hdn_noRegDscFlag;
    protected System.Web.UI.WebControls.HiddenField hdn_captchaCode;
    protected System.Web.UI.WebControls.HiddenField hdnPan;
    protected System.Web.UI.WebControls.HiddenField hdnAY;
    protected System.Web.UI.WebControls.HiddenField hdnCode;
    protected System.Web.UI.WebControls.HiddenField hdnFType;
    protected System.Web.UI.WebControls.HiddenField hdnAudit_44AB;
    protected System.Web.UI.WebControls.HiddenField hdnDSC;
    protected System.Web.UI.WebControls.HiddenField hdn_FlagDSC;
    protected System.Web.UI.WebControls.Button btnLoad;
    protected System.Web.UI.HtmlControls.HtmlGenericControl spnInfo;
    protected System.Web.UI.HtmlControls.HtmlGenericControl dvDSC_Usb;
    protected System.Web.UI.WebControls.Button btnSubmit;
    protected System.Web.UI.HtmlControls.HtmlGenericControl dvMain;
    protected System.Web.UI.HtmlControls.HtmlGenericControl dvResult;
    /// <summary>
    /// The applet parameters name these four inputs: it reads the file path from uploadFile and
    /// writes certificationChain, tokenType and signature back into them before the form posts.
    /// </summary>
    protected System.Web.UI.HtmlControls.HtmlInputHidden uploadFile;
    protected System.Web.UI.HtmlControls.HtmlInputHidden certificationChain;
    protected System.Web.UI.HtmlControls.HtmlInputHidden tokenType;
    protected System.Web.UI.HtmlControls.HtmlInputHidden signature;
    protected System.Web.UI.HtmlControls.HtmlForm form1;

    private CookieContainer ccCookie = new CookieContainer();
    private string sPostString = string.Empty;
    /// <summary>
    /// Kept static so one delegate instance is reused across requests; btnSubmit_Click removes it
    /// before adding it so the process-wide callback list never holds it twice.
    /// </summary>
    private static RemoteCertificateValidationCallback RemoteCertValCallBack = null;
    
    ItaxWS.ITAXWS ObjM = new ItaxWS.ITAXWS();
    protected void Page_Load(object sender, EventArgs e)
    {
        // Setup runs only on the initial GET; on the submit postback the hidden fields already
        // hold the values set here.
        if (!IsPostBack)
        {
            Page.ClientScript.RegisterStartupScript(this.GetType(), "alert", "disableBackButton1();", true);
            dvMain.Visible = false;
            string sPAN = null;
            string sAY = null;
            string sCode = null;
            string sFCode = null;
            string sParam = null;
            
            string issuerSLNo = "";
            string iscerttoggle = "false";
            string otherDetails = "";
            // The expected SCode is the double's string form of the current time's digits times
            // 120.49, so it changes with the clock; a link built in a different hour or day no
            // longer matches and is redirected to Error.htm.
            double curentValue = Convert.ToDouble(DateTime.Now.ToString("yyyyddHHMM")) * 120.49;
            sFCode = curentValue.ToString();

            // Each parameter stays null when it is missing or only whitespace, and any null one
            // makes the request invalid below.
            if (Request.Params["U"] != null && Request.Params["U"].Trim() != "")
            {
                sPAN = Request.Params["U"].Trim().ToUpper();
            }
            if (Request.Params["AY"] != null && Request.Params["AY"].Trim() != "")
            {
                sAY = Request.Params["AY"].Trim();
            }
            if (Request.Params["SCode"] != null && Request.Params["SCode"].Trim() != "")
            {
                sCode = Request.Params["SCode"].Trim();
            }

            //handle the query string
            if (sPAN == null || sAY == null || sCode == null)  //invalid request
            {
                ShowOutput("<center><b><span class=\"clsRed\">INVALID USE OF URL....</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                return;
            }
            if (sCode.Trim() != sFCode.Trim())
            {
                Response.Redirect("Error.htm");
                return;
            }
            else
            {
                //Session handling
                if (Session["Code"] == null || Session["EfileOtherDetails"] == null)
                {
                    ShowOutput("<center><b><span class=\"clsRed\">Session Expired! Please login again.... </span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                    spnInfo.InnerText = "";
                    return;
                }
                // Both session values are removed right after reading, so a refresh of this page
                // finds them gone and shows the session-expired message.
                sParam = Session["Code"].ToString().Trim();
                otherDetails = Session["EfileOtherDetails"].ToString().Trim();
                Session.Remove("Code");
                Session.Remove("EfileOtherDetails");
                // Code is "~"-separated and must hold at least five parts: header code,
                // no-registered-DSC flag, captcha, issuer serial number and certificate toggle;
                // the last two feed only the applet parameters.
                if (sParam.Contains("~"))
                {
                    string[] arrTmp = Regex.Split(sParam, "~");
                    hdnCode.Value = arrTmp[0].Trim();
                    hdn_noRegDscFlag.Value = arrTmp[1].Trim();
                    hdn_captchaCode.Value = arrTmp[2].Trim();
                    issuerSLNo = arrTmp[3].Trim();
                    iscerttoggle = arrTmp[4].Trim();
                    hdnPan.Value = sPAN.ToUpper().Trim();
                    hdnAY.Value = sAY.Trim();

                    // EfileOtherDetails needs at least three "~" parts: form type, the section
                    // 44AB audit flag and the DSC-requested flag.
                    arrTmp = Regex.Split(otherDetails, "~");
                    hdnFType.Value = arrTmp[0].Trim(); //this is a new Form name to be passed as new Input parameter
                    hdnAudit_44AB.Value = arrTmp[1].Trim();
                    hdnDSC.Value = arrTmp[2].Trim();
                    // FP holds the path of the return file on the server; it is copied into
                    // uploadFile so the applet can sign that file.
                    if (Session["FP"] == null)
                    {
                        ShowOutput("<center><b><span class=\"clsRed\">Session Expired! Please login again.... </span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                        spnInfo.InnerText = "";
                        return;
                    }
                    else
                    {
                        uploadFile.Value = Session["FP"].ToString();

                        //
                        //do NOT show DSC button if Digital Signature Certificate is not registered in e-Filing (Y)
                        //Show Applet / go automatic if Digital Signature Certificate is registered in e-Filing (N)
                        //
                        if (hdn_noRegDscFlag.Value == "Y")
                        {
                            // With no registered certificate, a signature that is required (audit
                            // case) or requested cannot be made, so the flow stops here; otherwise
                            // the return goes unsigned and Init() starts the submit on the client.
                            if (hdnAudit_44AB.Value == "Y" || hdnDSC.Value == "Y")
                            {
                                hdn_FlagDSC.Value = "Y";
                                ShowOutput("<center><b><span class=\"clsRed\">Your Digital Signature Certificate is not registered in e-Filing.<br/>If you wish to digitally sign the IT Return, Login With ---> Incometaxindiaefiling.gov.in <br/> GO TO ---> Profile Settings ---> Registered Digital Signature Certificate</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                                spnInfo.InnerText = "";
                                return;
                            }
                            else
                            {
                                hdn_FlagDSC.Value = "N";
                                spnInfo.InnerHtml = "Please do not Refresh Or Go Back <br/>Processing Please Wait...............";
                                Page.ClientScript.RegisterStartupScript(Page.GetType(), "jsstring", "Init();", true);
                            }
                        }
                        else
                        {
                            //Mandatory DSC
                            if (hdnAudit_44AB.Value == "Y" || hdnDSC.Value == "Y")
                            {
                                // A registered certificate plus a signing requirement shows the
                                // applet; dvMain is made visible so the user can sign and then
                                // submit.
                                hdn_FlagDSC.Value = "Y";
                                dvMain.Visible = true;
                                // The issuer serial and toggle are written into both the object
                                // and embed forms so either browser path passes them to the
                                // applet.
                                string FrmData = "<table width=\"100%\" id=\"signWithDscUsb\" align=\"center\"><tbody><tr style=\"padding-top: 4px;\" align=\"center\"><td><object classid=\"clsid:8AD9C840-044E-11D1-B3E9-00805F499D93\" codebase=\"http://java.sun.com/update/1.5.0/jinstall-1_5-windows-i586.cab#Version=5,0,0,5\" width=\"170\" height=\"40\" name=\"SmartCardSignerApplet\" ><param name=\"code\" value=\"SmartCardSignerApplet\" /><param name=\"archive\" value=\"ItaxApplets/SmartCardSignerApplet.jar\" /><param name=\"mayscript\" value=\"true\" /><param name=\"type\" value=\"application/x-java-applet;version=1.6.0-beta2\" /><param name=\"scriptable\" value=\"false\" /><param name=\"fileNameField\" value=\"uploadFile\" /><param name=\"certificationChainField\" value=\"certificationChain\" /><param name=\"signatureField\" value=\"signature\" /><param name=\"tokenType\" value=\"tokenType\" /><param name=\"signButtonCaption\" value=\"Sign with USB Token\" /><param name=\"issuerSlNo\" value=\"" + issuerSLNo.Trim() + "\" /><param name=\"iscerttoggle\" value=\"" + iscerttoggle.Trim() + "\" /><comment><embed type=\"application/x-java-applet;version=1.5\" code=\"SmartCardSignerApplet\" archive=\"ItaxApplets/SmartCardSignerApplet.jar\" width=\"170\" height=\"40\" scriptable=\"true\" pluginspage=\"http://java.sun.com/products/plugin/index.html#download\" filenamefield=\"uploadFile\" certificationchainfield=\"certificationChain\" signaturefield=\"signature\" tokentype=\"tokenType\" issuerslno=\"" + issuerSLNo.Trim() + "\" iscerttoggle=\"" + iscerttoggle.Trim() + "\" signbuttoncaption=\"Sign with USB Token\" /><noembed>Smart card signing applet cannot be started because Java Plugin 1.6 or newer is not installed.</noembed></comment></object></td></tr></tbody></table>";
                                dvDSC_Usb.InnerHtml = FrmData;
                            }
                            else
                            {
                                // A registered certificate that is not needed gives the same
                                // unsigned auto-submit as in the branch above.
                                hdn_FlagDSC.Value = "N";
                                spnInfo.InnerHtml = "Please do not Refresh Or Go Back <br/>Processing Please Wait...............";
                                Page.ClientScript.RegisterStartupScript(Page.GetType(), "jsstring", "Init();", true);
                            }
                        }
                    }
                }
                else
                {
                    ShowOutput("<center><b><span class=\"clsRed\">INVALID USE OF URL....</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                }
            }
        }
    }

    /// <summary>
    /// Posts the return once per login: the four session values are removed as soon as they are
    /// read, so a second click reports an expired session.
    /// </summary>
    protected void btnSubmit_Click(object sender, EventArgs e)
    {
        string sSource = "";
        string sURL,sHeader;
        string sRefURLTmp;
        string filePath;

        // Turning off Expect100Continue makes the POST send its body at once instead of waiting
        // for a 100 reply; these settings apply to every outbound request in the process.
        System.Net.ServicePointManager.Expect100Continue = false;
        System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12 | SecurityProtocolType.Tls11;
        if (RemoteCertValCallBack == null)
        {
            RemoteCertValCallBack = new RemoteCertificateValidationCallback(
                     ValidateServerCertificate);
        }
        System.Net.ServicePointManager.ServerCertificateValidationCallback -= RemoteCertValCallBack;
        System.Net.ServicePointManager.ServerCertificateValidationCallback += RemoteCertValCallBack;
        HttpWebResponse objWebResponse = null;
        
        // Cc holds the portal cookies from login, referURL the referrer to send, and FP the file
        // path; all four must be present or nothing is sent.
        if (Session["Cc"] != null && Session["FP"] != null && Session["referURL"] != null && Session["DOB"] != null)
        {
            CookieContainer ccTmp = (CookieContainer)Session["Cc"];
            filePath = Session["FP"].ToString();            
            sRefURLTmp = Session["referURL"].ToString();
            string sDOB = Session["DOB"].ToString();
            FileInfo fileInfo = new FileInfo(filePath);
            string sFileName = fileInfo.Name;
            Session.Remove("Cc");
            Session.Remove("FP");
            Session.Remove("referURL");
            Session.Remove("DOB");
            // The header code from Session["Code"] goes with the upload and, unless replaced from
            // the response, with the logout.
            sHeader = hdnCode.Value.Trim();
            NameValueCollection ncHdr = new NameValueCollection();
            ncHdr.Add("noRegDscFlag", hdn_noRegDscFlag.Value);
            ncHdr.Add("retDtlsBean.panNo", hdnPan.Value.Trim());
            ncHdr.Add("retDtlsBean.formName", hdnFType.Value.Trim()); //new Form name to be passed as new Input parameter
            ncHdr.Add("retDtlsBean.asstYear", hdnAY.Value.Trim());
            // The section44AB value is sent only when the audit flag is Y, while the __checkbox_
            // marker is always sent, so the form always reports the checkbox whether it is checked
            // or not.
            if (hdnAudit_44AB.Value == "Y")
                ncHdr.Add("retDtlsBean.flagDetails.section44AB", "true");
            ncHdr.Add("__checkbox_retDtlsBean.flagDetails.section44AB", "true");
            ncHdr.Add("retDtlsBean.flagDetails.dscFlag", hdn_FlagDSC.Value);
            // typeOfDsc is added only for a signed upload; an unsigned post leaves it out.
            if (hdn_FlagDSC.Value == "Y")
             ncHdr.Add("typeOfDsc", "2");
            ncHdr.Add("certificationChain", certificationChain.Value);
            ncHdr.Add("tokenType", tokenType.Value);
            ncHdr.Add("signature", signature.Value);
            ncHdr.Add("captchaCode", hdn_captchaCode.Value);
            sURL = "https://incometaxindiaefiling.gov.in/e-Filing/MyAccount/UploadReturn.html";
            dvMain.Visible = false;
            // A signed upload whose chain field holds fewer than 10 characters means the applet
            // put no usable certificate there, so it is refused before any request is made.
            if (hdn_FlagDSC.Value == "Y" && certificationChain.Value.Length < 10)
            {
                ShowOutput("<center><b><span class=\"clsRed\">Invalid Certificate on the USB Token !</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                spnInfo.InnerText = "";
                return;
            }

            try
            {
                // Sends the form fields and the file, using the stored cookies and referrer so the
                // portal sees the logged-in session.
                objWebResponse = ObjM.GetWebResponseFileUpload(sURL, sRefURLTmp, "POST", "text/html,application/xhtml+xml,application/xml;q=0.9,*/*;q=0.8", ccTmp, ncHdr, filePath, sFileName, sHeader);
                using (StreamReader sr = new StreamReader(objWebResponse.GetResponseStream()))
                {
                    sSource = sr.ReadToEnd();
                }
                // If the reply still holds the UploadReturn form with its noRegDscFlag field, the
                // portal showed the form again, which is read as rejection; the text of the
                // element with class "error" is then shown in red.
                if (sSource.Contains("name=\"UploadReturn\"") && sSource.Contains("name=\"noRegDscFlag\""))
                {
                    sSource = ObjM.GetDivInnTEXTByClass(sSource, "error");
                    sSource = "<span class=\"clsRed\">" + sSource + "</span>"; 
                }
                else
                {                    
                    // Any other reply counts as success, and a fresh code taken from it replaces
                    // sHeader for the logout below.
                    sHeader = ObjM.GETUPLOADCode(sSource);
                    if (hdn_FlagDSC.Value == "Y")
                    {
                        sSource = "Your return has been uploaded successfully with DSC.";
                    }
                    else
                    {
                        sSource = "Your return has been uploaded successfully.<br/>Now you have to e-Verify the return or send ZALVERIX-V to Bangalore CPC";
                    }
                }
                ShowOutput("<center><b>" + sSource + "</b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                spnInfo.InnerText = "";
            }
            catch (Exception)
            {
                // Any failure in the request or while reading the reply ends here and returns
                // before logout, so the portal session is not closed on this path.
                ShowOutput("<center><b><span class=\"clsRed\">Error Occured While Resolving Url :" + ObjM.reqUrl +"</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                spnInfo.InnerText = "";
                return;
            }

            // The logout sends the upload URL as referrer, with the same cookies, after either a
            // success or a rejected upload.
            sRefURLTmp = sURL;
            ObjM.ITaxLogOut(sRefURLTmp, sHeader, ccTmp);
        }
        else //session out
        {
            ShowOutput("<center><b><span class=\"clsRed\">Session Expired! Please login again.... </span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
            spnInfo.InnerText = "";
        }
    } 

    /// <summary>
    /// Accepts the portal's certificate only when the TLS check reports no policy errors.
    /// </summary>
    private static bool ValidateServerCertificate(object sender, X509Certificate certificate, X509Chain chain, SslPolicyErrors sslPolicyErrors)
    {
        return sslPolicyErrors == SslPolicyErrors.None;
    }

    /// <summary>
    /// Every message goes into dvResult as raw HTML, so callers pass complete markup, including the
    /// Close button.
    /// </summary>
    private void ShowOutput(string sOutput)
    {
        dvResult.InnerHtml = sOutput;
    }
}
