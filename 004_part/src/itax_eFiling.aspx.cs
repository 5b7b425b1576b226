/*
 * Runs a two-step upload of a return file to the e-filing site, using values that an earlier page
 * left in session state. On the first GET, Page_Load checks three query-string values and a
 * time-derived code. It then moves the session values into hidden fields and either starts the
 * ITRV flow through a client script or shows a USB DSC signing applet. On postback,
 * btnSubmit_Click reads the cookies, file path and referrer from session, posts the file and form
 * fields through the ITAXWS helper, and reads the reply HTML to choose an error or success
 * message. Each session key is removed once it has been read, so each step works only once for
 * each hand-off from the earlier page.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Net;
using System.Net.Security;
using System.Security.Cryptography.X509Certificates;
using System.Text.RegularExpressions;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Xml.Serialization;
using System.Security.Cryptography;
using ItaxWS;


public partial class itax_eFiling : System.Web.UI.Page
{

    /// <summary>
    /// Helper that performs the HTTP upload, HTML scraping and logout; its reqUrl field is shown in
    /// the error message when the upload throws.
    /// </summary>
    ItaxWS.ITAXWS ObjM = new ItaxWS.ITAXWS();
    /// <summary>
    /// In the DSC flow this holds the signed payload; it stays empty for other options and is
    /// passed to the upload helper either way.
    /// </summary>
    String sPostString;

    public itax_eFiling()
    {
        // This container is empty and separate from the one btnSubmit_Click takes from session,
        // which shadows this field with a local of the same name.
        ccCookie = new CookieContainer();
        sPostString = string.Empty;
    }



    protected void Page_Load(object sender, EventArgs e)
    {
        if (!IsPostBack)
        {
            this.Page.ClientScript.RegisterStartupScript(this.GetType(), "alert", "disableBackButton1();", true);

            dvMain.Visible = false;
            string sPan = null, sAY = null, sCode = null, NBVersionCode = null, sFullCN = null, RefURL = "";
            double dState;
            // The current time formatted as yyyyddHHMM is parsed as a number and multiplied by
            // 120.49. The result changes at least once an hour, so an SCode made in an earlier
            // window does not match and the request goes to Error.htm. The match compares the
            // double's default string form, so the caller must format the number the same way.
            dState = Convert.ToDouble(System.DateTime.Now.ToString("yyyyddHHMM")) * 120.49;
            NBVersionCode = dState.ToString();
            if (Request.Params["U"] != null && Request.Params["U"].Trim() != "")
            {
                sPan = Request.Params["U"].Trim().ToUpper();
            }
            if (Request.Params["AY"] != null && Request.Params["AY"].Trim() != "")
            {
                sAY = Request.Params["AY"].Trim();
            }
            if (Request.Params["SCode"] != null && Request.Params["SCode"].Trim() != "")
            {
                sCode = Request.Params["SCode"].Trim();
            }
            // All three parameters are required, and a value made only of spaces counts as
            // missing.
            if (sPan == null || sAY == null || sCode == null)
            {
                ShowOutput("<center><b><span class=\"clsRed\">INVALID USE OF URL....</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                return;
            }
            if (sCode.Trim() != NBVersionCode.Trim())
            {
                Response.Redirect("Error.htm");
                return;
            }
            if (Session["Code"] == null || Session["EfileOtherDetails"] == null)
            {
                ShowOutput("<center><b><span class=\"clsRed\">Session Expired! Please login again.... </span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                spnInfo.InnerText = "";
                return;
            }
            sFullCN = Session["Code"].ToString().Trim();
            RefURL = Session["EfileOtherDetails"].ToString().Trim();
            // Both keys are removed straight after reading, so a reload without a fresh hand-off
            // shows the session-expired message.
            Session.Remove("Code");
            Session.Remove("EfileOtherDetails");
            String[] sCodeArr, sOtherArr;
            // Without a "~" separator the request takes the invalid-URL branch at the end. With
            // one, at least nine fields are needed or the indexing below throws.
            if (sFullCN.Contains("~"))
            {
                sCodeArr = System.Text.RegularExpressions.Regex.Split(sFullCN, "~");
                hdnCode.Value = sCodeArr[0].Trim();
                hdn_noRegDscFlag.Value = sCodeArr[1].Trim();
                hdn_EvcOption.Value = sCodeArr[2].Trim();
                hdn_bankAccNo.Value = sCodeArr[3].Trim();
                hdn_bankId.Value = sCodeArr[4].Trim();
                hdn_nbUserId.Value = sCodeArr[5].Trim();
                hdn_sec44AB.Value = sCodeArr[6].Trim();
                hdn_sec92E.Value = sCodeArr[7].Trim();
                hdn_captchaCode.Value = sCodeArr[8].Trim();

                hdnPan.Value = sPan.ToUpper().Trim();
                hdnAY.Value = sAY.Trim();
                // The second session string must have at least three "~"-separated parts: form
                // type, the 44AB audit value and the DSC value.
                sOtherArr = System.Text.RegularExpressions.Regex.Split(RefURL, "~");
                hdnFType.Value = sOtherArr[0].Trim();
                hdnAudit_44AB.Value = sOtherArr[1].Trim();
                hdnDSC.Value = sOtherArr[2].Trim();

                // FP is read but not removed here, because btnSubmit_Click needs it and removes it
                // later.
                if (Session["FP"] == null)
                {
                    ShowOutput("<center><b><span class=\"clsRed\">Session Expired! Please login again.... </span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                    spnInfo.InnerText = "";
                    return;
                }
                else
                {
                    hdnFPath.Value = Session["FP"].ToString();
                }
                // The EVC option from the fourth-to-last step decides the flow. ITRV registers the
                // Init() client script, DSC shows the signing panel, and any other value ends with
                // an error message.
                if (hdn_EvcOption.Value == "ITRV")
                {
                    spnInfo.InnerHtml = "Please do not Refresh Or Go Back <br/>Processing Please Wait...............";
                    this.Page.ClientScript.RegisterStartupScript(this.Page.GetType(), "jsstring", "Init();", true);
                }
                else if (hdn_EvcOption.Value == "DSC")
                {
                    dvMain.Visible = true;

                    // The applet parameters FPath, Sig, Enc_Key and Cer_Chain carry the ids of
                    // hidden fields. The submit handler later reads hdnSig, hdnEncKey and
                    // hdnCerChain from those fields.
                    String sUsbSigning = "<table width=\"100%\" id=\"signWithDscUsb\" align=\"center\"><tbody><tr style=\"padding-top: 4px;\" align=\"center\"><td><object codebase=\"http://java.sun.com/products/plugin/autodl/jinstall-1_4-windows-i586.cab#Version=1,4,0,0\" width=\"200\" height=\"40\" mayscript=\"true\" classid=\"clsid:8AD9C840-044E-11D1-B3E9-00805F499D93\">" +
                    "<param name=\"code\" value=\"MDA_SIGN_XML\" /><param name=\"archive\" value=\"ItaxApplets/USBSignerApplet.jar\" />" +
                    "<param name=\"mayscript\" value=\"true\" /><param name=\"type\" value=\"application/x-java-applet;version=1.6.0-beta2\" />" +
                    "<param name=\"scriptable\" value=\"true\" />" +
                    "<param name=\"FPath\" value=\"hdnFPath\" />" +
                    "<param name=\"Sig\" value=\"hdnSig\" />" +
                    "<param name=\"Enc_Key\" value=\"hdnEncKey\" />" +
                    "<param name=\"Cer_Chain\" value=\"hdnCerChain\" />" +
                    "<comment><embed type=\"application/x-java-applet;version=1.6\" code=\"MDA_SIGN_XML\" archive=\"ItaxApplets/USBSignerApplet.jar\" width=\"170\" " +
                    "height=\"40\" scriptable=\"true\" pluginspage=\"http://java.sun.com/products/plugin/index.html#download\" " +
                    "FPath=\"hdnFPath\" Sig=\"hdnSig\" Enc_Key=\"hdnEncKey\" Cer_Chain=\"hdnCerChain\"  />" +
                    "<noembed>USBSignerApplet applet cannot be started because Java Plugin 1.6 or newer is not installed.</noembed>" + "</comment>" + "</object>" +
                    "</td></tr></tbody></table>";

                    dvDSC_Usb.InnerHtml = sUsbSigning;

                }
                else
                {
                    ShowOutput("<center><b><span class=\"clsRed\">Something went wrong !</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                    spnInfo.InnerText = "";
                    return;
                }
            }
            else
            {
                ShowOutput("<center><b><span class=\"clsRed\">INVALID USE OF URL....</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
            }


        }
    }
    protected void btnSubmit_Click(object sender, EventArgs e)
    {


        String sHTML = "";
        var reqUrl = "";
        string sCode = null, htmlDoc = null, filePath = null;
        // TLS 1.2 and the no-Expect setting are process-wide ServicePointManager settings. They
        // affect every outgoing request in the application, not only this page.
        ServicePointManager.Expect100Continue = false;
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12;
        if (RemoteCertValCallBack == null)
        {
            RemoteCertValCallBack = new RemoteCertificateValidationCallback(ValidateServerCertificate);
        }
        // The static callback is removed before it is added, so repeated submits never attach the
        // same handler more than once.
        ServicePointManager.ServerCertificateValidationCallback -= RemoteCertValCallBack;
        ServicePointManager.ServerCertificateValidationCallback += RemoteCertValCallBack;
        HttpWebResponse resp = null;
        // All four session values must be present. If any is missing, nothing is posted and the
        // session-expired message is shown.
        if (Session["Cc"] != null && Session["FP"] != null && Session["referURL"] != null && Session["DOB"] != null)
        {
            CookieContainer ccCookie = (CookieContainer)Session["Cc"];
            filePath = Session["FP"].ToString();
            htmlDoc = Session["referURL"].ToString();
            Session["DOB"].ToString();
            FileInfo fileInfo = new FileInfo(filePath);
            String fileName = fileInfo.Name;
            // The values are removed before the upload, so a second submit after a failure finds
            // no session data and shows session expired.
            Session.Remove("Cc");
            Session.Remove("FP");
            Session.Remove("referURL");
            Session.Remove("DOB");

            sCode = hdnCode.Value.Trim();
            // The form field names mirror the remote upload form; the values come from the hidden
            // fields that Page_Load filled.
            NameValueCollection colNameNPFM = new NameValueCollection();
            colNameNPFM.Add("retDtlsBean.flagDetails.dscFlag", hdn_noRegDscFlag.Value);
            colNameNPFM.Add("retDtlsBean.evcOption", hdn_EvcOption.Value);
            colNameNPFM.Add("retDtlsBean.bankAccNumber", hdn_bankAccNo.Value);
            colNameNPFM.Add("retDtlsBean.bankId", hdn_bankId.Value);
            colNameNPFM.Add("retDtlsBean.nbUserId", hdn_nbUserId.Value);
            colNameNPFM.Add("retDtlsBean.panNo", hdnPan.Value.Trim());
            colNameNPFM.Add("retDtlsBean.formName", hdnFType.Value.Trim());
            colNameNPFM.Add("retDtlsBean.asstYear", hdnAY.Value.Trim());
            colNameNPFM.Add("retDtlsBean.flagDetails.section44AB", hdn_sec44AB.Value);
            colNameNPFM.Add("retDtlsBean.sec92EFlag", hdn_sec92E.Value);
            colNameNPFM.Add("captchaCode", hdn_captchaCode.Value);

            reqUrl = "https://www.incometaxindiaefiling.gov.in/e-Filing/MyAccount/UploadReturnWithOptedEVerification.html";
            dvMain.Visible = false;


            if (hdn_EvcOption.Value == "DSC")
            {
                // A certificate chain shorter than 10 characters is treated as no usable
                // certificate, so the upload is never tried.
                if (hdnCerChain.Value.Length < 10)
                {
                    ShowOutput("<center><b><span class=\"clsRed\">Invalid Certificate on the USB Token !</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                    spnInfo.InnerText = "";
                    return;
                }

            }



            try
            {

                if (hdn_EvcOption.Value == "DSC")
                {
                    // The payload joins PAN, form type, assessment year, signature, encryption key
                    // and certificate chain with "##@##". Only the chain has no trailing
                    // separator.
                    sPostString = sPostString + hdnPan.Value.Trim() + "##@##";
                    sPostString = sPostString + hdnFType.Value.Trim() + "##@##";
                    sPostString = sPostString + hdnAY.Value.Trim() + "##@##";
                    sPostString = sPostString + hdnSig.Value.Trim() + "##@##";
                    sPostString = sPostString + hdnEncKey.Value.Trim() + "##@##";
                    sPostString = sPostString + hdnCerChain.Value.Trim();
                }
                resp = ObjM.GetWebResponseFileUpload(reqUrl, htmlDoc, "POST",
                   "text/html,application/xhtml+xml,application/xml;q=0.9,*/*;q=0.8",
                   ccCookie, colNameNPFM, filePath, fileName, sCode, sPostString);

                using (StreamReader sr = new StreamReader(resp.GetResponseStream()))
                {
                    sHTML = sr.ReadToEnd();
                }

                // If the reply still contains the upload form, identified by its form id and the
                // bankId field, the upload is treated as failed. The text of the error-class div
                // is then shown in red.
                if (sHTML.Contains("id=\"UploadReturnWithOptedEVerification\"") && sHTML.Contains("name=\"retDtlsBean.bankId\""))
                {

                    sHTML = ObjM.GetDivInnTEXTByClass(sHTML, "error");
                    sHTML = "<span class=\"clsRed\">" + sHTML + "</span>";
                }
                else
                {
                    // The code taken from the success page replaces sCode and is the one passed to
                    // the logout call.
                    sCode = ObjM.GETUPLOADCode(sHTML);
                    if (hdn_EvcOption.Value == "DSC")
                    {
                        sHTML = "Your Return has been uploaded successfully with DSC.";


                    }
                    else
                    {
                        sHTML = "Your Return has been uploaded successfully.<br/>Now you have to e-Verify the return or send ZALVERIX-V to Bangalore CPC";
                    }

                }

                ShowOutput("<center><b>" + sHTML + "</b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                spnInfo.InnerText = "";
            }
            catch (Exception)
            {
                // Returning here skips the logout at the end, but the finally block still closes
                // the response.
                ShowOutput("<center><b><span class=\"clsRed\">Error Occured While Resolving Url :" + ObjM.reqUrl + "</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                spnInfo.InnerText = "";
                return;

            }
            finally
            {
                if (resp != null)
                {
                    resp.Close();
                }
            }

            // The htmlDoc variable is reused to pass the upload URL to the logout. The logout runs
            // only after the try block ends without an exception.
            htmlDoc = reqUrl;
            ObjM.ITaxLogOut(htmlDoc, sCode, ccCookie);
        }
        else
        {
            ShowOutput("<center><b><span class=\"clsRed\">Session Expired! Please login again.... </span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
            spnInfo.InnerText = "";
            return;
        }
    }

    private static bool ValidateServerCertificate(object sender, X509Certificate certificate, X509Chain chain, SslPolicyErrors sslPolicyErrors)
    {
        // A server certificate is accepted only when the SSL policy check reports no errors at
        // all.
        return sslPolicyErrors == SslPolicyErrors.None;
    }


    private void ShowOutput(string sOutput)
    {
        // The string is placed as raw HTML, replacing any earlier output in the result div.
        dvResult.InnerHtml = sOutput;
    }

    CookieContainer ccCookie;
    /// <summary>
    /// The field is static, so the one delegate is shared across all requests. That lets the -= in
    /// btnSubmit_Click find and remove the same instance it added earlier.
    /// </summary>
    private static RemoteCertificateValidationCallback RemoteCertValCallBack;

}
