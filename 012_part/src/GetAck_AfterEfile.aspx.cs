/*
 * Fetches the acknowledgement number of a return that has just been uploaded and writes it back as
 * a one-field JSON object whose Result holds an HTML fragment. It reads a cookie container from
 * session key "Cc" and a '#'-joined string from "ZALVERIX_Inputs"; itax_eFiling's submit handler
 * stores both after a successful upload. The code GETs the returns link page, POSTs fields scraped
 * from that page, and then uses ITAXWS helpers to find the ITRV section and the acknowledgement
 * for the assessment year. Failures carry an "Error:" prefix through to the final formatting,
 * where the prefix is removed and the text is wrapped in a red span.
 */
using ItaxWS;
using System;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Net;
using System.IO;
using iTextSharp.text.pdf;
using System.Text.RegularExpressions;


public partial class GetAck_AfterEfile : System.Web.UI.Page
{
    private CookieContainer ccCookie = new CookieContainer();
    private string sPostString = string.Empty;    
    /// <summary>
    /// Static so the same delegate instance survives across requests, which lets Delegate.Remove
    /// find and drop an earlier registration before it is added again.
    /// </summary>
    private static System.Net.Security.RemoteCertificateValidationCallback RemoteCertValCallBack;

    private ItaxWS.ITAXWS ObjM = new ItaxWS.ITAXWS();

    protected void Page_Load(object sender, EventArgs e)
    {
        // Runs on every request, postbacks included; the method writes and ends the response
        // itself.
        Get_Ack_afterEfile();
    }

