/// <summary>
/// Runs a two-step upload of a tax return file to a remote e-Filing service on behalf of a user
/// whose login state an earlier page left in session. On the first GET, Page_Load checks the query
/// string and a time-derived token. It then consumes the one-shot "Code" and "EfileOtherDetails"
/// session entries and copies their "~"-separated parts into hidden fields, so the values survive
/// to the postback. It also decides whether a digital signature is needed. On postback,
/// btnSubmit_Click takes the cookie container, file path and referrer from session and posts the
/// form fields and file through the ItaxWS proxy. It shows either the server's error text or a
/// success message, then logs out of the remote session.
/// </summary>
public class itax_eFiling : System.Web.UI.Page, System.Web.SessionState.IRequiresSessionState
{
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

    protected System.Web.UI.HtmlControls.HtmlInputHidden certificationChain;

    protected System.Web.UI.HtmlControls.HtmlInputHidden tokenType;

    protected System.Web.UI.HtmlControls.HtmlInputHidden signature;

    protected System.Web.UI.HtmlControls.HtmlForm form1;

    /// <summary>
    /// Web service proxy that does the multipart upload, pulls text out of the returned HTML, reads
    /// the upload code and logs out.
    /// </summary>
    private ItaxWS.ITAXWS ObjM = new ItaxWS.ITAXWS();

    private System.Net.CookieContainer ccCookie;

    private string sPostString;

    protected System.Web.Profile.DefaultProfile Profile
    {
        get
        {
            return ((System.Web.Profile.DefaultProfile)(this.Context.Profile));
        }
    }

    protected System.Web.HttpApplication ApplicationInstance
    {
        get
        {
            return this.Context.ApplicationInstance;
        }
    }

    /// <summary>
    /// Static, so one delegate instance is shared by every request in the process; btnSubmit_Click
    /// creates it lazily on first use.
    /// </summary>
    private static System.Net.Security.RemoteCertificateValidationCallback RemoteCertValCallBack;

    public itax_eFiling()
    {
        ccCookie = new System.Net.CookieContainer();
        sPostString = System.String.Empty;
    }

