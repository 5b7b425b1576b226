/*
 * Downloads a taxpayer's 26AS statement in text form as a password-protected zip and unpacks it
 * into a server folder. Page_Load checks four query values and a time-derived code, then stores
 * the upper-cased UID, assessment year and request code in session. btnLoad_Click reads these
 * together with the cookies, folder path, date of birth and referrer, which it expects to find in
 * session, and removes them all. It then downloads the zip, saves it under a name built from the
 * UID and year, unzips it with the date of birth as the password, and logs out of the e-filing
 * portal only when every step succeeded.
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

public partial class get26as : System.Web.UI.Page
{
    private CookieContainer ccCookie;
    private string sPostString;
    private static RemoteCertificateValidationCallback RemoteCertValCallBack;
    /// <summary>
    /// Helper that makes the portal requests and unzips the download; its reqUrl appears in the
    /// error message.
    /// </summary>
    ItaxWS.ITAXWS ObjM = new ItaxWS.ITAXWS();
    public get26as()
    {
        ccCookie = new CookieContainer();
        sPostString = string.Empty;
    }

    protected void Page_Load(object sender, EventArgs e)
    {
        if (!this.IsPostBack)
        {
            string sUID = null;
            string sAssYr = null;
            string sCode = null;
            string sSCode = null;
            string sSCode1 = null;
            // Expected SCode: current time as yyyyddHHMM (year, day, hour, month, since MM is the
            // month) read as a number and multiplied by 32.17. It must equal the SCode parameter's
            // text exactly, so a link stays valid for one hour.
            double res = (Convert.ToDouble(DateTime.Now.ToString("yyyyddHHMM"))) * 32.17;
            sSCode1 = res.ToString();
            if ((Request.Params["U"] != null) && (Request.Params["U"].Trim() != ""))
            {
                sUID = (Request.Params["U"].Trim()).ToUpper();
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
            // All four values are required; a missing one shows the invalid-URL message and
            // nothing is stored in session.
            if ((sUID == null) || (sAssYr == null) || (sCode == null) || (sSCode == null))
            {
                ShowOutput("<center><b><span class=\"clsRed\">INVALID USE OF URL....</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                return;
            }
            else
            {
                if (sSCode.Trim() != sSCode1.Trim())
                {
                    Response.Redirect("Error.htm");
                }
                else
                {
                    // Consumed and removed by btnLoad_Click; Uid is stored already upper-cased.
                    Session["Uid"] = sUID;
                    Session["AssYr"] = sAssYr;
                    Session["Code"] = sCode;
                    spnInfo.InnerHtml = "Please do not Refresh Or Go Back <br/>Processing Please Wait...............";
                    Page.ClientScript.RegisterStartupScript(Page.GetType(), "jsstring", "Init();", true);
                }
            }
        }
    }
    /// <summary>
    /// Single-pass download. AssYr is read though it is not in the presence check, so a missing
    /// year throws before the try block. All session entries are removed first, so the download
    /// cannot be repeated without fresh values.
    /// </summary>
    protected void btnLoad_Click(object sender, EventArgs e)
    {
        string sResponse = null;
        string sReferURL = null;
        string sURL = null;
        string sCode = null;
        string sFolderPath = null;
        string sUID = null;
        string sDOB = null;
        string sAssYr = null;

        ServicePointManager.Expect100Continue = false;
        // Forces TLS 1.2; the handler is removed before being added so the static event holds one
        // copy.
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12;
        if (RemoteCertValCallBack == null)
        {
            RemoteCertValCallBack = new RemoteCertificateValidationCallback(ValidateServerCertificate);
        }
        ServicePointManager.ServerCertificateValidationCallback -= RemoteCertValCallBack;
        ServicePointManager.ServerCertificateValidationCallback += RemoteCertValCallBack;
        HttpWebResponse webResponse = null;
        if ((Session["Cc"] != null) && (Session["FP"] != null) && (Session["Uid"] != null) && (Session["DOB"] != null) && (Session["Code"] != null) && (Session["referURL"] != null))
        {
            CookieContainer Cc = (CookieContainer)Session["Cc"];
            sUID = (Session["Uid"].ToString()).ToUpper();
            sDOB = Session["DOB"].ToString();
            sAssYr = Session["AssYr"].ToString();
            sFolderPath = Session["FP"].ToString();
            sCode = Session["Code"].ToString();
            sReferURL = Session["referURL"].ToString();
            Session.Remove("Cc");
            Session.Remove("Uid");
            Session.Remove("DOB");
            Session.Remove("AssYr");
            Session.Remove("FP");
            Session.Remove("Code");
            Session.Remove("referURL");

            sURL = "https://services.tdscpc.gov.in/serv/tapn/srv/TDS26ASServlet?reqtype=GetTaxPayer&assessYear=" + sAssYr.Trim() + "&viewType=Text";
            try
            {
                webResponse = ObjM.GetWebResponse(sURL, sReferURL, "GET", "text/html,application/xhtml+xml,application/xml;q=0.9,*/*;q=0.8", Cc);

                Stream stResponse = webResponse.GetResponseStream();
                // Read fills up to 100000 bytes per call and each chunk is appended to ms; size
                // never changes, so the loop ends only when Read returns 0 at the end of the
                // stream.
                byte[] myData = new byte[100000];
                int size = myData.Length;
                int offset = 0;
                int read;
                System.IO.MemoryStream ms = new System.IO.MemoryStream();
                while (size > 0)
                {
                    read = stResponse.Read(myData, 0, size);
                    if (read == 0)
                    {
                        break;
                    }
                    ms.Write(myData, 0, read);
                    offset += read;
                }

                stResponse.Close();
                byte[] b = ms.ToArray();
                ms.Close();

                // The target folder from Session["FP"] is created when missing.
                if (!Directory.Exists(sFolderPath))
                {
                    System.IO.Directory.CreateDirectory(sFolderPath);
                }

                // The zip is named from the UID and year, for example UID "ABC" and AY "X1" give
                // ABC-X1.zip. IsInsideFolder compares full paths, so a name whose ".." segments
                // leave the folder is refused before anything is written.
                string sFile = sFolderPath + "//" + sUID.Trim().ToUpper() + "-" + sAssYr.Trim() + ".zip";
                if (!IsInsideFolder(sFolderPath, sFile))
                {
                    ShowOutput("<center><b><span class=\"clsRed\">Invalid File Name.</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                    spnInfo.InnerText = "";
                    return;
                }
                System.IO.FileStream stream = new System.IO.FileStream(sFile, System.IO.FileMode.Create, System.IO.FileAccess.Write);
                stream.Write(b, 0, b.Length);
                stream.Close();

                string sX = null;
                // The password is the date of birth with its slashes removed, so "dd/mm/yyyy"
                // becomes "ddmmyyyy". Any result other than "OK" is shown as the error text.
                sX = ObjM.UnZipFiles(sFile, sFolderPath, sDOB.Trim().Replace("/", ""), true);
                if (sX != "OK")
                {
                    ShowOutput("<center><b><span class=\"clsRed\">" + sX + "</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                    spnInfo.InnerText = "";
                    return;
                }
                else
                {
                    ShowOutput("<center><b><span class=\"clsRed\">File Downloaded Successfully !</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                    spnInfo.InnerText = "";
                }
            }
            catch (Exception ex)
            {
                ShowOutput("<center><b><span class=\"clsRed\">Error Occured While Resolving Url :" + HttpUtility.HtmlEncode(ObjM.reqUrl) + "</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                spnInfo.InnerText = "";
                return;
            }

            // Reached only after a successful unzip, since every failure path above returns; the
            // logout response is read and not used further.
            sReferURL = sURL;
            sURL = "https://incometaxindiaefiling.gov.in/e-Filing/Logout.html?ID=" + sCode.Trim() + "";
            webResponse = ObjM.GetWebResponse(sURL, sReferURL, "GET", "text/html,application/xhtml+xml,application/xml;q=0.9,*/*;q=0.8", Cc);
            StreamReader Sr = new StreamReader(webResponse.GetResponseStream());
            sResponse = Sr.ReadToEnd();
        }
        else
        {
            ShowOutput("<center><b><span class=\"clsRed\">Session Expired! Please login again.... </span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
            spnInfo.InnerText = "";
            return;
        }
    }
    private static bool ValidateServerCertificate(
        object sender,
        X509Certificate certificate,
        X509Chain chain,
        SslPolicyErrors sslPolicyErrors)
    {
        return sslPolicyErrors == SslPolicyErrors.None;
    }
    private void ShowOutput(string sOutput)
    {
        dvResult.InnerHtml = sOutput;
    }
    /// <summary>
    /// Returns true only when sFile resolves inside sFolderPath. A trailing separator is added to
    /// the base, so for the folder C:\Data a path under C:\Data2 does not match on prefix alone.
    /// The comparison ignores case.
    /// </summary>
    private static bool IsInsideFolder(string sFolderPath, string sFile)
    {
        string sBase = Path.GetFullPath(sFolderPath).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar;
        return Path.GetFullPath(sFile).StartsWith(sBase, StringComparison.OrdinalIgnoreCase);
    }
}