    private void Get_Ack_afterEfile()
    {
        String referURL = null;
        String sUrl = null;
        string ID = null;
        string str = "";
        string ackno = "";

        // ServicePointManager settings are process-wide, so they apply to every outgoing request
        // in the application domain, not only to this page's requests.
        System.Net.ServicePointManager.Expect100Continue = false;
        System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12 | SecurityProtocolType.Tls11 | SecurityProtocolType.Tls;

        if (RemoteCertValCallBack == null)
        {
            RemoteCertValCallBack = new System.Net.Security.RemoteCertificateValidationCallback(ValidateServerCertificate);
        }

        // Removing and then combining keeps exactly one copy of this page's callback in the global
        // invocation list, however many requests run; any other callbacks already in the list
        // stay.
        System.Net.ServicePointManager.ServerCertificateValidationCallback = (System.Net.Security.RemoteCertificateValidationCallback)Delegate.Combine(Delegate.Remove(System.Net.ServicePointManager.ServerCertificateValidationCallback, RemoteCertValCallBack), RemoteCertValCallBack);

        if ((Session["Cc"] != null) && (Session["ZALVERIX_Inputs"] != null))
        {
            CookieContainer C = (CookieContainer)Session["Cc"];
            str = Session["ZALVERIX_Inputs"].ToString();
            // RemoveAll clears the whole session, not just the two keys, so a repeated call finds
            // nothing and reports an expired session.
            Session.RemoveAll();


            // The string needs at least four '#'-separated parts: for "P#Y#C#R", [0] is the PAN,
            // [1] the assessment year, [2] the upload code and [3] the referring URL.
            string[] WorkingArr = System.Text.RegularExpressions.Regex.Split(str, "#");
            string PAN = WorkingArr[0].Trim();
            string AssYear = WorkingArr[1].Trim();            
            ID = WorkingArr[2].Trim();
            referURL = WorkingArr[3].Trim();


            try
            {
                sUrl = "https://portal.incometaxindiaefiling.gov.in/e-Filing/MyAccount/ViewReturnsFormsLink.html?ID=" + ID.Trim();
                                                        
                            string sResult = ObjM.GetWebResponseString(sUrl, referURL, "GET", "text/html,application/xhtml+xml,application/xml;q=0.9,*/*;q=0.8", C, null, null);
                
                            // Without this page marker the response is not the returns page, and
                            // the error names the last URL that ObjM requested.
                            if (!sResult.Contains("id=\"ViewReturnsFormsPage\""))
                            {
                                ackno = "Error:Error-"+ObjM.reqUrl;
                            }
                            else
                            {                                
                                string sInputs = string.Empty;

                                sInputs = sInputs + "requestId=" + ObjM.GetFieldValue(sResult, "requestId", false, true);
                                sInputs = sInputs + "&userType=" + ObjM.GetFieldValue(sResult, "ViewReturnsFormsPage_userType".Trim(), false, true);

                                sInputs = sInputs + "&userRoleId=" + ObjM.GetFieldValue(sResult, "ViewReturnsFormsPage_userRoleId".Trim(), false, true);

                                sInputs = sInputs + "&panNo=" + PAN.Trim();
                                sInputs = sInputs + "&dropkey=ViewMyReturnsZALVERIX&reqtype=ZALVERIX";
                                
                                sUrl = "https://incometaxindiaefiling.gov.in/e-Filing/MyAccount/ViewReturnsFormsPage.html";
                                sUrl = sUrl.Replace("https://", "https://portal.");

                                HttpWebResponse objHttp = ObjM.GetWebResponse(sUrl, referURL, "POST", "image/gif, text/html,application/xhtml+xml,application/xml;q=0.9,*/*;q=0.8", C, "application/x-www-form-urlencoded", sInputs);
                                sResult = new StreamReader(objHttp.GetResponseStream()).ReadToEnd();

                                // Flow continues past this branch: the ITRV lookup below sets
                                // ackno again.
                                if (sResult.Contains("No e-Filing records found"))
                                {
                                    ObjM.ITaxLogOut(referURL, ID, C);
                                    ackno = "Error:No Acknowledgement Number (Ass.Yr - "+AssYear+")";
                                }



                                // The ID is replaced with the code scraped from the listing, so
                                // the later logout uses that value.
                                ID = ObjM.GETUPLOADCode(sResult);

                                string divITRV = ObjM.GetDiv(sResult, "ITRV");                              

                                // An empty result means no acknowledgement for this year; any
                                // other value is used as the acknowledgement as it is.
                                string checkSession = ObjM.ChkSessionAckNo(divITRV, AssYear.Trim(), "MDAGetITRV1");
                                if (checkSession == "")
                                {
                                    ObjM.ITaxLogOut(referURL, ID, C);
                                    ackno = "Error:No Acknowledgement Number (Ass.Yr - " + AssYear + ")";
                                }
                                else
                                {
                                    ackno = checkSession;
                                }

                            }
                                                            
                        }
            
            catch (Exception ex)
            {
                // The exception detail is dropped; the message shows only the last URL that ObjM
                // requested.
                ackno = "Error:Error-" + ObjM.reqUrl;
            }



            referURL = sUrl;
            // Runs after every path inside the session branch, including paths that already logged
            // out above.
            ObjM.ITaxLogOut(referURL, ID, C);
         }
         else
         {
             ackno = "Error:Session Expired!";             
                       
         }


        // The error and success cases are told apart only by the "Error:" substring.
        if (!ackno.Contains("Error:"))
        {           
            ackno = "<table class='table table-bordered' style='width:100%; margin-top:20px;'><tr><td style='font-weight:normal; background-color:white'>Acknowledgement Number</td><td style='background-color:#fd6262; color:white'><b>" + ackno + "</b></td></tr></table>";
        }
        else
        {            
            ackno = ackno.Replace("Error:", "");
            ackno = "<span class='clsRed'>" + ackno + "</span>";
        }

        
        Response.Clear();
        Response.ContentType = "application/json";
        // The markup uses single quotes so that no double quote inside it ends the JSON string.
        Response.Write("{\"Result\":\"" + ackno + "\"}");
        // Response.End stops page processing, so no markup from the .aspx page follows the JSON.
        Response.End();
    }

    private static bool ValidateServerCertificate(object sender, System.Security.Cryptography.X509Certificates.X509Certificate certificate, System.Security.Cryptography.X509Certificates.X509Chain chain, System.Net.Security.SslPolicyErrors sslPolicyErrors)
    {
        // Accepts a certificate only when the chain and name checks report no errors.
        return sslPolicyErrors == System.Net.Security.SslPolicyErrors.None;
    }
}
