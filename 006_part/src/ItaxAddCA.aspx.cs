/*
 * Automates adding a chartered accountant, by membership number, to a taxpayer's account on the
 * Indian income tax e-filing portal, by replaying the portal's own page requests with a cookie
 * container kept in session state. Page_Load checks the query string and copies its values into
 * session. btnLoad_Click then works in three modes chosen by the hidden field hdn1: look up the
 * accountant and fetch a captcha, refresh the captcha, or post the add request with the captcha
 * text the user typed. If the portal asks whether to replace an existing link, btnSubmit_Click
 * sends that confirmation. Each step takes the session values it needs and removes them, so the
 * steps only work in this order and only once each.
 */
using System;
using System.Net;
using System.Web;
using ItaxWS;

public partial class ItaxAddCA : System.Web.UI.Page
{
    /// <summary>
    /// Cookie container for the portal session; btnLoad_Click's first mode fills it from session,
    /// while other branches use local containers of the same name.
    /// </summary>
    private CookieContainer ccCookie;
    /// <summary>
    /// Form-encoded body for the portal POSTs, built field by field with each value URL-encoded.
    /// </summary>
    private string sPostString;
    /// <summary>
    /// Static so every page instance shares one delegate; the same instance can then be detached
    /// and re-attached on the process-wide ServicePointManager without stacking duplicates.
    /// </summary>
    private static System.Net.Security.RemoteCertificateValidationCallback RemoteCertValCallBack;

    /// <summary>
    /// Helper used for every portal request, for logging out, and for pulling codes, fields and div
    /// text out of returned HTML.
    /// </summary>
    ITAXWS ObjM = new ITAXWS();
    public ItaxAddCA()
    {
        ccCookie = new CookieContainer();
        sPostString = string.Empty;
    }

