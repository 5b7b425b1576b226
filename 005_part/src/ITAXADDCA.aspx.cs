/*
 * Adds a chartered accountant to a taxpayer's account on the income-tax e-filing portal by driving
 * the portal's web forms from the server, reusing a cookie container kept in session. Page_Load
 * checks the query-string values and a time-derived code, stores the values in session and
 * registers a client call to Init(). btnLoad_Click then runs in one of three modes chosen by the
 * hidden field hdn1: fetch a captcha, fetch it again, or post the add-CA form with hdn1 holding
 * the typed captcha. If the portal asks for confirmation, the follow-up form is saved in session,
 * and btnSubmit_Click posts it once the user picks option 1. Once a submission reaches a final
 * answer, a logout request carrying the request code parsed from the response is sent before the
 * result is shown.
 */
using System;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Net;
using System.IO;
using System.Net.Security;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;

public partial class ItaxAddCA : System.Web.UI.Page
{
    /// <summary>
    /// Helper object through which every portal request in this page is made and every response is
    /// parsed; its reqUrl is shown in the error messages.
    /// </summary>
    ItaxWS.ITAXWS ObjM = new ItaxWS.ITAXWS();
    /// <summary>
    /// Starts empty and, on the first captcha load, is replaced by the container taken from
    /// Session["Cc"]; that same container is written back so later postbacks keep the portal
    /// session.
    /// </summary>
    private CookieContainer ccCookie;
    private string sPostString;
    /// <summary>
    /// Static, so all requests in the process share one delegate instance; btnLoad_Click relies on
    /// that to remove and re-add the same handler on each click.
    /// </summary>
    private static RemoteCertificateValidationCallback RemoteCertValCallBack;
    public ItaxAddCA()
    {
        ccCookie = new CookieContainer();
        sPostString = string.Empty;
    }

