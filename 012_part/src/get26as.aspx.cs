/*
 * Downloads a taxpayer's tax statement archive for an assessment year from a remote tax service
 * and unpacks it into a server folder. The first GET checks the query parameters and a
 * time-derived code, stores the user, year and code in session, and registers a client-side call
 * to Init(). A later postback through btnLoad reads those values plus a cookie container, folder,
 * date of birth and referer that must already be in session. It then fetches a timestamp token,
 * requests the archive, saves it as a zip and extracts it through the ItaxWS helper. The session
 * keys are cleared before the download, so each stored login allows one attempt, and the helper
 * logs out after success.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Net;
using System.IO;
using System.Data.SqlTypes;
using System.Security.Cryptography.X509Certificates;
using System.Net.Security;
using ItaxWS;

/// <summary>
/// Implementing IRequiresSessionState gives the page writable session state, which both handlers
/// depend on.
/// </summary>
public class get26as : System.Web.UI.Page, System.Web.SessionState.IRequiresSessionState
{
    protected System.Web.UI.WebControls.Button btnLoad;
    protected System.Web.UI.HtmlControls.HtmlGenericControl spnInfo;
    protected System.Web.UI.HtmlControls.HtmlGenericControl dvResult;
    protected System.Web.UI.HtmlControls.HtmlForm form1;
    /// <summary>
    /// The helper performs every remote call, the unzip and the logout, and its reqUrl is shown
    /// when a call fails.
    /// </summary>
    private ItaxWS.ITAXWS ObjM = new ItaxWS.ITAXWS();
    public get26as()
    {
        ccCookie = new CookieContainer(); ;
        sPostString = string.Empty;
    }
    protected void Page_Load(object sender, EventArgs e)
    {
        if (!IsPostBack)
        {
            string sUid = null;
            string sAssYr = null;
            string sCd = null;
            string sSCd = null;
            string sPath = null;
            // The expected SCode is the current time formatted as yyyyddHHMM, read as a number and
            // multiplied by 32.17, so a link only matches while that formatted time stays
            // unchanged.
            double dtt = System.Convert.ToDouble(DateTime.Now.ToString("yyyyddHHMM"));
            dtt = dtt * 32.17;
            sSCd = dtt.ToString();
            if (Request.Params["U"] != null && Request.Params["U"].Trim() != "")
            {
                sUid = Request.Params["U"].Trim().ToUpper();
            }
            if (Request.Params["AY"] != null && Request.Params["AY"].Trim() != "")
            {
                sAssYr = Request.Params["AY"].Trim();
            }
            if (Request.Params["Code"] != null && Request.Params["Code"].Trim() != "")
            {
                sPath = Request.Params["Code"].Trim();
            }
            if (Request.Params["SCode"] != null && Request.Params["SCode"].Trim() != "")
            {
                sCd = Request.Params["SCode"].Trim();
            }
            // All four parameters are required, and a blank or whitespace-only value counts as
            // missing.
            if (sUid == null || sAssYr == null || sPath == null || sCd == null)
            {
                Show_Alert("<div class=\"alert alert-danger\">INVALID USE OF URL....</div>");
                return;
            }
            if (sCd.Trim() != sSCd.Trim())
            {
                // Response.Redirect ends the response here, so on a mismatch none of the session
                // values below are stored.
                Response.Redirect("Error.htm");
            }
            Session["Uid"] = sUid;
            Session["AssYr"] = sAssYr;
            Session["Code"] = sPath;
            spnInfo.InnerHtml = "<span class=\"box text-center\"><h3 class=\"color-b m-t-50\">Please do not Refresh Or Go Back</h3><p class=\"color-s\">Processing Please Wait...</p></span>";
            Page.ClientScript.RegisterStartupScript(Page.GetType(), "jsstring", "Init();", true);
        }
    }
    protected void btnLoad_Click(object sender, EventArgs e)
    {
        string sTempPath = null;
        string sOutput = null;
        string sReferer = null;
        string sPath = null;
        string sUid = null;
        string sDOB = null;
        string sAssYr = null;
        string Destpath = null;
        ServicePointManager.Expect100Continue = false;
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12;
        if (RemoteCertValCallBack == null)
        {
            RemoteCertValCallBack = new RemoteCertificateValidationCallback(ValidateServerCertificate);
        }
        // Removing the callback before combining keeps exactly one copy in the process-wide
        // delegate chain, however many times the button is clicked.
        ServicePointManager.ServerCertificateValidationCallback = (RemoteCertificateValidationCallback)System.Delegate.Combine(System.Delegate.Remove(ServicePointManager.ServerCertificateValidationCallback, RemoteCertValCallBack), RemoteCertValCallBack);
        HttpWebResponse WebResp = null;
        // AssYr is not part of this check but is read below.
        if (Session["Cc"] != null && Session["FP"] != null && Session["Uid"] != null && Session["DOB"] != null && Session["Code"] != null && Session["referURL"] != null)
        {
            CookieContainer ccCookie;
            ccCookie = (CookieContainer)Session["Cc"];
            sUid = Session["Uid"].ToString();
            sDOB = Session["DOB"].ToString();
            sAssYr = Session["AssYr"].ToString();
            sPath = Session["FP"].ToString();
            Destpath = Session["Code"].ToString();
            sReferer = Session["referURL"].ToString();
            // The keys are cleared before any remote call, so a failed download needs a fresh
            // login rather than a retry with the same session.
            Session.Remove("Cc");
            Session.Remove("Uid");
            Session.Remove("DOB");
            Session.Remove("AssYr");
            Session.Remove("FP");
            Session.Remove("Code");
            Session.Remove("referURL");
            try
            {
                sTempPath = "https://services.tdscpc.gov.in/serv/tapn/srv/TDS26ASServlet?reqtype=getTimeStamp&_=1522387629678";
                sOutput = ObjM.GetWebResponseString(sTempPath, sReferer, "GET", "text/html,application/xhtml+xml,application/xml;q=0.9,*/*;q=0.8", ccCookie, null, null);
                // The token arrives wrapped as [{"enc1":"..."}]; the wrapper and quotes are
                // stripped and '=' becomes '.', so "abc=def" is sent as reqTime=abc.def.
                string svalue = sOutput.Replace("=", ".");
                svalue = svalue.Replace("[{\"enc1\":", "").Replace("}]", "").Replace("\"", "");
                sTempPath = "https://services.tdscpc.gov.in/serv/tapn/srv/TDS26ASServlet?reqtype=GetTaxPayer&assessYear=" + sAssYr.Trim() + "&viewType=Text&reqTime=" + svalue;
                WebResp = ObjM.GetWebResponse(sTempPath, sReferer, "GET", "text/html,application/xhtml+xml,application/xml;q=0.9,*/*;q=0.8", ccCookie, null, null);
                Stream ResStream = WebResp.GetResponseStream();
                // The loop fills at most 100000 bytes and stops early on end of stream; for a
                // 250000-byte reply it reads the first 100000 here.
                byte[] buffer = new byte[100000];
                int BufferSize = buffer.Length;
                int read = 0;
                int i;
                while (BufferSize > 0)
                {
                    i = ResStream.Read(buffer, read, BufferSize);
                    if (i == 0)
                    {
                        break;
                    }
                    read += i;
                    BufferSize -= i;
                }
                MemoryStream stmMemory = new MemoryStream();
                // CopyTo appends whatever the loop left unread, so in that example the remaining
                // 150000 bytes follow the buffered part.
                stmMemory.Write(buffer, 0, read); ResStream.CopyTo(stmMemory);
                ResStream.Close();
                byte[] someBytes = stmMemory.ToArray();
                stmMemory.Close();
                string sZipName = sUid.Trim().ToUpper() + "-" + sAssYr.Trim() + ".zip";
                // The name must be a bare file name with no invalid characters or separators, so
                // the user id cannot steer the write outside sPath.
                if (sZipName.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0 || Path.GetFileName(sZipName) != sZipName)
                {
                    Show_Alert("<div class=\"alert alert-danger\">INVALID USE OF URL....</div>");
                    spnInfo.InnerText = "";
                    return;
                }
                if (!Directory.Exists(sPath))
                {
                    Directory.CreateDirectory(sPath);
                }
                // FileMode.Create overwrites an earlier archive with the same user and year.
                string sFilename = sPath + @"//" + sZipName;
                FileStream sFilDest = new FileStream(sFilename, FileMode.Create, FileAccess.Write);
                sFilDest.Write(someBytes, 0, someBytes.Length);
                sFilDest.Close();
                // The date of birth is passed with its slashes removed, and only the exact return
                // value "OK" counts as success.
                string sFilename2 = ObjM.UnZipFiles(sFilename, sPath, sDOB.Trim().Replace("/", ""), true);
                if (sFilename2 != "OK")
                {
                    // Any other return value from the unzip is shown to the user as the error
                    // text.
                    Show_Alert("<div class=\"alert alert-danger\">" + sFilename2 + "</div>");
                    spnInfo.InnerText = "";
                    return;
                }
                Show_Alert_Success("<h3 class=\"bold\">File Downloaded <span class=\"f-green\">Successfully !</span></h3>");
                spnInfo.InnerText = "";
            }
            catch (Exception)
            {
                // Any failure while fetching, saving or unpacking ends up here, and logout is
                // skipped.
                Show_Alert("<div class=\"alert alert-danger\">Error Occured While Resolving Url :" + HttpUtility.HtmlEncode(ObjM.reqUrl) + "</div>");
                spnInfo.InnerText = "";
                return;
            }
            // Logout .....
            sReferer = sTempPath;
            // This is reached only after a successful unpack, with the archive request URL sent as
            // the referer.
            ObjM.ITaxLogOut(sReferer, Destpath, ccCookie);
        }
        else
        {
            Show_Alert("<div class=\"alert alert-danger\">Session Expired! Please login again.</div>");
            spnInfo.InnerText = "";
        }
    }
    private static bool ValidateServerCertificate(object sender, X509Certificate certificate, X509Chain chain, SslPolicyErrors sslPolicyErrors)
    {
        // A certificate is accepted only when there are no SSL policy errors at all.
        return sslPolicyErrors == SslPolicyErrors.None;
    }
    private void Show_Alert(string sOutput)
    {
        // The message is inserted as raw HTML, so callers pass markup, and every alert gets a
        // Close button that runs window.close().
        sOutput = "<center>" + sOutput + "<br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" class=\"btn btn-default b-round g-button\" /></center>";
        dvResult.InnerHtml = sOutput;
    }
    private void Show_Alert_Success(string sOutput)
    {
        sOutput = "<center><div class=\"box2 text-center\"><div class=\"col-xs-12 border_s text-center bold p-t-30 p-b-30\"><img src=\"IMG/check.png\" alt=\"\" class=\"img-responsive center-block\" />" + sOutput + "<br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" class=\"btn btn-default b-round g-button\" />" + "</div></div></center>";
        dvResult.InnerHtml = sOutput;
    }
    private CookieContainer ccCookie;
    private string sPostString;
    /// <summary>
    /// The field is static, so all requests in the process share it, which is what lets the
    /// remove-then-combine step find the earlier registration.
    /// </summary>
    private static RemoteCertificateValidationCallback RemoteCertValCallBack;
}