    /// <summary>
    /// On the first GET only, reads the launch parameters, checks them against a time-derived
    /// token, and stores them for the later postbacks.
    /// </summary>
    protected void Page_Load(object sender, EventArgs e)
    {
        if (!IsPostBack)
        {
            // Clears the confirmation choice and hides both panels until btnLoad_Click or the
            // confirmation step shows them.
            rdbtnSelect.SelectedIndex = -1;
            Panel1.Visible = false;
            Panel2.Visible = false;

            string sUrl = null;
            string sUsrID = null;
            string sMembershipNo = null;
            string sAySS = null;
            string sCode = null;
            string sForm = null;
            string sValue = null;
            // The expected token is the current time formatted as "yyyyddHHMM", turned into a
            // number and multiplied by 43.67; SCode must match its string form, so a link works
            // only while that formatted value stays the same.
            double sSess = Convert.ToDouble(System.DateTime.Now.ToString("yyyyddHHMM")) * 43.67;
            sValue = sSess.ToString();

            // Each parameter is taken only when present and not blank after trimming; otherwise
            // its variable stays null.
            if (Request.Params["U"] != null && Request.Params["U"].Trim() != "")
            {
                sUsrID = Request.Params["U"].Trim();
            }

            if (Request.Params["MN"] != null && Request.Params["MN"].Trim() != "")
            {
                sMembershipNo = Request.Params["MN"].Trim();
            }

            if (Request.Params["FN"] != null && Request.Params["FN"].Trim() != "")
            {
                sForm = Request.Params["FN"].Trim();
            }

            if (Request.Params["AY"] != null && Request.Params["AY"].Trim() != "")
            {
                sAySS = Request.Params["AY"].Trim();
            }

            if (Request.Params["Code"] != null && Request.Params["Code"].Trim() != "")
            {
                sCode = Request.Params["Code"].Trim();
            }

            if (Request.Params["SCode"] != null && Request.Params["SCode"].Trim() != "")
            {
                sUrl = Request.Params["SCode"].Trim();
            }

            // Code is the only parameter not required here; any other missing one ends the page
            // with a message and no session values.
            if (sUsrID == null || sAySS == null || sUrl == null || sForm == null || sMembershipNo == null)
            {
                ShowOutput("<center><b><span class=\"clsRed\">INVALID USE OF URL....</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
            }
            else
            {
                // Response.Redirect(string) ends the response, so a token mismatch never reaches
                // the session writes below.
                if (sUrl.Trim() != sValue.Trim())
                {
                    Response.Redirect("Error.htm");
                }
                Session["Uid"] = sUsrID;
                Session["MemberShipNo"] = sMembershipNo;
                Session["Formname"] = sForm;
                Session["AssYr"] = sAySS;
                Session["Code"] = sCode;

                spnInfo.InnerHtml = "Please do not Refresh Or Go Back <br/>Processing Please Wait...............";
                // Queues the client-side Init() call to run once the page loads.
                Page.ClientScript.RegisterStartupScript(this.GetType(), "jsstring", "Init();", true);
            }
          
        }
    }

    /// <summary>
    /// Handles all three modes of the add-CA flow, picked by hdn1: empty means the first lookup,
    /// "2" means a new captcha, and any other value is taken as the captcha text to submit.
    /// </summary>
    protected void btnLoad_Click(object sender, EventArgs e)
    {
        string sHTML = null;
        string sUrl = null;
        string sUsrID = null;
        string sAay = null;
        string sSRC = null;
        string sCode = null;
        string sValue = null;
        string sCAName = null;
        string sUserType = "";
        string sMembershipNumber = null;
        string sForm = null;
        string imgPath = Server.MapPath("~/IMG/");

        // These ServicePointManager settings are process-wide and affect every outgoing request,
        // not just this page's.
        System.Net.ServicePointManager.Expect100Continue = false;
        // TLS 1.0, TLS 1.1 (768) and TLS 1.2 (3072)
        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls | (System.Net.SecurityProtocolType)768 | (System.Net.SecurityProtocolType)3072;

        if (RemoteCertValCallBack == null)
        {
            RemoteCertValCallBack = new System.Net.Security.RemoteCertificateValidationCallback(ValidateServerCertificate);
        }
        // Removing before adding keeps exactly one copy of the handler attached, however many
        // postbacks run.
        System.Net.ServicePointManager.ServerCertificateValidationCallback -= RemoteCertValCallBack;
        System.Net.ServicePointManager.ServerCertificateValidationCallback += RemoteCertValCallBack;

        if (hdn1.Value == "")
        {
            // The cookie container, code, referrer and membership number are consumed here; they
            // are written back at the end of this branch only when the accountant is found.
            if (Session["Cc"] != null && Session["Code"] != null && Session["referURL"] != null && Session["MemberShipNo"] != null)
            {
                ccCookie = (CookieContainer)Session["Cc"];
                sCode = Session["Code"].ToString();
                sSRC = Session["referURL"].ToString();
                sMembershipNumber = Session["MemberShipNo"].ToString();

                Session["Cc"] = null;
                Session["Code"] = null;
                Session["referURL"] = null;
                Session["MemberShipNo"] = null;
            }
            else
            {
                ShowOutput("<center><b><span class=\"clsRed\">Session Expired! Please login again.... </span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");

                spnInfo.InnerText = "";
                return;
            }

            try
            {
                // The first request goes to the portal's add-CA page using the stored code; the
                // code and userType for the next steps are then taken from its HTML.
                sUrl = "https://incometaxindiaefiling.gov.in/e-Filing/MyAccount/addCALink.html?ID=" + sCode.Trim();
                sHTML = ObjM.GetWebResponseString(sUrl, sSRC, "GET", "text/html,application/xhtml+xml,application/xml;q=0.9,*/*;q=0.8", ccCookie, null, null);
                sCode = ObjM.GETUPLOADCode(sHTML);
                sUserType = ObjM.GetFieldValue(sHTML, "userType", false, false);
                // Each request sends the previous URL as its referrer, so sSRC always trails sUrl
                // by one step.
                sSRC = sUrl;
                sUrl = "https://incometaxindiaefiling.gov.in/e-Filing/MyAccount/getCADetail.html?ID=" + sCode.Trim() + "&membershipNumber=" + sMembershipNumber.Trim();
                sHTML = ObjM.GetWebResponseString(sUrl, sSRC, "GET", "text/html,application/xhtml+xml,application/xml;q=0.9,*/*;q=0.8", ccCookie, null, null);
                // Removing the caName tags leaves the bare accountant name; the literal text
                // "null" means the membership number matched nothing.
                sHTML = sHTML.Replace("<caName>", "");
                sHTML = sHTML.Replace("</caName>", "");
                string sHTMLTrim = sHTML.Trim();
                if (sHTMLTrim == "null")
                {
                    // On no match the portal session is logged out, and the session values removed
                    // above are not restored.
                    ObjM.ITaxLogOut(sSRC, sCode, ccCookie);
                    sHTML = "The membership number is not registered with eFiling application.";
                    ShowOutput("<center><b><span class=\"clsRed\">" + sHTML + "</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                    spnInfo.InnerText = "";
                    return;
                }
                else
                {
                    // Saves the state the submit mode needs, including the resolved accountant
                    // name and user type.
                    Session["Cc"] = ccCookie;
                    Session["Code"] = sCode;
                    Session["referURL"] = sSRC;
                    Session["MemberShipNo"] = sMembershipNumber;
                    Session["CAName"] = sHTML.Trim();
                    Session["UserType"] = sUserType.Trim();
                }

                // setCapcha fetches the captcha image into the IMG folder and returns "OK" on
                // success; any other return is shown to the user as the message.
                sValue = ObjM.setCapcha(sSRC, ccCookie, imgPath);
                
                if (sValue != "OK")
                {
                    ShowOutput("<center><b><span class=\"clsRed\">" + sValue + "</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                    spnInfo.InnerText = "";
                    return;
                }
                else
                {
                    spnInfo.InnerText = "";
                    Panel1.Visible = true;
                }

            }
            catch (Exception Exc)
            {
                // Any failure in the lookup shows the helper's reqUrl, HTML-encoded, and stops
                // without restoring session state.
                ShowOutput("<center><b><span class=\"clsRed\">Error Occured While Resolving Url :" + HttpUtility.HtmlEncode(ObjM.reqUrl) + "</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");

                spnInfo.InnerText = "";

            }
        }
        else if (hdn1.Value == "2")
        {
            // Captcha refresh needs only the referrer and cookies, and leaves both in session for
            // the later submit.
            if (Session["referURL"] == null || Session["Cc"] == null)
            {
                ShowOutput("<center><b><span class=\"clsRed\">Session Expired! Please login again.... </span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                spnInfo.InnerText = "";
                return;
            }
            sSRC = Session["referURL"].ToString();
            CookieContainer ccCookie = (CookieContainer)Session["Cc"];
            Session["Cc"] = null;
            Session["Cc"] = ccCookie;
            sValue = ObjM.setCapcha(sSRC, ccCookie, imgPath);
            if (sValue != "OK")
            {
                ShowOutput("<center><b><span class=\"clsRed\">" + sValue + "</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");

                spnInfo.InnerText = "";
                return;
            }
            else
            {
                // The new captcha was written to disk, so the response is flushed without changing
                // the result area.
                Response.Flush();
                return;
            }
        }
        else
        {
            try
            {
                // All the values gathered so far are read and then removed, so a second submit
                // with the same session reports an expired session.
                if (Session["CAName"] != null && Session["referURL"] != null && Session["Code"] != null && Session["MemberShipNo"] != null && Session["AssYr"] != null)
                {
                    sCAName = Session["CAName"].ToString();
                    sSRC = Session["referURL"].ToString();
                    sCode = Session["Code"].ToString();
                    sMembershipNumber = Session["MemberShipNo"].ToString();
                    sForm = Session["Formname"].ToString();
                    sAay = Session["AssYr"].ToString();
                    sUsrID = Session["Uid"].ToString();
                    sUserType = Session["UserType"].ToString();

                    Session.Remove("CAName");
                    Session.Remove("referURL");
                    Session.Remove("Code");
                    Session.Remove("MemberShipNo");
                    Session.Remove("Formname");
                    Session.Remove("AssYr");
                    Session.Remove("Uid");
                    Session.Remove("UserType");
                }
                else
                {
                    ShowOutput("<center><b><span class=\"clsRed\">Session Expired! Please login again.... </span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                    spnInfo.InnerText = "";
                    return;
                }

                // The cookie container is also removed; only the confirmation branch below puts it
                // back.
                CookieContainer ccCookie = (CookieContainer)Session["Cc"];
                Session.Remove("Cc");
                sPostString = string.Empty;
                sPostString += "requestId=" + HttpUtility.UrlEncode(sCode.Trim());
                sPostString += "&addCABean.pan=" + HttpUtility.UrlEncode(sUsrID.Trim());
                sPostString += "&addCABean.userId=" + HttpUtility.UrlEncode(sUsrID.Trim());
                sPostString += "&userType=" + HttpUtility.UrlEncode(sUserType);
                // cafieldval is always sent empty.
                sPostString += "&cafieldval=";
                sPostString += "&addCABean.membershipNumber=" + HttpUtility.UrlEncode(sMembershipNumber.Trim());
                sPostString += "&caName=" + HttpUtility.UrlEncode(sCAName.Trim());
                sPostString += "&addCABean.formName=" + HttpUtility.UrlEncode(sForm.Trim());
                sPostString += "&addCABean.assessmentYear=" + HttpUtility.UrlEncode(sAay.Trim());
                // hdn1 holds the captcha text the user typed.
                sPostString += "&captchaCode=" + HttpUtility.UrlEncode(hdn1.Value.Trim());
                sPostString += "&buttonType=Submit";
                sUrl = "https://incometaxindiaefiling.gov.in/e-Filing/MyAccount/addCAAction.html";

                sHTML = ObjM.GetWebResponseString(sUrl, sSRC, "POST", "image/gif, image/jpeg, image/pjpeg, image/pjpeg, application/x-shockwave-flash, application/vnd.ms-excel, application/vnd.ms-powerpoint, application/msword, application/xaml+xml, application/x-ms-xbap, application/x-ms-application,text/html,application/xhtml+xml,application/xml,text/css, */*", ccCookie, "application/x-www-form-urlencoded", sPostString);
                // The portal returns a fresh request code in each page; it is needed for the
                // confirmation body and for logout.
                sCode = ObjM.GETUPLOADCode(sHTML);
                // A response that still contains the addCAAction form is treated as a rejection;
                // anything else is read as the success page.
                if (sHTML.Contains("id=\"addCAAction\""))
                {
                    if (sHTML.Contains("errorFor=\"addCAAction_captchaCode\""))
                    {
                        // If actionErrors is also present, its text below replaces this captcha
                        // message; if neither is present, sValue stays null and an empty red line
                        // is shown.
                        sValue = "Invalid Image Code. Please enter the number as appearing in the Image.";
                    }
                    if (sHTML.Contains("id=\"actionErrors\""))
                    {
                        sValue = ObjM.GetDivInnTEXTById(sHTML, "actionErrors");
                        // This prompt means the accountant link already exists and can be
                        // replaced, so the confirmation body and cookies are kept for
                        // btnSubmit_Click and the portal session stays logged in.
                        if (sValue.Contains("Would you like to proceed with the change?"))
                        {
                            Panel2.Visible = true;
                            sPostString = string.Empty;
                            sPostString += "requestId=" + HttpUtility.UrlEncode(sCode.Trim());
                            sPostString += "&pan=" + HttpUtility.UrlEncode(sUsrID.Trim());
                            sPostString += "&membershipNumber=" + HttpUtility.UrlEncode(sMembershipNumber.Trim());
                            sPostString += "&caName=" + HttpUtility.UrlEncode(sCAName.Trim());
                            sPostString += "&captchaCode=" + HttpUtility.UrlEncode(hdn1.Value.Trim());
                            Session["sPostString"] = sPostString.Trim();
                            Session["Cc"] = ccCookie;
                            ShowOutput("<center><b><span class=\"clsRed\">" + sValue + "</span></b></center>");
                            return;
                        }
                    }
                    ShowOutput("<center><b><span class=\"clsRed\">" + sValue + "</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                }
                else
                {
                    // Only the text of the div with class "success" is shown.
                    sHTML = ObjM.GetDivInnTEXTByClass(sHTML, "success");
                    ShowOutput(sHTML);
                }
                // Both the rejection and success paths log out, using the latest request code and
                // this URL as referrer.
                sSRC = sUrl;
                ObjM.ITaxLogOut(sSRC, sCode, ccCookie);
            }
            catch (Exception exc)
            {
                ShowOutput("<center><b><span class=\"clsRed\">Error Occured While Resolving Url :" + ObjM.reqUrl + "</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");

                spnInfo.InnerText = "";
            }
        }
    }

    /// <summary>
    /// Accepts a server certificate only when .NET reports no SSL policy errors at all.
    /// </summary>
    private static bool ValidateServerCertificate(object sender, System.Security.Cryptography.X509Certificates.X509Certificate certificate, System.Security.Cryptography.X509Certificates.X509Chain chain, System.Net.Security.SslPolicyErrors sslPolicyErrors)
    {
        return sslPolicyErrors == System.Net.Security.SslPolicyErrors.None;
    }

    /// <summary>
    /// Every status, error and result message goes into dvResult as raw HTML.
    /// </summary>
    private void ShowOutput(string sOutput)
    {
        dvResult.InnerHtml = sOutput;
    }

    /// <summary>
    /// Sends the confirmation kept by btnLoad_Click when the user chose value "1"; any other choice
    /// only shows a message to close the window.
    /// </summary>
    protected void btnSubmit_Click(object sender, EventArgs e)
    {
        Panel2.Visible = false;
        string sHTML = null;

        string sCode = null;
        string sSRC = null;
        string sUrl = null;
        // Both values are removed before the choice is checked, so even declining ends this portal
        // session on the server side.
        if (Session["sPostString"] != null && Session["Cc"] != null)
        {
            sPostString = Session["sPostString"].ToString();
            CookieContainer ccCookie = (CookieContainer)Session["Cc"];
            Session.Remove("sPostString");
            Session.Remove("Cc");
            if(rdbtnSelect.SelectedValue=="1")
            {
                sSRC = "https://incometaxindiaefiling.gov.in/e-Filing/MyAccount/addCAAction.html";
                sUrl = "https://incometaxindiaefiling.gov.in/e-Filing/MyAccount/addFormLinkCA.html";
                sHTML = ObjM.GetWebResponseString(sUrl, sSRC, "POST", "image/gif, image/jpeg, image/pjpeg, image/pjpeg, application/x-shockwave-flash, application/vnd.ms-excel, application/vnd.ms-powerpoint, application/msword, application/xaml+xml, application/x-ms-xbap, application/x-ms-application,text/html,application/xhtml+xml,application/xml,text/css, */*", ccCookie, "application/x-www-form-urlencoded", sPostString);
                // The confirmation response supplies the request code used for logout before its
                // success text is shown.
                sCode = ObjM.GETUPLOADCode(sHTML);
                sSRC = sUrl;
                ObjM.ITaxLogOut(sSRC, sCode, ccCookie);
                sHTML = ObjM.GetDivInnTEXTByClass(sHTML, "success");
                ShowOutput(sHTML);
            }
            else
            {
                ShowOutput("<center><b><span class=\"clsRed\">Please Close this window for Security reason</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");

                spnInfo.InnerText = "";
            }
        }
        else
        {
            ShowOutput("<center><b><span class=\"clsRed\">Session Expired! Please login again.... </span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");

            spnInfo.InnerText = "";
        }
    }
}