    protected void Page_Load(object sender, EventArgs e)
    {
        if (!this.IsPostBack)
        {
            // Leaves no option chosen, so btnSubmit_Click sees the value "1" only after the user
            // has picked it.
            rdbtnSelect.SelectedIndex = -1;
            Panel1.Visible = false;
            Panel2.Visible = false;
            string sMembershipNo = null;
            string sAssYr = null;
            string sCode = null;
            string sSCode = null;
            string sSCode1 = null;
            string sFormeName = null;
            // Expected SCode: the current time formatted as yyyyddHHMM, read as a number and
            // multiplied by 43.67. In a .NET format string MM is the month, so the digits are
            // year, day, hour and month, and the value stays the same for a whole hour. The
            // caller's SCode must match the default string form of this double exactly.
            double res = (Convert.ToDouble(DateTime.Now.ToString("yyyyddHHMM"))) * 43.67;
            sSCode1 = res.ToString();
            // Each parameter is kept only when present and not blank after trimming; otherwise its
            // variable stays null and the check below catches it.
            if ((Request.Params["MN"] != null) && (Request.Params["MN"].Trim() != ""))
            {
                sMembershipNo = Request.Params["MN"].Trim();
            }
            if ((Request.Params["FN"] != null) && (Request.Params["FN"].Trim() != ""))
            {
                sFormeName = Request.Params["FN"].Trim();
            }
            if ((Request.Params["AY"] != null) && (Request.Params["AY"].Trim() != ""))
            {
                sAssYr = Request.Params["AY"].Trim();
            }
            if ((Request.Params["Code"] != null) && (Request.Params["Code"].Trim() != ""))
            {
                sCode = Request.Params["Code"].Trim();
            }
            if ((Request.Params["SCode"] != null) && (Request.Params["SCode"].Trim() != ""))
            {
                sSCode = Request.Params["SCode"].Trim();
            }

            // Code is not part of this check; if it was absent, Session["Code"] is stored as null
            // and the submit branch of btnLoad_Click later shows the session-expired message.
            if ((sAssYr == null) || (sSCode == null) || sFormeName == null || sMembershipNo == null)
            {
                ShowOutput("<center><b><span class=\"clsRed\">INVALID USE OF URL....</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                return;
            }
            else
            {
                // Any mismatch, including a link built in an earlier hour, sends the browser to
                // Error.htm instead of showing the form.
                if (sSCode.Trim() != sSCode1.Trim())
                {
                    Response.Redirect("Error.htm");
                }
                else
                {

                    // These values are consumed and then removed by the submit branch of
                    // btnLoad_Click.
                    Session["MemberShipNo"] = sMembershipNo;
                    Session["Fornname"] = sFormeName;
                    Session["AssYr"] = sAssYr;
                    Session["Code"] = sCode;

                    spnInfo.InnerHtml = "Please do not Refresh Or Go Back <br/>Processing Please Wait...............";
                    Page.ClientScript.RegisterStartupScript(Page.GetType(), "jsstring", "Init();", true);
                }
            }
        }
    }

    /// <summary>
    /// Chooses its work from hdn1: an empty value loads the first captcha, "2" loads a new one, and
    /// any other value is taken as the captcha answer and submitted with the add-CA form. A failure
    /// in any branch shows the last request URL held by ObjM and stops.
    /// </summary>
    protected void btnLoad_Click(object sender, EventArgs e)
    {

        string sResponse = null;
        string sReferURL = null;
        string sURL = null;
        string smd = null;
        string captchaFolderPath = Server.MapPath("~/IMG/");

        // Process-wide settings: skip the Expect: 100-continue handshake on POSTs and use TLS 1.2
        // for the portal requests that follow.
        ServicePointManager.Expect100Continue = false;
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12;
        if (RemoteCertValCallBack == null)
        {
            RemoteCertValCallBack = new RemoteCertificateValidationCallback(ValidateServerCertificate);
        }
        // Removing before adding leaves exactly one copy of the handler on the static event, no
        // matter how many postbacks have run.
        ServicePointManager.ServerCertificateValidationCallback -= RemoteCertValCallBack;
        ServicePointManager.ServerCertificateValidationCallback += RemoteCertValCallBack;
        HttpWebResponse webResponse = null;
        // First pass: the portal cookies must already be in Session["Cc"]; without them the page
        // reports an expired session and stops.
        if (hdn1.Value == "")
        {
            if (Session["Cc"] != null)
            {
                ccCookie = (CookieContainer)Session["Cc"];
                // The session entry is cleared while the request runs and restored only after it
                // succeeds, so a failed captcha fetch leaves no cookie container in session.
                Session["Cc"] = null;
            }
            else
            {
                ShowOutput("<center><b><span class=\"clsRed\">Session Expired! Please login again.... </span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                spnInfo.InnerText = "";
                return;
            }

            try
            {
                // Session["referURL"] is never set on this page; if it is missing, ToString throws
                // and the catch shows the error message.
                sReferURL = Session["referURL"].ToString();
                sURL = "https://incometaxindiaefiling.gov.in/e-Filing/CreateCaptcha.do?0.8241880585541884";
                webResponse = ObjM.GetWebResponse(sURL, sReferURL, "GET", "text/html,application/xhtml+xml,application/xml;q=0.9,*/*;q=0.8", ccCookie, null, null);

                // Stored back before the image is read, so the captcha and the later form post
                // share the same portal cookies.
                Session["Cc"] = ccCookie;
                Stream stResponse = webResponse.GetResponseStream();
                // ObjM writes the captcha image stream into the ~/IMG/ folder, and Panel1 is made
                // visible for the captcha entry.
                ObjM.ReadCapchaFile(stResponse, captchaFolderPath);
                Panel1.Visible = true;
                spnInfo.InnerText = "";
            }
            catch (Exception ex)
            {
                ShowOutput("<center><b><span class=\"clsRed\">Error Occured While Resolving Url :" + ObjM.reqUrl + "</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                spnInfo.InnerText = "";
                return;
            }
        }
        else if (hdn1.Value == "2")
        {
            try
            {
                // Reload branch, reached when hdn1 is "2": fetches a fresh captcha with the
                // cookies from session and leaves the panels as they are.
                sReferURL = Session["referURL"].ToString();
                sURL = "https://incometaxindiaefiling.gov.in/e-Filing/CreateCaptcha.do?0.8241880585541884";
                CookieContainer Cc = (CookieContainer)Session["Cc"];
                Session["Cc"] = null;

                webResponse = ObjM.GetWebResponse(sURL, sReferURL, "GET", "image/gif, image/jpeg, image/pjpeg, image/pjpeg, application/x-shockwave-flash, application/vnd.ms-excel, application/vnd.ms-powerpoint, application/msword, application/xaml+xml, application/x-ms-xbap, application/x-ms-application,text/html,application/xhtml+xml,application/xml, */*", Cc);
                // Put back so the next reload or the submission reuses the same portal session.
                Session["Cc"] = Cc;
                Stream stResponse = webResponse.GetResponseStream();
                ObjM.ReadCapchaFile(stResponse, captchaFolderPath);
                Response.Flush();
            }
            catch (Exception ex)
            {
                ShowOutput("<center><b><span class=\"clsRed\">Error Occured While Resolving Url :" + ObjM.reqUrl + "</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                spnInfo.InnerText = "";
                return;
            }
        }
        else
        {
            try
            {
                // Submit branch. Only these five keys are checked; Fornname and UID are read as
                // well, and if either is null its ToString throws and the catch reports an error.
                if ((Session["CAName"] != null) && (Session["referURL"] != null) && (Session["Code"] != null) && (Session["MemberShipNo"] != null) && (Session["AssYr"] != null))
                {
                    string sCaName = null;
                    string sCode = null;
                    string sMembershipNo = null;
                    string sAssYr = null;
                    string sFormeName = null;
                    string sPAN = null;
                    sCaName = Session["CAName"].ToString();
                    sReferURL = Session["referURL"].ToString();
                    sCode = Session["Code"].ToString();
                    sMembershipNo = Session["MemberShipNo"].ToString();
                    sFormeName = Session["Fornname"].ToString();
                    sAssYr = Session["AssYr"].ToString();
                    sPAN = Session["UID"].ToString();

                    // Every key is removed before the post, so each set of values serves one
                    // submission; a repeated postback finds them gone and shows the
                    // session-expired message.
                    Session.Remove("CAName");
                    Session.Remove("referURL");
                    Session.Remove("Code");
                    Session.Remove("MemberShipNo");
                    Session.Remove("Fornname");
                    Session.Remove("AssYr");
                    Session.Remove("UID");

                    // Form body for the portal's add-CA action. Each value is URL-encoded and the
                    // captcha answer comes from hdn1; for example, a CA name of "A B" is sent as
                    // caName=A+B.
                    sPostString = string.Empty;
                    sPostString += "requestId=" + HttpUtility.UrlEncode(sCode.Trim()) + "";
                    sPostString += "&pan=" + HttpUtility.UrlEncode(sPAN.Trim()) + "";
                    sPostString += "&membershipNumber=" + HttpUtility.UrlEncode(sMembershipNo.Trim()) + "";
                    sPostString += "&caName=" + HttpUtility.UrlEncode(sCaName.Trim()) + "";
                    sPostString += "&formName=" + HttpUtility.UrlEncode(sFormeName.Trim()) + "";
                    sPostString += "&assessmentYear=" + HttpUtility.UrlEncode(sAssYr.Trim()) + "";
                    sPostString += "&captchaCode=" + HttpUtility.UrlEncode(hdn1.Value.Trim()) + "";
                    sPostString += "&buttonType=Submit";

                    sURL = "https://incometaxindiaefiling.gov.in/e-Filing/MyAccount/addCAAction.html";
                    // Unlike the values above, the cookie container stays in session; only the
                    // confirmation path below writes it again.
                    CookieContainer Cc = (CookieContainer)Session["Cc"];
                    sResponse = ObjM.GetWebResponseString(sURL, sReferURL, "POST", "image/gif, image/jpeg, image/pjpeg, image/pjpeg, application/x-shockwave-flash, application/vnd.ms-excel, application/vnd.ms-powerpoint, application/msword, application/xaml+xml, application/x-ms-xbap, application/x-ms-application,text/html,application/xhtml+xml,application/xml,text/css, */*", Cc, "application/x-www-form-urlencoded", sPostString);
                    // The request code is replaced by the one parsed from the response; it becomes
                    // the requestId of any follow-up form and the ID of the logout call.
                    sCode = ObjM.GETUPLOADCode(sResponse);
                    spnInfo.InnerText = "";
                    // If the response still contains the addCAAction form, the portal sent the
                    // form back with errors instead of a result page.
                    if (sResponse.Contains("id=\"addCAAction\""))
                    {
                        // A captcha error sets the message first; an actionErrors block, when
                        // present, replaces it with the portal's own text.
                        if (sResponse.Contains("errorFor=\"addCAAction_captchaCode\""))
                        {
                            smd = "Invalid Image Code. Please enter the number as appearing in the Image.";
                        }
                        if (sResponse.Contains("id=\"actionErrors\""))
                        {
                            smd = ObjM.GetDivInnTEXTById(sResponse, "actionErrors");
                            // The portal wants confirmation: build the shorter follow-up form with
                            // the new request code, save it and the cookies in session for
                            // btnSubmit_Click, show Panel2 and return without logging out.
                            if (smd.Contains("Would you like to proceed with the change?"))
                            {
                                Panel2.Visible = true;
                                sPostString = string.Empty;
                                sPostString += "requestId=" + HttpUtility.UrlEncode(sCode.Trim()) + "";
                                sPostString += "&pan=" + HttpUtility.UrlEncode(sPAN.Trim()) + "";
                                sPostString += "&membershipNumber=" + HttpUtility.UrlEncode(sMembershipNo.Trim()) + "";
                                sPostString += "&caName=" + HttpUtility.UrlEncode(sCaName.Trim()) + "";
                                sPostString += "&captchaCode=" + HttpUtility.UrlEncode(hdn1.Value.Trim()) + "";
                                Session["sPostString"] = sPostString.Trim();
                                Session["Cc"] = null;
                                Session["Cc"] = Cc;
                                ShowOutput("<center><b><span class=\"clsRed\">" + smd + "</span></b></center>");
                                return;
                            }
                        }
                        // Error outcome: log out using the parsed code, then show the message. If
                        // neither error marker matched, smd is still null and concatenates as
                        // empty text.
                        sReferURL = sURL;
                        sURL = "https://incometaxindiaefiling.gov.in/e-Filing/Logout.html?ID=" + sCode.Trim() + "";
                        webResponse = ObjM.GetWebResponse(sURL, sReferURL, "GET", "text/html,application/xhtml+xml,application/xml;q=0.9,*/*;q=0.8", Cc);
                        ShowOutput("<center><b><span class=\"clsRed\">" + smd + "</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                    }
                    else
                    {
                        // No addCAAction form in the response means the post was accepted: log
                        // out, then show only the inner text of the element with class "success".
                        sReferURL = sURL;
                        sURL = "https://incometaxindiaefiling.gov.in/e-Filing/Logout.html?ID=" + sCode.Trim() + "";
                        webResponse = ObjM.GetWebResponse(sURL, sReferURL, "GET", "text/html,application/xhtml+xml,application/xml;q=0.9,*/*;q=0.8", Cc);

                        sResponse = ObjM.GetDivInnTEXTByClass(sResponse, "success");
                        ShowOutput(sResponse);
                    }
                }
                else
                {
                    ShowOutput("<center><b><span class=\"clsRed\">Session Expired! Please login again.... </span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                    spnInfo.InnerText = "";
                    Panel1.Visible = false;
                    return;
                }
            }
            catch (Exception ex)
            {
                // Any exception in the submit branch, including a missing session value, ends
                // here; Panel1 is hidden so no further captcha can be entered.
                ShowOutput("<center><b><span class=\"clsRed\">Error Occured While Resolving Url :" + ObjM.reqUrl + "</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                spnInfo.InnerText = "";
                Panel1.Visible = false;
                return;
            }
        }
    }
    /// <summary>
    /// Accepts the server certificate only when the platform reports no SSL policy errors, so a
    /// name mismatch or an untrusted chain makes the request fail.
    /// </summary>
    private static bool ValidateServerCertificate(
        object sender,
        X509Certificate certificate,
        X509Chain chain,
        SslPolicyErrors sslPolicyErrors)
    {
        return sslPolicyErrors == SslPolicyErrors.None;
    }
    /// <summary>
    /// Sets the string as raw HTML in dvResult; every caller passes ready-made markup.
    /// </summary>
    private void ShowOutput(string sOutput)
    {
        dvResult.InnerHtml = sOutput;
    }

    /// <summary>
    /// Second step after the portal's confirmation prompt: posts the form saved by btnLoad_Click
    /// when option 1 is chosen. Both session entries are cleared before anything else, so each
    /// confirmation can be sent only once; any other choice shows a close message instead.
    /// </summary>
    protected void btnSubmit_Click(object sender, EventArgs e)
    {
        Panel2.Visible = false;
        string sResponse = null;
        string sReferURL = null;
        string sURL = null;
        string sCode = null;

        if ((Session["sPostString"] != null) && (Session["Cc"] != null))
        {
            sPostString = Session["sPostString"].ToString();
            CookieContainer Cc = (CookieContainer)Session["Cc"];
            Session.Remove("sPostString");
            Session["Cc"] = null;

            // Option 1 confirms; the referrer is set to the add-CA action page that produced the
            // prompt.
            if (rdbtnSelect.SelectedValue == "1")
            {
                sReferURL = "https://incometaxindiaefiling.gov.in/e-Filing/MyAccount/addCAAction.html";
                sURL = "https://incometaxindiaefiling.gov.in/e-Filing/MyAccount/addFormLinkCA.html";
                sResponse = ObjM.GetWebResponseString(sURL, sReferURL, "POST", "image/gif, image/jpeg, image/pjpeg, image/pjpeg, application/x-shockwave-flash, application/vnd.ms-excel, application/vnd.ms-powerpoint, application/msword, application/xaml+xml, application/x-ms-xbap, application/x-ms-application,text/html,application/xhtml+xml,application/xml,text/css, */*", Cc, "application/x-www-form-urlencoded", sPostString);
                // The code parsed from this response is used as the logout ID; the logout response
                // itself is not read.
                sCode = ObjM.GETUPLOADCode(sResponse);
                sReferURL = sURL;
                sURL = "https://incometaxindiaefiling.gov.in/e-Filing/Logout.html?ID=" + sCode.Trim() + "";
                ObjM.GetWebResponse(sURL, sReferURL, "GET", "text/html,application/xhtml+xml,application/xml;q=0.9,*/*;q=0.8", Cc);
                sResponse = ObjM.GetDivInnTEXTByClass(sResponse, "success");
                ShowOutput(sResponse);
            }
            else
            {
                ShowOutput("<center><b><span class=\"clsRed\">Please Close this window for Security reason</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                spnInfo.InnerText = "";
                return;
            }
        }
        else
        {
            ShowOutput("<center><b><span class=\"clsRed\">Session Expired! Please login again.... </span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
            spnInfo.InnerText = "";
            Panel1.Visible = false;
            return;
        }
    }
}