    protected void Page_Load(object sender, System.EventArgs e)
    {
        // All checks run only on the first GET; on postback the hidden fields already hold what
        // btnSubmit_Click needs.
        if ((IsPostBack == false))
        {
            this.Page.ClientScript.RegisterStartupScript(this.GetType(), "alert", "disableBackButton1();", true);
            this.dvMain.Visible = false;
            string sPan = null;
            string sAY = null;
            string rCode = null;
            string CValue = null;
            string sCode = null;
            string EfileOtherDetails = "";
            // SCode must equal the current time, formatted as yyyyddHHMM, multiplied by 120.49. A
            // link therefore only passes while that formatted time is unchanged since it was
            // generated.
            double z = (System.Convert.ToDouble(System.DateTime.Now.ToString("yyyyddHHMM")) * 120.49);
            CValue = z.ToString();
            if ((Request.Params["U"] != null) && (Request.Params["U"].Trim() != ""))
            {
                sPan = Request.Params["U"].Trim().ToUpper();
            }
            if ((Request.Params["AY"] != null) && (Request.Params["AY"].Trim() != ""))
            {
                sAY = Request.Params["AY"].Trim();
            }
            if ((Request.Params["SCode"] != null) && (Request.Params["SCode"].Trim() != ""))
            {
                rCode = Request.Params["SCode"].Trim();
            }
            // All three of U, AY and SCode must be present and non-blank; otherwise the request
            // gets the invalid-URL message, not the error page.
            if (((sPan == null) || (sAY == null)) || (rCode == null))
            {
                this.ShowOutput(("<center><b><span class=\"clsRed\">INVALID USE OF URL....</span></b><br /><br /><" +
                                "input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>"));
                return;
            }
            if ((rCode.Trim() != CValue.Trim()))
            {
                Response.Redirect("Error.htm");
                return;
            }
            if (((this.Session["Code"] == null) || (this.Session["EfileOtherDetails"] == null)))
            {
                this.ShowOutput(("<center><b><span class=\"clsRed\">Session Expired! Please login again.... </span" +
                                "></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" " +
                                "/></center>"));
                this.spnInfo.InnerText = "";
                return;
            }
            sCode = this.Session["Code"].ToString().Trim();
            EfileOtherDetails = this.Session["EfileOtherDetails"].ToString().Trim();
            // Removed as soon as they are read, so a refresh or second visit finds them missing
            // and shows the session-expired message.
            this.Session.Remove("Code");
            this.Session.Remove("EfileOtherDetails");
            // Code must hold at least four "~"-separated parts and EfileOtherDetails at least
            // three; fewer parts would throw on the array indexing below. A Code value without "~"
            // falls through to the invalid-URL message at the end.
            if ((sCode.Contains("~") == true))
            {
                string[] ssSplit = System.Text.RegularExpressions.Regex.Split(sCode, "~");
                this.hdnCode.Value = ssSplit[0].Trim();
                this.hdn_noRegDscFlag.Value = ssSplit[1].Trim();
                this.hdn_captchaCode.Value = ssSplit[2].Trim();
                string propName = ssSplit[3].Trim();
                this.hdnPan.Value = sPan.ToUpper().Trim();
                this.hdnAY.Value = sAY.Trim();
                ssSplit = System.Text.RegularExpressions.Regex.Split(EfileOtherDetails, "~");
                this.hdnFType.Value = ssSplit[0].Trim();
                this.hdnAudit_44AB.Value = ssSplit[1].Trim();
                this.hdnDSC.Value = ssSplit[2].Trim();
                // noRegDscFlag "Y" with a 44AB audit or DSC requirement stops here, because
                // signing would need a registered certificate. With neither requirement, both
                // branches set FlagDSC to "N" and start the client Init() script.
                if ((this.hdn_noRegDscFlag.Value == "Y"))
                {
                    if (((this.hdnAudit_44AB.Value == "Y") 
                                || (this.hdnDSC.Value == "Y")))
                    {
                        this.hdn_FlagDSC.Value = "Y";
                        this.ShowOutput(("<center><b><span class=\"clsRed\">Your Digital Signature Certificate is not regi" +
                                        "stered in e-Filing.<br/>If you wish to digitally sign the IT Return, Login With --" +
                                        "-> Incometaxindiaefiling.gov.in <br/> GO TO ---> Profile Settings ---> Registered D" +
                                        "igital Signature Certificate</span></b><br /><br /><input type=\"button\" value=\"C" +
                                        "lose\" onClick=\"window.close();\" /></center>"));
                        this.spnInfo.InnerText = "";
                        return;
                    }
                    else
                    {
                        this.hdn_FlagDSC.Value = "N";
                        this.spnInfo.InnerHtml = "Please do not Refresh Or Go Back <br/>Processing Please Wait...............";
                        this.Page.ClientScript.RegisterStartupScript(this.Page.GetType(), "jsstring", "Init();", true);
                        return;
                    }
                }
                else
                {
                    // With a certificate available and signing required, only the flag is set; no
                    // Init() script or processing banner is registered on this path.
                    if (((this.hdnAudit_44AB.Value == "Y") 
                                || (this.hdnDSC.Value == "Y")))
                    {
                        this.hdn_FlagDSC.Value = "Y";
                        return;
                    }
                    else
                    {
                        this.hdn_FlagDSC.Value = "N";
                        this.spnInfo.InnerHtml = "Please do not Refresh Or Go Back <br/>Processing Please Wait...............";
                        this.Page.ClientScript.RegisterStartupScript(this.Page.GetType(), "jsstring", "Init();", true);
                        return;
                    }
                }
            }
            this.ShowOutput(("<center><b><span class=\"clsRed\">INVALID USE OF URL....</span></b><br /><br /><" +
                            "input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>"));
        }
    }

