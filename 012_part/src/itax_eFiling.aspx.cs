/*
 * Uploads a prepared return file to the e-filing portal using the verification option chosen
 * earlier. On first load, Page_Load checks the U, AY and SCode parameters, where SCode must match
 * a value derived from the current time. It then splits the '~'-joined session strings "Code" and
 * "EfileOtherDetails" into hidden fields. Based on those fields it either hands off to the client
 * Init() script, requests an Aadhaar OTP, or renders a USB signer applet. The hidden fields carry
 * this state to btnSubmit_Click, which posts the file and form fields using cookies from session
 * and, on success, stores "Cc" and "ZALVERIX_Inputs" for GetAck_AfterEfile before registering
 * Call_GetAck() on the client.
 */
using ItaxWS;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Net;
using System.IO;
using iTextSharp.text.pdf;
using System.Text.RegularExpressions;
using System.Collections.Specialized;

public partial class itax_eFiling : System.Web.UI.Page
{
    private CookieContainer ccCookie = new CookieContainer();
    private ItaxWS.ITAXWS ObjM = new ItaxWS.ITAXWS();
    private string sPostString = string.Empty;

    protected void Page_Load(object sender, EventArgs e)
    {

        // Only the first GET does this setup; on postback the hidden fields return with the form,
        // and btnSubmit_Click reads them.
        if (!IsPostBack)
        {

           
            Page.ClientScript.RegisterStartupScript(this.GetType(), "alert", "disableBackButton1();", true);

            // Both panels start hidden, and at most one of the branches below shows one of them.
            dvMain.Visible = false;
            dvAadhaarOtp.Visible = false;

            string sPAN = null;
            string sAY = null;
            string sCode = null;
            string src = null;
            string sdoba=null;

            // The "yyyyddHHMM" format gives year, day of month, hour and month (MM is the month,
            // not minutes), so the product changes every hour. Convert.ToString formats the double
            // with the current culture.
            var nDateTime = Convert.ToDouble(DateTime.Now.ToString("yyyyddHHMM")) * 120.49;

            src = Convert.ToString(nDateTime);
                       

            // Request.Params searches the query string, form, cookies and server variables
            // together.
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

            if (sPAN == null || sAY == null || sCode == null)
            {
                Show_Alert("<div class=\"alert alert-danger\">INVALID USE OF URL....</div>");
                return;
            }

            // A code computed in a different hour no longer matches, so the link stops working
            // once the hour changes.
            if (sCode.Trim() != src.Trim())
            {                
                // Response.Redirect with one argument ends the response by throwing
                // ThreadAbortException, so the return is not reached on this path.
                Response.Redirect("Error.htm"); 
                return;
            }

            if (Session["Code"] == null || Session["EfileOtherDetails"] == null)
            {
                Show_Alert("<div class=\"alert alert-danger\">Session Expired! Please login again. </div>");
                spnInfo.InnerText = "";
                return;
            }

            string sOuput = Session["Code"].ToString().Trim();
            string sEfileOtherDetails = Session["EfileOtherDetails"].ToString().Trim();

            // Both keys are removed as soon as they are read, so reloading the page reports an
            // expired session.
            Session.Remove("Code");
            Session.Remove("EfileOtherDetails");

            if (sOuput.Contains("~"))
            {
                // Needs at least ten '~'-separated parts; indexes 0 to 9 fill the hidden fields in
                // the order shown, and the last one is the e-verify token that is checked below.
                string[] ZalverixUpload_Result = System.Text.RegularExpressions.Regex.Split(sOuput, "\\~");

                hdnCode.Value = ZalverixUpload_Result[0].Trim();
                hdn_noRegDscFlag.Value = ZalverixUpload_Result[1].Trim();  // Dsc Option
                hdn_EvcOption.Value = ZalverixUpload_Result[2].Trim();
                hdn_bankAccNo.Value = ZalverixUpload_Result[3].Trim();
                hdn_bankId.Value = ZalverixUpload_Result[4].Trim();
                hdn_nbUserId.Value = ZalverixUpload_Result[5].Trim();
                hdn_sec44AB.Value = ZalverixUpload_Result[6].Trim();
                hdn_sec92E.Value = ZalverixUpload_Result[7].Trim();
                hdn_captchaCode.Value = ZalverixUpload_Result[8].Trim();
                hdn_Everify.Value = ZalverixUpload_Result[9].Trim();
                hdnPan.Value = sPAN.ToUpper().Trim();
                hdnAY.Value = sAY.Trim();

                // The second string needs at least six parts; parts 3 and 4 are not read here.
                ZalverixUpload_Result = System.Text.RegularExpressions.Regex.Split(sEfileOtherDetails, "\\~");

                hdnFType.Value = ZalverixUpload_Result[0].Trim();
                hdnAudit_44AB.Value = ZalverixUpload_Result[1].Trim();
                hdnDSC.Value = ZalverixUpload_Result[2].Trim();
                sdoba = ZalverixUpload_Result[5].Trim();
                // "0" means there is no message; any other text is shown as HTML in sp_lblMsg.
                if(sdoba!="0")
                    {
                        sp_lblMsg.InnerHtml =  sdoba;
                    }
                // "FP" holds the path of the file to upload; it is checked here and read again on
                // submit.
                if (Session["FP"] == null)
                {
                    Show_Alert("<div class=\"alert alert-danger\">Session Expired! Please login again. </div>");
                    spnInfo.InnerText = "";
                    return;
                }
                
                hdnFPath.Value = Session["FP"].ToString(); 

                                
                string sEv = hdn_Everify.Value.Trim();
                                
                // These options need no further input here, so the page shows a wait message and
                // leaves the rest to the client Init() script. "ADHGEN$" does not contain "ADH$",
                // so the two Aadhaar branches never overlap.
                if (hdn_EvcOption.Value == "ITRV" || hdn_EvcOption.Value == "UNUSEDEVC" || sEv.Contains("ADH$"))
                {
                    spnInfo.InnerHtml = "<span class=\"box text-center\"><h3 class=\"color-b m-t-50\">Please do not Refresh Or Go Back</h3><p class=\"color-s\">Processing Please Wait...</p></span>";
                    Page.ClientScript.RegisterStartupScript(this.Page.GetType(), "jsstring", "Init();", true);
                    return;                    
                }
                else if (sEv.Contains("ADHGEN$"))
                {
                    // Requesting OTP generation needs the stored portal cookies and referring URL.
                    if ((Session["Cc"] != null) && (Session["referURL"] != null))
                    {
                        CookieContainer C = (CookieContainer)Session["Cc"];
                        string referURL = Session["referURL"].ToString();
                        string ID = hdnCode.Value.Trim();
                        string sUrl = "";
                        string sResult = "";
                        sUrl = "https://portal.incometaxindiaefiling.gov.in/e-Filing/OnlineZalverix/GenerateAadhaarOtpZalverix.html?ID=" + ID;

                          sResult = ObjM.GetWebResponseString(sUrl, referURL, "GET", "text/html,application/xhtml+xml,application/xml;q=0.9,*/*;q=0.8", C, null, null);

                          // The OTP input marker means the portal returned the OTP entry page, so
                          // the OTP box is shown.
                          if (sResult.Contains("id=\"aadhaarOtp\""))  // id="aadhaarOtp"
                          {
                              dvAadhaarOtp.Visible = true; 
                          }
                          else
                          {
                              Show_Alert("<div class=\"alert alert-danger\">Error Occured While Resolving Url :" + sUrl + "</div>");
                              spnInfo.InnerText = "";
                              return;
                          }
                                                
                    }
                    else
                    {
                        Show_Alert("<div class=\"alert alert-danger\">Session Expired! Please login again. </div>");
                        spnInfo.InnerText = "";
                        return;
                    }
                }
                else if (hdn_EvcOption.Value == "DSC")
                {
                    dvMain.Visible = true; 

                    // The applet parameters pass the ids of hidden fields: hdnFPath, hdnSig,
                    // hdnEncKey and hdnCerChain. btnSubmit_Click reads the last three for a DSC
                    // upload.
                    var MyHtml1 = "<table width=\"100%\" id=\"signWithDscUsb\" align=\"center\"><tbody><tr style=\"padding-top: 4px;\" align=\"center\"><td><object codebase=\"http://java.sun.com/products/plugin/autodl/jinstall-1_4-windows-i586.cab#Version=1,4,0,0\" width=\"200\" height=\"40\" mayscript=\"true\" classid=\"clsid:8AD9C840-044E-11D1-B3E9-00805F499D93\"><param name=\"code\" value=\"MDA_SIGN_XML\" /><param name=\"archive\" value=\"ItaxApplets/USBSignerApplet.jar\" /><param name=\"mayscript\" value=\"true\" /><param name=\"type\" value=\"application/x-java-applet;version=1.6.0-beta2\" /><param name=\"scriptable\" value=\"true\" /><param name=\"FPath\" value=\"hdnFPath\" /><param name=\"Sig\" value=\"hdnSig\" /><param name=\"Enc_Key\" value=\"hdnEncKey\" /><param name=\"Cer_Chain\" value=\"hdnCerChain\" /><comment><embed type=\"application/x-java-applet;version=1.6\" code=\"MDA_SIGN_XML\" archive=\"ItaxApplets/USBSignerApplet.jar\" width=\"170\" height=\"40\" scriptable=\"true\" pluginspage=\"http://java.sun.com/products/plugin/index.html#download\" FPath=\"hdnFPath\" Sig=\"hdnSig\" Enc_Key=\"hdnEncKey\" Cer_Chain=\"hdnCerChain\"  /><noembed>USBSignerApplet applet cannot be started because Java Plugin 1.6 or newer is not installed.</noembed></comment></object></td></tr></tbody></table>";                    
                    dvDSC_Usb.InnerHtml = MyHtml1;
                }
                else
                {
                    // Any other EVC option or token is unsupported and stops here.
                    Show_Alert("<div class=\"alert alert-danger\">Something went wrong !</div>");
                    spnInfo.InnerText = "";
                    return;
                }
            }
            else
            {
                Show_Alert("<div class=\"alert alert-danger\">INVALID USE OF URL....</div>");
                return;
            }

        }
    }
    /// <summary>
    /// Posts the return file and verification fields to the portal upload page. On success it
    /// passes the cookie container and the upload details through session to the acknowledgement
    /// page.
    /// </summary>
    protected void btnSubmit_Click(object sender, EventArgs e)
    {
        string sOutput = "";
        string referURL = null;
        string sUrl = null;
        string ID = null;
        string FPath = null;
        string sInputDetails = "";

        System.Net.ServicePointManager.Expect100Continue = false;
        System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12 | SecurityProtocolType.Tls11 | SecurityProtocolType.Tls;

        if (RemoteCertValCallBack == null)
        {
            RemoteCertValCallBack = new System.Net.Security.RemoteCertificateValidationCallback(ValidateServerCertificate);
        }

        // Removing and then combining keeps exactly one copy of this class's callback in the
        // process-wide list.
        System.Net.ServicePointManager.ServerCertificateValidationCallback = (System.Net.Security.RemoteCertificateValidationCallback)Delegate.Combine(Delegate.Remove(System.Net.ServicePointManager.ServerCertificateValidationCallback, RemoteCertValCallBack), RemoteCertValCallBack);

        HttpWebResponse objHttp = null;

        // All four keys are required, and each is removed right after it is read, so a failed
        // upload cannot be resubmitted from this page.
        if ((Session["Cc"] != null) && (Session["FP"] != null) && (Session["referURL"] != null) && (Session["DOB"] != null))
        {


            CookieContainer C = (CookieContainer)Session["Cc"];
            FPath = Session["FP"].ToString();
            referURL = Session["referURL"].ToString();
            string doba = Session["DOB"].ToString();
            // FileInfo is used only to get the file name that goes in the upload; the path itself
            // is passed on separately.
            FileInfo file = new FileInfo(FPath);
            String uploadfile = file.Name;            
            Session.Remove("Cc");
            Session.Remove("FP");
            Session.Remove("referURL");
            Session.Remove("DOB");
            
            ID = hdnCode.Value.Trim();

            // Field names follow the portal's form; the values come from hidden fields filled on
            // first load.
            NameValueCollection nameValues = new NameValueCollection();
            nameValues.Add("retDtlsBean.flagDetails.dscFlag", hdn_noRegDscFlag.Value);
            nameValues.Add("retDtlsBean.evcOption", hdn_EvcOption.Value);
            nameValues.Add("retDtlsBean.bankAccNumber", hdn_bankAccNo.Value);
            nameValues.Add("retDtlsBean.bankId", hdn_bankId.Value);
            nameValues.Add("retDtlsBean.nbUserId", hdn_nbUserId.Value);
            nameValues.Add("retDtlsBean.panNo", hdnPan.Value.Trim());
            nameValues.Add("retDtlsBean.formName", hdnFType.Value.Trim());
            nameValues.Add("retDtlsBean.asstYear", hdnAY.Value.Trim());
            nameValues.Add("retDtlsBean.flagDetails.section44AB", hdn_sec44AB.Value);
            nameValues.Add("retDtlsBean.sec92EFlag", hdn_sec92E.Value);
            nameValues.Add("captchaCode", hdn_captchaCode.Value);

            string sEvVerify = "";

            string sEv = hdn_Everify.Value.Trim();
            // The token prefix chooses the extra fields. For "EVC$ AB12", Replace and Trim leave
            // "AB12" as retDtlsBean.evc. "ADH$" adds the OTP and a confirmation flag after a GET
            // of the Aadhaar submit page. "ADHGEN$" takes the OTP the user typed. Any other token
            // adds nothing.
            if (sEv.Contains("EVC$"))
            {
                sEvVerify = sEv.Replace("EVC$", "").Trim();
                nameValues.Add("retDtlsBean.evc", sEvVerify);
            }
            else if (sEv.Contains("ADH$"))
            {
                sEvVerify = sEv.Replace("ADH$", "").Trim();
                nameValues.Add("aadhaarOtp", sEvVerify);
                nameValues.Add("userconfrmnFlag", "on");
                sUrl = "https://portal.incometaxindiaefiling.gov.in/e-Filing/OnlineZalverix/AadhaarSubmitOtpZalverix.html?ID=" + ID;
                string sResult = ObjM.GetWebResponseString(sUrl, referURL, "GET", "text/html,application/xhtml+xml,application/xml;q=0.9,*/*;q=0.8", C, null, null);
                
            }
            else if (sEv.Contains("ADHGEN$"))
            {
                sEvVerify = txtadhOtp.Value.Trim();
                nameValues.Add("aadhaarOtp", sEvVerify);
                nameValues.Add("userconfrmnFlag", "on");

            }
            
            // Both branches give the same URL after the rewrite below.
            if (referURL.Contains("www"))
            {
                sUrl = "https://www.incometaxindiaefiling.gov.in/e-Filing/MyAccount/UploadReturnWithOptedEVerification.html";
            }
            else
            {
                sUrl = "https://incometaxindiaefiling.gov.in/e-Filing/MyAccount/UploadReturnWithOptedEVerification.html";
            }

            sUrl = sUrl.Replace("https://www.", "https://").Replace("https://", "https://portal.");
            dvMain.Visible = false;
            dvAadhaarOtp.Visible = false;
            // The panels are hidden first so that this error is shown alone. A certificate chain
            // shorter than 10 characters counts as missing.
            if (hdn_EvcOption.Value == "DSC" && hdnCerChain.Value.Length < 10)
            {
                Show_Alert("<div class=\"alert alert-danger\">Invalid Certificate on the USB Token !</div>");
                spnInfo.InnerText = "";
                return;
            }


            try
            {
                // For DSC, the PAN, form type, year, signature, key and chain are joined with
                // "##@##" in that order; for other options the string stays empty.
                if (hdn_EvcOption.Value == "DSC")
                {
                    sInputDetails = sInputDetails + hdnPan.Value.Trim() + "##@##";
                    sInputDetails = sInputDetails + hdnFType.Value.Trim() + "##@##";
                    sInputDetails = sInputDetails + hdnAY.Value.Trim() + "##@##";
                    sInputDetails = sInputDetails + hdnSig.Value.Trim() + "##@##";
                    sInputDetails = sInputDetails + hdnEncKey.Value.Trim() + "##@##";
                    sInputDetails = sInputDetails + hdnCerChain.Value.Trim();
                }


                objHttp = ObjM.GetWebResponseFileUpload(sUrl, referURL, "POST", "text/html,application/xhtml+xml,application/xml;q=0.9,*/*;q=0.8", C, nameValues, FPath, uploadfile, ID, sInputDetails);
                using (StreamReader sr = new StreamReader(objHttp.GetResponseStream()))
                {
                    sOutput = sr.ReadToEnd();
                }

                // If the response is still the upload form (its page id plus the bank id field),
                // the upload was rejected, and the text of the error div is shown instead.
                if (sOutput.Contains("id=\"UploadReturnWithOptedEVerification\"") && sOutput.Contains("name=\"retDtlsBean.bankId\""))
                {
                    sOutput = ObjM.GetDivInnTEXTByClass(sOutput, "error");                    
                    Show_Alert("<div class=\"alert alert-danger\">" + sOutput + "</div>");
                    spnInfo.InnerText = "";
                    return;                    
                }

                

                ID = ObjM.GETUPLOADCode(sOutput);
                // The "PAN#AY#code#URL" layout matches the split in GetAck_AfterEfile, and sUrl
                // becomes its referring URL; a '#' inside any value would shift the later fields.
                var tmpStr = hdnPan.Value.Trim() + "#" + hdnAY.Value.Trim() + "#" + ID + "#" + sUrl.Trim();
                Session["Cc"] = C;
                Session["ZALVERIX_Inputs"] = tmpStr;

                // The message depends on the EVC option; each version includes a spAck div with a
                // loading image.
                if (hdn_EvcOption.Value == "DSC")
                {
                    sOutput = "<h3 class=\"bold\">Your Return has been uploaded <span class=\"f-green\">successfully</span> with DSC.</h3><div id='spAck'><br/>Getting Acknowledgement Number<br/><br/><img src=\"IMG/lg1.gif\" class=\"center-block img-responsive\" /></div>";
                }
                else if (hdn_EvcOption.Value == "UNUSEDEVC")
                {
                    sOutput = "<h3 class=\"bold\">Your Return has been uploaded <span class=\"f-green\">successfully</span> and verified with EVC.</h3><div id='spAck'><br/>Getting Acknowledgement Number<br/><br/><img src=\"IMG/lg1.gif\" class=\"center-block img-responsive\" /></div>";
                }
                else if (hdn_EvcOption.Value == "AADHAAR")
                {
                    sOutput = "<h3 class=\"bold\">Your Return has been uploaded <span class=\"f-green\">successfully</span> and verified with Aadhaar.</h3><div id='spAck'><br/>Getting Acknowledgement Number<br/><br/><img src=\"IMG/lg1.gif\" class=\"center-block img-responsive\" /></div>";
                }
                else
                {

                    sOutput = "<h3 class=\"bold\">Your Return has been uploaded <span class=\"f-green\">successfully !</span></h3><p class=\"color-s\">Now you have to e-Verify the return or send ZALVERIX-V to Bangalore CPC</p><div id='spAck'><br/>Getting Acknowledgement Number<br/><br/><img src=\"IMG/lg1.gif\" class=\"center-block img-responsive\" /></div>";


                }

                Show_Alert_Success(sOutput);
                spnInfo.InnerText = "";

                Page.ClientScript.RegisterStartupScript(this.GetType(), "alert", "Call_GetAck();", true);

            }
            catch (Exception ex)
            {
                // The exception detail is dropped; the message shows the last URL that ObjM
                // requested.
                Show_Alert("<div class=\"alert alert-danger\">Error Occured While Resolving Url :" + ObjM.reqUrl + "</div>");
                spnInfo.InnerText = "";
                return;
            }


        }
        else
        {
            Show_Alert("<div class=\"alert alert-danger\">Session Expired! Please login again. </div>");
            spnInfo.InnerText = "";
            return;
        }
    }

