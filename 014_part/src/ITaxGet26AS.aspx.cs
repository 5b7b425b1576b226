/*
 * Downloads the 26AS statement as a text file for one assessment year, using the same two-request
 * flow as the receipt page: Page_Load checks the request values and puts them in session, and the
 * btnLoad_Click postback takes them out. That handler logs in to the e-filing site, forcing the
 * login if asked, opens the 26AS page, and posts its signed hand-over fields to
 * services.tdscpc.gov.in. After ChkSpCon accepts the login requestId, it opens the view page and
 * downloads the zipped text file for the year. It logs out, unzips the file with a password built
 * from the date of birth, and reports the resulting path. Missing forms lead to thrown exceptions
 * that the catch block turns into one error message.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Net;
using System.IO;
using System.Security.Cryptography.X509Certificates;
using System.Net.Security;
using ItaxWS;
using System.Web.Configuration;

using System.Data.SqlClient;
using System.Data.SqlTypes;
using System.Data;
using System.Xml.XPath;




public partial class ITaxGet26AS : System.Web.UI.Page
{
    /// <summary>
    /// Helper used for requests, form-field lookups, the ChkSpCon check and unzipping; its reqUrl
    /// is reported when a step fails.
    /// </summary>
    private ItaxWS.ITAXWS ObjM = new ItaxWS.ITAXWS();

    /// <summary>
    /// Shared by every request in btnLoad_Click, so the cookies from both sites stay together
    /// through the download and logout.
    /// </summary>
    private CookieContainer ccCookie;
    private string sPostString;
    /// <summary>
    /// Static delegate shared across instances; the remove-then-add below keeps a single
    /// registration in the process-wide callback list.
    /// </summary>
    private static RemoteCertificateValidationCallback RemoteCertValCallBack;

    public ITaxGet26AS()
    {
        this.ccCookie = new CookieContainer();
        this.sPostString = String.Empty;
    }

    protected void Page_Load(object sender, EventArgs e)
    {
        if (!Page.IsPostBack)
        {
            String aUID = null;
            String aPWD = null;
            String aDOB = null;
            String aAssYr = null;
            String aTPath = null;
            String LDAStandardizedFormatTimeString = null;

            // Expected SCode value: local time as "yyyyddHHMM" (MM is the month, so minutes are
            // not included) times a different constant from the receipt page, as default double
            // text. It changes once an hour.
            double dLdid = (Convert.ToDouble(DateTime.Now.ToString("yyyyddHHMM")) * 89.96);
            LDAStandardizedFormatTimeString = dLdid.ToString();


            // Each parameter is kept only if present and not blank after trimming; the user ID is
            // upper-cased.
            if ((Request.Params["U"] != null) && (Request.Params["U"].Trim() != ""))
            { aUID = Request.Params["U"].Trim().ToUpper(); }
            if ((Request.Params["P"] != null) && (Request.Params["P"].Trim() != ""))
            { aPWD = Request.Params["P"].Trim(); }
            if ((Request.Params["D"] != null) && (Request.Params["D"].Trim() != ""))
            { aDOB = Request.Params["D"].Trim(); }

            if ((Request.Params["Ayr"] != null) && (Request.Params["Ayr"].Trim() != ""))
            { aAssYr = Request.Params["Ayr"].Trim(); }


            string aSCode = null;
            if ((Request.Params["SCode"] != null) && (Request.Params["SCode"].Trim() != ""))
            { aSCode = Request.Params["SCode"].Trim(); }

            if ((Request.Params["TPath"] != null) && (Request.Params["TPath"].Trim() != ""))
            { aTPath = Request.Params["TPath"].Trim(); }



            // Login values first, then year, code and folder; the first failed check shows a
            // message and returns without touching session.
            if (aUID != null && aPWD != null && aDOB != null)
            {
                if (aAssYr == null || aSCode == null || aTPath == null)
                {
                    ShowOutput("<center><b><span class=\"clsRed\">" + "INVALID USE OF URL...." + "</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                    return;
                }
                // Response.Redirect(string) ends the response, so on a mismatch nothing below
                // runs.
                if (aSCode.Trim() != LDAStandardizedFormatTimeString.Trim()) { Response.Redirect("Error.htm"); }


                // Only the length is checked; slashes are removed later to form the zip password.
                if (aDOB.Length != 10)
                {
                    ShowOutput("<center><b><span class=\"clsRed\">" + "Invalid Date Of Birth" + "</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                    return;
                }
                // Passed to btnLoad_Click through session and removed there after reading.
                Session["Uid"] = aUID;
                Session["Pwd"] = aPWD;
                Session["DOB"] = aDOB;
                Session["AssYr"] = aAssYr;
                Session["TPath"] = aTPath;

            }
            else 
            {
                ShowOutput("<center><b><span class=\"clsRed\">" + "Missing Login Information...." + "</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                return;
            }




            spnInfo.InnerHtml = "Please do not Refresh Or Go Back <br/>Processing Please Wait...............";
            // Shows the wait message and has the client call Init() on load.
            this.Page.ClientScript.RegisterStartupScript(this.Page.GetType(), "jsstring", "Init();", true);
        }
    }

    protected void btnLoad_Click(object sender, EventArgs e)
    {
        String sReqUrl = null;
        String sPostbackURL = null;
        String sReferer = null;

        String sResponseString = null;
        String sErrorMessage = null;
        String requestId = null;



        // Process-wide ServicePointManager settings: no Expect: 100-continue, TLS 1.2, and the
        // validation callback below.
        ServicePointManager.Expect100Continue = false;
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12;
        if (RemoteCertValCallBack == null)
        {
            RemoteCertValCallBack = new RemoteCertificateValidationCallback(ValidateServerCertificate);
        }
        ServicePointManager.ServerCertificateValidationCallback -= RemoteCertValCallBack;
        ServicePointManager.ServerCertificateValidationCallback += RemoteCertValCallBack;


        HttpWebResponse response = null;
        
        try
        {
            String aUID = null;
            String aPWD = null;
            String aDOB = null;
            String aAssYr = null;
            String aTPath = null;

            // All five keys must be present; removing them afterwards makes them single-use, so a
            // repeat click reports an expired session.
            if (Session["Uid"] != null && Session["Pwd"] != null && Session["DOB"] != null && Session["AssYr"] != null && Session["TPath"] != null)
            {
                aUID = Session["Uid"].ToString();
                aPWD = Session["Pwd"].ToString();
                aDOB = Session["DOB"].ToString();
                aAssYr = Session["AssYr"].ToString();
                aTPath = Session["TPath"].ToString();

                Session.Remove("Uid");
                Session.Remove("Pwd");
                Session.Remove("DOB");
                Session.Remove("AssYr");
                Session.Remove("TPath");
            }
            else
            {
                ShowOutput("<center><b><span class=\"clsRed\">" + "Session Expired! Please login again.... " + "</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
           
                spnInfo.InnerText = "";
                return;
            }



            //Get login page
            sPostbackURL = "https://incometaxindiaefiling.gov.in";

            sReqUrl = "https://incometaxindiaefiling.gov.in/e-Filing/UserLogin/LoginHome.html";
            // GET the login page; the form's post path and Login_requestId are read from it, and
            // that requestId is also what ChkSpCon checks later.
            sResponseString = ObjM.GetWebResponseString(sReqUrl, sPostbackURL, "GET", "text/html,application/xhtml+xml,application/xml;q=0.9,*/*;q=0.8", ccCookie);
            sPostbackURL = ObjM.getposturl(sResponseString);
            requestId = ObjM.GetFieldValue(sResponseString, "Login_requestId", false, true);


            //Login using user name, password and date of birth
            sPostString = String.Empty;
            sPostString = sPostString + "requestId=" + requestId;
            // nextPage is sent empty, and only the password is URL-encoded.
            sPostString = sPostString + "&nextPage=";
            sPostString = sPostString + "&userName=" + aUID.Trim();
            sPostString = sPostString + "&password=" + HttpUtility.UrlEncode(aPWD.Trim());
            sPostString = sPostString + "&dob=" + aDOB.Trim();
            sPostString = sPostString + "&requestId=" + requestId;

            sReferer = "https://incometaxindiaefiling.gov.in/e-Filing/UserLogin/LoginHome.html";
            sReqUrl = "https://incometaxindiaefiling.gov.in" + sPostbackURL;
            sResponseString = ObjM.GetWebResponseString(sReqUrl, sReferer, "POST", "image/gif, text/html,application/xhtml+xml,application/xml;q=0.9,*/*;q=0.8", ccCookie, "application/x-www-form-urlencoded", sPostString);


            // A response that still shows the Login form means the login failed; if all three
            // field messages are empty, the joined text is exactly "\n\n" and a general message
            // replaces it.
            if (sResponseString.Contains("id=\"Login\""))
            {
                sErrorMessage = ObjM.GetDivInnTEXT(sResponseString, "Login_userName") + "\n" + ObjM.GetDivInnTEXT(sResponseString, "Login_password") + "\n" + ObjM.GetDivInnTEXT(sResponseString, "dateField");
                if (sErrorMessage == "\n\n") { sErrorMessage = "User ID or Password is invalid."; }
                ShowOutput("<center><b><span class=\"clsRed\">" + sErrorMessage + "</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
           
                spnInfo.InnerText = "";
                return;
            }
            // When asked, confirm the forced login by posting the ForcedLogin form's requestId;
            // the later steps then use its response.
            if (sResponseString.Contains("id=\"ForcedLogin\""))
            {
                //Call Forced login option
                sPostString = String.Empty;
                sPostString = sPostString + "requestId=" + ObjM.GetFieldValue(sResponseString, "ForcedLogin_requestId", false, true);
                sPostString = sPostString + "&nextPage=";
                sPostString = sPostString + "&buttonType=Forced Login";

                sReferer = sReqUrl;
                sReqUrl = "https://incometaxindiaefiling.gov.in/e-Filing/UserLogin/ForcedLogin.html";
                sResponseString = ObjM.GetWebResponseString(sReqUrl, sReferer, "POST", "image/gif, text/html,application/xhtml+xml,application/xml;q=0.9,*/*;q=0.8", ccCookie, "application/x-www-form-urlencoded", sPostString);
            }


            // ID code for the View26AS and logout URLs; it is read again from the View26AS page
            // and that newer value is used for logout.
            String sPostbackURLView = ObjM.GETUPLOADCode(sResponseString);

            //Get 26AS
            sReferer = sReqUrl;
            sReqUrl = "https://incometaxindiaefiling.gov.in/e-Filing/MyAccount/View26AS.html?ID=" + sPostbackURLView.Trim();
            sResponseString = ObjM.GetWebResponseString(sReqUrl, sReferer, "GET", "text/html,application/xhtml+xml,application/xml;q=0.9,*/*;q=0.8", ccCookie);

            // The view26AS form carries requestId, data and signature values that are reposted
            // as-is to the second site's view26AS.xhtml to move the session there.
            if (sResponseString.Contains("id=\"view26AS\""))
            {
                sPostbackURLView = ObjM.GETUPLOADCode(sResponseString);
                sPostString = String.Empty;
                sPostString = sPostString + "requestId=" + ObjM.GetFieldValue(sResponseString, "view26AS_requestId", false, true);
                sPostString = sPostString + "&data=" + ObjM.GetFieldValue(sResponseString, "view26AS_data", false, true);
                sPostString = sPostString + "&signature=" + ObjM.GetFieldValue(sResponseString, "view26AS_signature", false, true);
                sPostString = sPostString + "&submitType=Confirm";

                sReferer = sReqUrl;
                sReqUrl = "https://services.tdscpc.gov.in/serv/view26AS.xhtml";
                sResponseString = ObjM.GetWebResponseString(sReqUrl, sReferer, "POST", "text/html,application/xhtml+xml,application/xml;q=0.9,*/*;q=0.8", ccCookie, "application/x-www-form-urlencoded", sPostString);


                // Any result other than "OK" from ChkSpCon stops here with the generic error and
                // no download.
                sErrorMessage = ObjM.ChkSpCon(requestId);
                if (sErrorMessage != "OK")
                {
                    ShowOutput("<center><b><span class=\"clsRed\">" + "Error Occured While Resolving Url :" + ObjM.reqUrl + "</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                    spnInfo.InnerText = "";
                    return;
                }



                // Opens the tapn view page with the welcome page as referer; the ASForm form must
                // be present before the download request is sent.
                sReferer = "https://services.tdscpc.gov.in/serv/tapn/welcome26AS.xhtml";
                sReqUrl = "https://services.tdscpc.gov.in/serv/tapn/view26AS.xhtml";
                sResponseString = ObjM.GetWebResponseString(sReqUrl, sReferer, "GET", "text/html,application/xhtml+xml,application/xml;q=0.9,*/*;q=0.8", ccCookie);

                if (sResponseString.Contains("id=\"ASForm\""))
                {

                    //Call Download 26AS Text File with Specified A.Y
                    sReferer = sReqUrl;
                    // Asks the servlet for the chosen assessment year in text form; the response
                    // body is the file itself.
                    sReqUrl = "https://services.tdscpc.gov.in/serv/TDS26ASServlet?reqtype=GetTaxPayer&assessYear=" + aAssYr.Trim() + "&viewType=Text";
                    response = ObjM.GetWebResponse(sReqUrl, sReferer, "GET", "text/html,application/xhtml+xml,application/xml;q=0.9,*/*;q=0.8", ccCookie);
                    //Get File Name
                    String aFileNameZip = Path.GetFileName(response.Headers["Content-Disposition"].Replace("attachment; filename=", ""));


                    string strDirPath = aTPath.Trim();
                    // CreateDirectory does nothing if the folder exists; TPath must end with a
                    // separator, since the name is appended directly.
                    Directory.CreateDirectory(strDirPath);
                    string strFilePath = strDirPath + aFileNameZip.Trim();

                    Stream responseStream = response.GetResponseStream();
                    // Fills up to 100000 bytes, writes them, then CopyTo appends the rest, so
                    // larger files are saved whole.
                    byte[] buf = new byte[100000];
                    int size = buf.Length;
                    int startPosition = 0;
                    while (size > 0)
                    {
                        int readSize = responseStream.Read(buf, startPosition, size);
                        if (readSize == 0)
                        {
                            break;
                        }
                        startPosition += readSize;
                        size -= readSize;
                    }
                    FileStream fstrm = new FileStream(strFilePath, FileMode.Create, FileAccess.Write);
                    fstrm.Write(buf, 0, startPosition); responseStream.CopyTo(fstrm);
                    responseStream.Close();
                    fstrm.Close();

                    //Logout
                    sReferer = sReqUrl;
                    // Logs out before unzipping, which needs only the local file.
                    sReqUrl = "https://incometaxindiaefiling.gov.in/e-Filing/Logout.html?ID=" + sPostbackURLView.Trim();
                    response = ObjM.GetWebResponse(sReqUrl, sReferer, "GET", "text/html,application/xhtml+xml,application/xml;q=0.9,*/*;q=0.8", ccCookie);
                    
                    // The zip password is the date of birth with slashes removed and trimmed, for
                    // example "11/22/3333" gives "11223333"; a result other than "OK" is shown as
                    // the message.
                    String UnZipResult = ObjM.UnZipFiles(strFilePath, strDirPath, aDOB.Replace("/", "").Trim(),true);
                    

                    if (UnZipResult != "OK")
                    {
                        ShowOutput("<center><b><span class=\"clsRed\">" + UnZipResult + "</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                   
                        spnInfo.InnerText = "";
                        return;
                    }
                    // The reported path swaps every "zip" in the file name for "txt", so "X.zip"
                    // becomes "X.txt".
                    String aFileNameTxt = strDirPath + aFileNameZip.Replace("zip", "txt");
                    spnInfo.InnerText = "";
                    ShowOutput("<center><b><span class=\"clsBlue\">" + "Your 26AS File Path -->> " + aFileNameTxt.Trim() + "</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                    
                }
                else throw new Exception();
            }
            else throw new Exception();
        }
        catch (Exception ex)
        {
            // The last URL used by ObjM is HTML-encoded before it is put into the markup.
            ShowOutput("<center><b><span class=\"clsRed\">" + "Error Occured While Resolving Url :" + HttpUtility.HtmlEncode(ObjM.reqUrl) + "</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
            spnInfo.InnerText = "";
        }
    }

    /// <summary>
    /// Accepts a certificate only when .NET reports no SSL policy errors.
    /// </summary>
    private static bool ValidateServerCertificate(object sender, X509Certificate certificate, X509Chain chain, System.Net.Security.SslPolicyErrors sslPolicyErrors)
    {
        return sslPolicyErrors == System.Net.Security.SslPolicyErrors.None;
    }
    
    /// <summary>
    /// Sets InnerHtml, so callers pass ready markup.
    /// </summary>
    private void ShowOutput(string sOutput)
    {
        dvResult.InnerHtml = sOutput;
    }

    
}
