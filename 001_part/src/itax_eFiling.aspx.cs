/*
 * Drives a return upload to the e-filing site in two requests. On the first load, Page_Load checks
 * the U, AY and SCode query values and reads "~"-separated session values into hidden fields. From
 * them it either stops with a message, starts the client-side Init() script, or renders a USB
 * signing applet. The hidden fields carry these values to the postback, where btnSubmit_Click
 * restores the cookie container, file path, referrer and DOB from session. It posts the file
 * through ObjM and, for unsigned uploads, follows on to the e-verify-later page before logging
 * out. Session values are removed as soon as they are read, so each stored set drives one pass.
 */
using System;
using System.Collections.Generic;
using System.Net;
using System.Net.Security;
using System.IO;
using System.Data;
using System.Data.SqlClient;
using System.Web.SessionState;
using System.Text.RegularExpressions;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;

public partial class itax_eFiling : System.Web.UI.Page
{
    /// <summary>
    /// Helper used for every outbound request, response parsing and logout in btnSubmit_Click; its
    /// reqUrl is shown when the upload sequence throws.
    /// </summary>
    ItaxWS.ITAXWS ObjM = new ItaxWS.ITAXWS();
    /// <summary>
    /// btnSubmit_Click sends its requests with a CookieContainer restored from session under "Cc",
    /// declared locally under this same name, rather than with this field.
    /// </summary>
    private CookieContainer ccCookie;
    /// <summary>
    /// Holds the url-encoded body for the e-verify-later request; it is reset to empty just before
    /// it is built.
    /// </summary>
    private string sPostString;

    #region Constructor
    public itax_eFiling()
    {
        ccCookie = new CookieContainer();
        sPostString = String.Empty;
    }

    #endregion