    private static System.Net.Security.RemoteCertificateValidationCallback RemoteCertValCallBack;

    private static bool ValidateServerCertificate(object sender, System.Security.Cryptography.X509Certificates.X509Certificate certificate, System.Security.Cryptography.X509Certificates.X509Chain chain, System.Net.Security.SslPolicyErrors sslPolicyErrors)
    {
        return sslPolicyErrors == System.Net.Security.SslPolicyErrors.None;
    }

    /// <summary>
    /// Replaces the whole content of dvResult, so only the last call is visible; the message is
    /// inserted as raw HTML together with a Close button.
    /// </summary>
    private void Show_Alert(string sOutput)
    {
        sOutput = "<center>" + sOutput + "<br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" class=\"btn btn-default b-round g-button\" /></center>";
        dvResult.InnerHtml = sOutput;
    }

    /// <summary>
    /// Same as Show_Alert but inside the success box with a check image.
    /// </summary>
    private void Show_Alert_Success(string sOutput)
    {
        sOutput = "<center><div class=\"box2 clsSuccess text-center\"><div class=\"col-xs-12 border_s text-center bold p-t-30 p-b-30\"><img src=\"IMG/check.png\" alt=\"\" class=\"img-responsive center-block\" />" + sOutput + "<br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" class=\"btn btn-default b-round g-button\" /></div></div></center>";
        dvResult.InnerHtml = sOutput;
    }
}