    protected void btnSubmit_Click(object sender, System.EventArgs e)
    {
        string sResponse = "";
        string sPostInfo = null;
        string refURL = null;
        string rCode = null;
        string filepath = null;
        // These ServicePointManager settings are process-wide, so they affect every outgoing
        // HttpWebRequest in the application, not just this upload.
        System.Net.ServicePointManager.Expect100Continue = false;
        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12;
        if ((RemoteCertValCallBack == null))
        {
            RemoteCertValCallBack = new System.Net.Security.RemoteCertificateValidationCallback(ValidateServerCertificate);
        }
        // Removing the delegate before combining keeps it in the multicast chain exactly once,
        // however many times the button is clicked.
        System.Net.ServicePointManager.ServerCertificateValidationCallback = ((System.Net.Security.RemoteCertificateValidationCallback)(System.Delegate.Combine(System.Delegate.Remove(System.Net.ServicePointManager.ServerCertificateValidationCallback, RemoteCertValCallBack), RemoteCertValCallBack)));
        System.Net.HttpWebResponse response = null;
        // All four session entries must exist; they are removed right after reading, so a repeated
        // submit reports an expired session instead of uploading twice.
        if (((this.Session["Cc"] != null) 
                    && ((this.Session["FP"] != null) 
                    && ((this.Session["referURL"] != null) && (this.Session["DOB"] != null)))))
        {
            System.Net.CookieContainer Cc = ((System.Net.CookieContainer)(this.Session["Cc"]));
            filepath = this.Session["FP"].ToString();
            refURL = this.Session["referURL"].ToString();
            string DOB = this.Session["DOB"].ToString();
            System.IO.FileInfo fi = new System.IO.FileInfo(filepath);
            string FileName = fi.Name;
            this.Session.Remove("Cc");
            this.Session.Remove("FP");
            this.Session.Remove("referURL");
            this.Session.Remove("DOB");
            // The hidden code from Page_Load is passed to the upload call; it is replaced below by
            // the upload code parsed from a successful response.
            rCode = this.hdnCode.Value.Trim();
            System.Collections.Specialized.NameValueCollection UpPara = new System.Collections.Specialized.NameValueCollection();
            UpPara.Add("noRegDscFlag", this.hdn_noRegDscFlag.Value);
            UpPara.Add("retDtlsBean.panNo", this.hdnPan.Value.Trim());
            UpPara.Add("retDtlsBean.formName", this.hdnFType.Value.Trim());
            UpPara.Add("retDtlsBean.asstYear", this.hdnAY.Value.Trim());
            // The __checkbox_ marker is always sent, while section44AB=true is sent only when the
            // audit flag is "Y". This matches how a browser posts a checkbox that is unchecked or
            // checked.
            bool Aud44ABc = (this.hdnAudit_44AB.Value == "Y");
            if (Aud44ABc)
            {
                UpPara.Add("retDtlsBean.flagDetails.section44AB", "true");
            }
            UpPara.Add("__checkbox_retDtlsBean.flagDetails.section44AB", "true");
            UpPara.Add("retDtlsBean.flagDetails.dscFlag", this.hdn_FlagDSC.Value);
            bool DscBc = (this.hdn_FlagDSC.Value == "Y");
            // The three signature fields are read from the posted form; nothing in this class
            // assigns them.
            UpPara.Add("certificationChain", this.certificationChain.Value);
            UpPara.Add("tokenType", this.tokenType.Value);
            UpPara.Add("signature", this.signature.Value);
            UpPara.Add("captchaCode", this.hdn_captchaCode.Value);
            sPostInfo = ("https://incometaxindiaefiling.gov.in/e-Filing/MyAccount/" + "UploadRetu" +
                "rn.html");
            this.dvMain.Visible = false;
            try
            {
                response = this.ObjM.GetWebResponseFileUpload(sPostInfo, refURL, "POST", "text/html,application/xhtml+xml,application/xml;q=0.9,*/*;q=0.8", Cc, UpPara, filepath, FileName, rCode);
                using (System.IO.StreamReader sr = new System.IO.StreamReader(response.GetResponseStream()))
                {
                    sResponse = sr.ReadToEnd();
                }
                // If the response still contains the upload form and its noRegDscFlag field, the
                // server rejected the upload and re-rendered the form. The text of its "error" div
                // becomes the message shown.
                if (((sResponse.Contains("name=\"UploadReturn\"") && true) 
                            && (sResponse.Contains("name=\"noRegDscFlag\"") && true)))
                {
                    sResponse = this.ObjM.GetDivInnTEXTByClass(sResponse, "error");
                    sResponse = ("<span class=\"clsRed\">" + (sResponse + "</span>"));
                }
                else
                {
                    // Only on success is rCode replaced with the code read from the response; on
                    // the error branch it keeps the hidden-field value for the logout call.
                    rCode = this.ObjM.GETUPLOADCode(sResponse);
                    sResponse = ("Your return has been uploaded successfully.<br/>Now you have to e-Verify th" +
                                "e return or send ZALVERIX-V to Bangalore CPC");
                }
                this.ShowOutput(((("<center><b>" + sResponse) 
                                + ("</b><br /><br /><input type=\"button\" value=\"Close\" " +
                                "onClick=\"window.close();\" /></center>"))));
                this.spnInfo.InnerText = "";
            }
            catch (System.Exception)
            {
                this.ShowOutput((("<center><b><span class=\"clsRed\">Error Occured While Resolving Url :" +
                                this.ObjM.reqUrl) 
                                + ("</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick" +
                                "=\"window.close();\" /></center>")));
                this.spnInfo.InnerText = "";
                return;
            }
            // The upload URL becomes the referrer for the logout request, and the same cookie
            // container keeps the remote session identity.
            refURL = sPostInfo;
            string ssTrans = rCode;
            this.ObjM.ITaxLogOut(refURL, ssTrans, Cc);
            return;
        }
        this.ShowOutput(("<center><b><span class=\"clsRed\">Session Expired! Please login again.... </span" +
                        "></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close()" +
                        ";\" /></center>"));
        this.spnInfo.InnerText = "";
    }

    /// <summary>
    /// Accepts the server certificate only when the platform reports no chain, name or availability
    /// errors.
    /// </summary>
    private static bool ValidateServerCertificate(object sender, System.Security.Cryptography.X509Certificates.X509Certificate certificate, System.Security.Cryptography.X509Certificates.X509Chain chain, System.Net.Security.SslPolicyErrors sslPolicyErrors)
    {
        return (sslPolicyErrors == System.Net.Security.SslPolicyErrors.None);
    }

    /// <summary>
    /// Every message on this page goes through here as raw HTML into dvResult, replacing its
    /// previous content.
    /// </summary>
    private void ShowOutput(string sOutput)
    {
        this.dvResult.InnerHtml = sOutput;
    }
}