    #region Page_Load event
    /// <summary>
    /// Does its work only on the first request; on postback the hidden fields filled here supply
    /// btnSubmit_Click. Each failure path writes HTML through ShowOutput and returns.
    /// </summary>
    protected void Page_Load(object sender, EventArgs e)
    {
       
        if (!IsPostBack)
        {
            this.Page.ClientScript.RegisterStartupScript(this.GetType(), "alert", "disableBackButton1();", true);
            // dvMain stays hidden unless the USB-signing branch below shows it.
            dvMain.Visible = false;
            string sPan = null;
            string sAy = null;
            string src = null;
            string dest = null;
            string scode = null;
            string zalverixDetails = "";
            // The expected SCode is the current time, formatted as ten digits from year, day, hour
            // and the "MM" month field, times a fixed factor. A link only matches while those
            // parts are unchanged, and the comparison is on the double's string form.
            double iDestCode = Convert.ToDouble(DateTime.Now.ToString("yyyyddHHMM")) * 120.49;
            dest = iDestCode.ToString();

            // Get PAN
            if ((Request.Params["U"] != null) && (Request.Params["U"].Trim() != ""))
            {
                // The PAN is upper-cased here, so hdnPan and the posted form fields all get one
                // case.
                sPan = Request.Params["U"].Trim().ToUpper();
            }
            
            //Get Assesment Year
            if ((Request.Params["AY"] != null) && (Request.Params["AY"].Trim() != ""))
            {
                sAy = Request.Params["AY"].Trim();
            }

            //Get Source Encrypted Code
            if ((Request.Params["SCode"] != null) && (Request.Params["SCode"].Trim() != ""))
            {
                scode = Request.Params["SCode"].Trim();
            }

            // All three query values are required; blank or whitespace-only values were left null
            // above and are rejected here.
            if ((sPan == null) || (sAy == null) || (scode == null))
            {
                ShowOutput("<center><b><span class=\"clsRed\">"
                    + "INVALID USE OF URL....</span></b><br /><br />"
                    + "<input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                return;
            }

            // A stale or altered SCode sends the browser to Error.htm instead of showing a
            // message.
            if (scode.Trim() != dest.Trim())
            {
                Response.Redirect("Error.htm");
                return;
            }

            // Both values must be in session, and they are removed just after reading. Reloading
            // the same URL therefore reaches this message.
            if ((Session["Code"] == null) || (Session["EfileOtherDetails"] == null))
            {
                ShowOutput("<center><b><span class=\"clsRed\">Session Expired! Please login again.... "
                    + "</span></b><br /><br />"
                    + "<input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                spnInfo.InnerText = "";
                return;
            }

            src = Session["Code"].ToString().Trim();
            zalverixDetails = Session["EfileOtherDetails"].ToString().Trim();

            Session.Remove("Code");
            Session.Remove("EfileOtherDetails");

            string[] zalverixType;

            // src is expected to split into at least five "~" parts, since indexes 0 to 2 are read
            // into fields below. For "A~Y~C~D~E", hdnCode gets "A", hdn_noRegDscFlag "Y" and
            // hdn_captchaCode "C".
            if (src.Contains("~"))
            {
                zalverixType = Regex.Split(src, "~");

                // hdnCode later becomes the destination code passed with the file upload.
                hdnCode.Value = zalverixType[0].Trim();
                hdn_noRegDscFlag.Value = zalverixType[1].Trim();
                hdn_captchaCode.Value = zalverixType[2].Trim();
                zalverixType[3].Trim();
                zalverixType[4].Trim();

                hdnPan.Value = sPan.ToUpper().Trim();
                hdnAY.Value = sAy.Trim();

                // The second session string must hold at least three parts: form type, the 44AB
                // audit flag and the DSC flag, in that order.
                zalverixType = Regex.Split(zalverixDetails, "~");

                hdnFType.Value = zalverixType[0].Trim();
                hdnAudit_44AB.Value = zalverixType[1].Trim();
                hdnDSC.Value = zalverixType[2].Trim();

                // "FP" holds the return file's path and is not removed here, because
                // btnSubmit_Click reads it again.
                if (Session["FP"] == null)
                {
                    ShowOutput("<center><b><span class=\"clsRed\">"
                    + "Session Expired! Please login again.... </span></b><br /><br />"
                        + "<input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                    spnInfo.InnerText = "";
                    return;
                }

                hdnFPath.Value = Session["FP"].ToString();
                // Four cases follow. With noRegDscFlag "Y", an audited or DSC return stops with a
                // registration message, and any other return gets flag "N" and Init(). With
                // noRegDscFlag "N", an audited or DSC return gets flag "Y" and the signing applet,
                // and any other return gets flag "N" and Init(). For example, "N" with audit "Y"
                // and DSC "N" renders the applet.
                if (hdn_noRegDscFlag.Value == "Y")
                {
                    if (hdnAudit_44AB.Value == "Y" || hdnDSC.Value == "Y")
                    {
                        hdn_FlagDSC.Value = "Y";
                        ShowOutput("<center><b><span class=\"clsRed\">Your Digital Signature Certificate is not registered "
                            + "in e-Filing.<br/>If you wish to digitally sign the IT Return, Login With ---> "
                            + "Incometaxindiaefiling.gov.in <br/> GO TO ---> Profile Settings ---> "
                            + "Registered Digital Signature Certificate</span></b><br /><br />"
                            + "<input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                        spnInfo.InnerText = "";
                        return;
                    }
                    else
                    {
                        hdn_FlagDSC.Value = "N";
                        spnInfo.InnerHtml = "Please do not Refresh Or Go Back <br/>Processing Please Wait...............";
                        // Registers a client call to Init() to run once the page has loaded, so
                        // the user makes no choice in this case.
                        this.Page.ClientScript.RegisterStartupScript(this.Page.GetType(), "jsstring", "Init();", true);
                        return;
                    }
                }
                else
                {
                    if (hdnAudit_44AB.Value == "Y" || hdnDSC.Value == "Y")
                    {
                        hdn_FlagDSC.Value = "Y";
                        dvMain.Visible = true;
                        // The applet parameters name the hidden fields hdnFPath, hdnSig, hdnEncKey
                        // and hdnCerChain; btnSubmit_Click later reads hdnSig, hdnEncKey and
                        // hdnCerChain.
                        string Data = "<table width=\"100%\" id=\"signWithDscUsb\" align=\"center\">"
                            + "<tbody><tr style=\"padding-top: 4px;\" align=\"center\"><td>"
                            + "<object codebase=\"http://java.sun.com/products/plugin/autodl/jinstall-1_4-windows-i586.cab#Version=1,4,0,0\" "
                            + "width=\"200\" height=\"40\" mayscript=\"true\" classid=\"clsid:8AD9C840-044E-11D1-B3E9-00805F499D93\">"
                            + "<param name=\"code\" value=\"JALRIVIA_SIGN_XML\" />"
                            + "<param name=\"archive\" value=\"ItaxApplets/USBSignerApplet.jar\" />"
                            + "<param name=\"mayscript\" value=\"true\" />"
                            + "<param name=\"type\" value=\"application/x-java-applet;version=1.6.0-beta2\" />"
                            + "<param name=\"scriptable\" value=\"true\" />"
                            + "<param name=\"FPath\" value=\"hdnFPath\" />"
                            + "<param name=\"Sig\" value=\"hdnSig\" />"
                            + "<param name=\"Enc_Key\" value=\"hdnEncKey\" />"
                            + "<param name=\"Cer_Chain\" value=\"hdnCerChain\" />"
                            + "<comment>"
                            + "<embed type=\"application/x-java-applet;version=1.6\" code=\"JALRIVIA_SIGN_XML\" "
                            + "archive=\"ItaxApplets/USBSignerApplet.jar\" width=\"170\" height=\"40\" scriptable=\"true\" "
                            + "pluginspage=\"http://java.sun.com/products/plugin/index.html#download\" "
                            + "FPath=\"hdnFPath\" Sig=\"hdnSig\" Enc_Key=\"hdnEncKey\" Cer_Chain=\"hdnCerChain\"  />"
                            + "<noembed>USBSignerApplet applet cannot be started because Java Plugin 1.6 or "
                            + "newer is not installed.</noembed>"
                            + "</comment>"
                            + "</object></td></tr></tbody></table>";
                        dvDSC_Usb.InnerHtml = Data;
                        return;
                    }
                    else
                    {
                        hdn_FlagDSC.Value = "N";
                        spnInfo.InnerHtml = "Please do not Refresh Or Go Back <br/>Processing Please Wait...............";
                        this.Page.ClientScript.RegisterStartupScript(this.Page.GetType(), "jsstring", "Init();", true);
                        return;
                    }
                }
            }
            else
            {
                // A session code without "~" is treated like a bad link.
                ShowOutput("<center><b><span class=\"clsRed\">"
                    + "INVALID USE OF URL....</span></b><br /><br />"
                    + "<input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
            }
        }
    }
    #endregion

    #region btnSubmit_Click event
    /// <summary>
    /// Uploads the return, and for an unsigned upload continues to the e-verify-later page. Every
    /// exit writes its result through ShowOutput.
    /// </summary>
    protected void btnSubmit_Click(object sender, EventArgs e)
    {
        string sOutput = "";
        string sUrl = null;
        string sRefUrl = null;
        string sDestCode = null;
        string sFileName = null;
        string sFile = null;
        string DOB = null;
        string sUploadPost = "";
        // Both settings are on ServicePointManager, so they apply process-wide. POST bodies go out
        // without waiting for a 100-Continue reply, and only TLS 1.2 and 1.1 are offered.
        ServicePointManager.Expect100Continue = false;
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12 | SecurityProtocolType.Tls11;
        // The static delegate is created once. Removing it before adding it keeps a single copy on
        // the process-wide event however many times the button is clicked.
        if (RemoteCertValCallBack == null)
        {
            RemoteCertValCallBack = new RemoteCertificateValidationCallback(ValidateServerCertificate);
        }
        ServicePointManager.ServerCertificateValidationCallback -= RemoteCertValCallBack;
        ServicePointManager.ServerCertificateValidationCallback += RemoteCertValCallBack;
        System.Net.HttpWebResponse objWebResponse = null;
        // All four values are required, and they are removed once read, so a second submit reports
        // an expired session. "FP" and "Cc" are written back only on the download path below.
        if (Session["Cc"] != null && Session["FP"] != null && Session["referURL"] != null && Session["DOB"]!= null)
        {
            CookieContainer ccCookie = (CookieContainer)Session["Cc"];
            sFile = Session["FP"].ToString();
            sRefUrl = Session["referURL"].ToString();
            DOB = Session["DOB"].ToString();

            // Only the file name part of the path is sent with the upload; a path ending in
            // "\ret.xml" gives "ret.xml".
            FileInfo objFileInfo = new FileInfo(sFile);
            string sFilename2 = objFileInfo.Name;

            Session.Remove("Cc");
            Session.Remove("FP");
            Session.Remove("referURL");
            Session.Remove("DOB");

            sDestCode = hdnCode.Value.Trim();

            System.Collections.Specialized.NameValueCollection hepPost  =
                new System.Collections.Specialized.NameValueCollection();
            /// Prepare post params
            hepPost.Add("noRegDscFlag", hdn_noRegDscFlag.Value);
            hepPost.Add("retDtlsBean.panNo", hdnPan.Value.Trim());
            hepPost.Add("retDtlsBean.formName", hdnFType.Value.Trim());
            hepPost.Add("retDtlsBean.asstYear", hdnAY.Value.Trim());

            /// For 44AB true / false
            if (hdnAudit_44AB.Value == "Y")
            {
                // section44AB is sent only when the audit flag is "Y", while its __checkbox_
                // marker below is sent in every case.
                hepPost.Add("retDtlsBean.flagDetails.section44AB", "true");
            }
            hepPost.Add("__checkbox_retDtlsBean.flagDetails.section44AB", "true");

            hepPost.Add("retDtlsBean.flagDetails.dscFlag", hdn_FlagDSC.Value);
            hepPost.Add("captchaCode", hdn_captchaCode.Value);

            sUrl = "https://incometaxindiaefiling.gov.in/e-Filing/MyAccount/UploadReturn.html";
            dvMain.Visible = false;

            // In signing mode, a certificate chain shorter than 10 characters stops the flow
            // before any network call.
            if (hdn_FlagDSC.Value == "Y" && hdnCerChain.Value.Length < 10)
            {
                ShowOutput("<center><b><span class=\"clsRed\">Invalid Certificate on the USB Token !</span></b><br /><br />"
                    + "<input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                spnInfo.InnerText = "";
                return;
            }

            try
            {
                if (hdn_FlagDSC.Value == "Y")
                {
                    // The signing payload joins six values with "##@##", for example
                    // "P##@##F##@##A##@##S##@##K##@##C"; for unsigned uploads it stays empty.
                    sUploadPost = sUploadPost + hdnPan.Value.Trim() + "##@##";
                    sUploadPost = sUploadPost + hdnFType.Value.Trim() + "##@##";
                    sUploadPost = sUploadPost + hdnAY.Value.Trim() + "##@##";
                    sUploadPost = sUploadPost + hdnSig.Value.Trim() + "##@##";
                    sUploadPost = sUploadPost + hdnEncKey.Value.Trim() + "##@##";
                    sUploadPost = sUploadPost + hdnCerChain.Value.Trim();
                }

                objWebResponse = ObjM.GetWebResponseFileUpload(sUrl, sRefUrl, "POST",
                            "text/html,application/xhtml+xml,application/xml;q=0.9,*/*;q=0.8"
                            , ccCookie, hepPost,
                        sFile, sFilename2, sDestCode, sUploadPost);

                // Both the response and the reader are disposed even if ReadToEnd throws.
                using (objWebResponse)
                using (System.IO.StreamReader objReader = new System.IO.StreamReader(objWebResponse.GetResponseStream()))
                {
                    sOutput = objReader.ReadToEnd();
                }

                // A reply that still holds the upload form with its noRegDscFlag input means the
                // upload was refused. The text of the element with class "error" is shown in red.
                if (sOutput.Contains("id=\"UploadReturn\"") && sOutput.Contains("name=\"noRegDscFlag\""))      // invalid response
                {
                    sOutput = ObjM.GetDivInnTEXTByClass(sOutput, "error");
                    sOutput = "<span class=\"clsRed\">" + sOutput + "</span>";
                }
                else
                {
                    // Otherwise the request id is taken from the reply; a signed upload needs no
                    // further step.
                    sDestCode = ObjM.GETUPLOADCode(sOutput);

                    if (hdn_FlagDSC.Value == "Y")
                    {
                        sOutput = "Your Return has been uploaded successfully with DSC.";
                    }
                    else
                    {
                        // The e-verify-later request uses the upload URL as its referrer and posts
                        // only the request id.
                        sRefUrl = sUrl;

                        sUrl = "https://incometaxindiaefiling.gov.in/e-Filing/MyAccount/UploadReturnEverifyLater.html";

                        sPostString = String.Empty;
                        sPostString = sPostString + "requestId=" + sDestCode;

                        sOutput = ObjM.GetWebResponseString(sUrl, sRefUrl, "POST", "image/gif, text/html,application/xhtml+xml,"
                            + "application/xml;q=0.9,*/*;q=0.8", ccCookie,
                        "application/x-www-form-urlencoded", sPostString);

                        // The download link is rewritten only when the reply contains both the
                        // downloadITRV element and the link text; otherwise a plain success text
                        // is shown.
                        if (sOutput.Contains("id=\"downloadITRV\"") && sOutput.Contains("Download ZALVERIX-V"))
                        {
                            sDestCode = ObjM.GetFieldValue(sOutput, "UploadReturnEverifyLater_requestId", false, true);
                            string sZalverixInputs;
                            double destCode;
                            string encCode, cStr;
                            // Builds eight "#"-separated values: PAN, DOB and AY from this page,
                            // then five fields read from the reply. They are stored in session
                            // below.
                            sZalverixInputs = hdnPan.Value.Trim() + "#" + DOB + "#" + hdnAY.Value.Trim();
                            sZalverixInputs = sZalverixInputs + "#" + ObjM.GetFieldValue(sOutput, "UploadReturnEverifyLater_ackNumber",
                                false, true);
                            sZalverixInputs = sZalverixInputs + "#" + ObjM.GetFieldValue(sOutput, "ploadReturnEverifyLater_panNumber",
                                false, true);
                            sZalverixInputs = sZalverixInputs + "#" + ObjM.GetFieldValue(sOutput, "UploadReturnEverifyLater_asstYear",
                                false, true);
                            sZalverixInputs = sZalverixInputs + "#" + ObjM.GetFieldValue(sOutput, "UploadReturnEverifyLater_formName",
                                false, true);
                            sZalverixInputs = sZalverixInputs + "#" + ObjM.GetFieldValue(sOutput, "UploadReturnEverifyLater_dscFlag",
                                false, true);

                            sOutput = ObjM.GetDivInnTEXTByClass(sOutput, "mart10");
                            DateTime dt2 = DateTime.Now;
                            // Uses the same time-based scheme as Page_Load's check with a
                            // different factor, so the SCode handed to DownITRV_AfterEfile.aspx
                            // changes with the time.
                            destCode = Convert.ToDouble(dt2.ToString("yyyyddHHMM")) * 83.57;
                            encCode = destCode.ToString();
                            cStr = "downloadZalverixV('DownITRV_AfterEfile.aspx?ID=" + sDestCode.Trim() + "&SCode=" + encCode.Trim()
                                + "')";
                            // Replaces the parameterless client call in the returned fragment with
                            // one carrying the request id and code.
                            sOutput = sOutput.Replace("downloadZalverixV()", cStr);
                            // Puts the file path and logged-in cookies back in session alongside
                            // the inputs, for the download page to read.
                            Session["FP"] = sFile.Trim();
                            Session["Cc"] = ccCookie;
                            Session["ZALVERIX_Inputs"] = sZalverixInputs;
                        }
                        else
                        {
                            sOutput = "Your Return has been uploaded successfully.<br/>"
                                + "Now you have to e-Verify the return or send ZALVERIX-V to Bangalore CPC";
                        }
                    }
                }
                ShowOutput("<center><b>" + sOutput + "</b><br /><br />"
                    + "<input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                spnInfo.InnerText = "";
            }
            catch (System.Exception)
            {
                ShowOutput("<center><b><span class=\"clsRed\">"
                + "Error Occured While Resolving Url :" + ObjM.reqUrl + "</span></b><br /><br />"
                    + "<input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                spnInfo.InnerText = "";
                return;
            }
            // Logout runs only after the sequence completes without throwing. Its referrer is the
            // last URL requested, either the upload page or the e-verify page.
            sRefUrl = sUrl;
            ObjM.ITaxLogOut(sRefUrl, sDestCode, ccCookie);
            return;
        }
        else
        {
            ShowOutput("<center><b><span class=\"clsRed\">"
                + "Session Expired! Please login again.... </span></b><br /><br />"
                    + "<input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
            spnInfo.InnerText = "";
            return;
        }
    }
    #endregion

    #region RemoteCertValCallBack Method
    /// <summary>
    /// Accepts a server certificate only when the platform reports no SSL policy errors; the
    /// certificate and chain are not examined otherwise.
    /// </summary>
    private static bool ValidateServerCertificate(object sender,
        System.Security.Cryptography.X509Certificates.X509Certificate certificate,
        System.Security.Cryptography.X509Certificates.X509Chain chain,
        System.Net.Security.SslPolicyErrors sslPolicyErrors)
    {
        return sslPolicyErrors == System.Net.Security.SslPolicyErrors.None;
    }

    /// <summary>
    /// Static, so one delegate is shared by all page instances; it is created lazily in
    /// btnSubmit_Click.
    /// </summary>
    private static RemoteCertificateValidationCallback RemoteCertValCallBack;
    #endregion

    #region Error Msg Method
    /// <summary>
    /// The text is assigned as InnerHtml and rendered as markup, which is why callers pass full
    /// HTML, including the Close button.
    /// </summary>
    private void ShowOutput(string sOutput)
    {
        dvResult.InnerHtml = sOutput;
    }
    #endregion
}
