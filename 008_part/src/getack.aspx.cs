/*
 * Downloads an acknowledgement PDF from the income tax e-filing site for one user and saves a
 * password-opened copy under a folder held in session. On the first GET, Page_Load checks four
 * request values and a time-derived code, then stores the user id, assessment year and code in
 * session and starts the client script Init(). btnLoad_Click then reads those values plus cookies,
 * folder, date of birth, acknowledgement number and referrer from session and removes them. It
 * fetches the document with the stored cookies, writes it to a temporary ABC.pdf and passes it to
 * DecreptPDF. Every outcome is shown as HTML in dvResult through ShowOutput.
 */
using System;
using System.Data;


using System.IO;
using System.Net;
using System.Text;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Net.Security;
using System.Security.Cryptography.X509Certificates;

using iTextSharp.text;
using iTextSharp.text.pdf;

public partial class getack : System.Web.UI.Page
{
    /// <summary>
    /// Web-service client whose GetWebResponse performs the download and whose reqUrl is shown when
    /// the download fails.
    /// </summary>
    ItaxWS.ITAXWS ObjM = new ItaxWS.ITAXWS();
    

    private CookieContainer ccCookie;
    private string sPostString;
    /// <summary>
    /// Static, so one delegate instance is shared by all requests and can be found again by
    /// Delegate.Remove.
    /// </summary>
    static RemoteCertificateValidationCallback RemoteCertValCallBack;
    public getack()
    {
        ccCookie = new CookieContainer();
        sPostString = string.Empty;
    }
    protected void Page_Load(object sender, EventArgs e)
    {
	if (!IsPostBack)
        {
            string sUid = null;
            string sReferUrl = null;
            string sSrCode = null;
            string sScode = null;
            string code = null;
            // The expected code comes from the current time formatted as year, day, hour and
            // month, multiplied by 93.57, so a given SCode matches only while that formatted value
            // stays the same, which is at most an hour.
            double d = (Convert.ToDouble(DateTime.Now.ToString("yyyyddHHMM")) * 93.57);
            sScode = Convert.ToString(d);

            if ((Request.Params["U"] != null) && (Request.Params["U"].Trim() != ""))
            {
                sUid = Request.Params["U"].Trim();
            }
            if ((Request.Params["AY"] != null) && (Request.Params["AY"].Trim() != ""))
            {
                sReferUrl = Request.Params["AY"].Trim();
            }
            if ((Request.Params["Code"] != null) && (Request.Params["Code"].Trim() != ""))
            {
                code = Request.Params["Code"].Trim();
            }
            if ((Request.Params["SCode"] != null) && (Request.Params["SCode"].Trim() != ""))
            {
                sSrCode = Request.Params["SCode"].Trim();
            }
            // Each of U, AY, Code and SCode must be present and non-blank, or only the invalid-URL
            // message is shown.
            if (sUid == null || sReferUrl == null || code == null  || sSrCode == null)
            {
                ShowOutput("<center><b><span class=\"clsRed\">INVALID USE OF URL....</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                return;
            }
            if (sSrCode.Trim() != sScode.Trim())
            {
                // Response.Redirect(string) ends the response, so the session values below are not
                // stored when the codes differ.
                Response.Redirect("Error.htm");
            }
            Session["Uid"] = sUid;
            Session["AssYr"] = sReferUrl;            
            Session["Code"] = code;
            spnInfo.InnerHtml = "Please do not Refresh Or Go Back <br/>Processing Please Wait...............";
            ClientScript.RegisterStartupScript(this.Page.GetType(), "jsstring", "Init();", true);
        }
    }

    protected void btnLoad_Click(object sender, EventArgs e)
    {
        string requesturl = null;
        string code = null;
        string sDirPath = null;
        string referurl=null;
        string sDecPwd=null;
        string fyear=null;
        string FileName = null;
        string ACK = null;

        System.Net.ServicePointManager.Expect100Continue = false;
        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12;
        if (RemoteCertValCallBack == null)
        {
            RemoteCertValCallBack = new RemoteCertificateValidationCallback(ValidateServerCertificate);
        }
        // Removing the callback before adding it keeps a single copy on the process-wide
        // ServicePointManager chain, however many times the button is clicked.
        System.Net.ServicePointManager.ServerCertificateValidationCallback = (RemoteCertificateValidationCallback)
       System.Delegate.Combine(System.Delegate.Remove(System.Net.ServicePointManager.ServerCertificateValidationCallback, RemoteCertValCallBack), RemoteCertValCallBack);
        HttpWebResponse WebResp = null;

        // All seven keys must exist, or the session-expired message is shown.
        if ((Session["Cc"] != null) && (Session["FP"] != null) && (Session["Uid"] != null) && (Session["DOB"] != null) && (Session["Code"] != null) && (Session["AckNo"] != null) && (Session["referURL"] != null)) 
        {
            CookieContainer cc = (CookieContainer)Session["Cc"];
            FileName = Session["Uid"].ToString();
            sDecPwd = Session["DOB"].ToString();
            fyear = Session["AssYr"].ToString();
            sDirPath = Session["FP"].ToString();
            code = Session["Code"].ToString();
            ACK = Session["AckNo"].ToString();
            referurl = Session["referURL"].ToString();

            // Clearing the values right after reading them lets one set of session values drive
            // only one download, so a repeat click reports an expired session.
            Session.Remove("Cc");
            Session.Remove("Uid");
            Session.Remove("DOB");
            Session.Remove("AssYr");
            Session.Remove("FP");
            Session.Remove("Code");
            Session.Remove("AckNo");
            Session.Remove("referURL");

            try
            {
                requesturl = "https://incometaxindiaefiling.gov.in/e-Filing/MyAccount/ViewMyDetails.html?ID=" + code.Trim() + "&ackNumber=" + ACK;
                WebResp = ObjM.GetWebResponse(requesturl, referurl, "GET", "text/html,application/xhtml+xml,application/xml;q=0.9,*/*;q=0.8", cc, null, null);
                Stream st1 = WebResp.GetResponseStream();
                Byte[] buf = new Byte[100000];
                int buflen = buf.Length;
                int bufpos = 0, n;
                // Reads into a buffer that doubles when full. With a 250000-byte body, 100000
                // bytes fill it, it grows to 200000, then to 400000, and the last 50000 bytes are
                // read before Read returns 0, leaving bufpos at 250000.
                while (buflen > 0)
                {
                    n = st1.Read(buf, bufpos, buflen);
                    if (n == 0) break;
                    bufpos += n; buflen -= n;
                    if (buflen == 0)
                    {
                        Array.Resize(ref buf, buf.Length * 2);
                        buflen = buf.Length - bufpos;
                    }
                }
                MemoryStream ms = new MemoryStream();
                ms.Write(buf, 0, bufpos);
                st1.Close();
                Byte[] response1 = ms.ToArray();
                ms.Close();
                
                if (!System.IO.Directory.Exists(sDirPath))
                {
                    System.IO.Directory.CreateDirectory(sDirPath);
                }
                string sInput = sDirPath + "//ABC.pdf";
                // Keeps only the first four characters, so "2023-24" becomes "2023". A value
                // shorter than four characters throws and ends in the catch block.
                fyear = fyear.Trim().Substring(0, 4);
                // For user id "xy1" this gives "XY1-2023.pdf" inside the folder.
                string sOutput = sDirPath + "//" + FileName.Trim().ToUpper() + "-" + fyear.Trim() + ".pdf";
                // Resolves both paths, so a user id containing "..\" that would place the file
                // outside the folder is rejected before anything is written.
                if (!IsInsideFolder(sDirPath, sOutput))
                {
                    ShowOutput("<center><b><span class=\"clsRed\">INVALID USE OF URL....</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                    spnInfo.InnerText = "";
                    return ;
                }
                System.IO.FileStream fstreaM = new System.IO.FileStream(sInput, System.IO.FileMode.Create, System.IO.FileAccess.Write);
                fstreaM.Write(response1, 0, response1.Length);
                fstreaM.Close();

                // Password is the lower-case user id followed by the date of birth with slashes
                // removed: "XY1" and "01/02/1990" give "xy101021990".
                string sRetval = DecreptPDF(sInput, sOutput, FileName.Trim().ToLower() + sDecPwd.Trim().Replace("/", ""));
                if (sRetval != "OK")
                {
                    ShowOutput("<center><b><span class=\"clsRed\">" + sRetval + "</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                    spnInfo.InnerText = "";
                    return ;
                }
                ShowOutput("<center><b><span class=\"clsRed\">ZALVERIX-V File Downloaded Successfully !</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                spnInfo.InnerText = "";
            }
            catch (Exception)
            {
                // Any exception from the download, the year substring or the file writes lands
                // here. The reqUrl value is HTML-encoded before it goes into the page.
                ShowOutput("<center><b><span class=\"clsRed\">Error Occured While Resolving Url :" + HttpUtility.HtmlEncode(ObjM.reqUrl) + "</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                spnInfo.InnerText = "";
                return ;
            }
            referurl = requesturl;
            return ;
        }
        ShowOutput("<center><b><span class=\"clsRed\">Session Expired! Please login again.... </span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
        spnInfo.InnerText = "";
    }

    private static bool ValidateServerCertificate(object sender, X509Certificate certificate, X509Chain chain, SslPolicyErrors sslPolicyErrors)
    {
        // Accepts a server certificate only when the TLS check reported no policy errors.
        return sslPolicyErrors == SslPolicyErrors.None;
    }
    private static bool IsInsideFolder(string folder, string file)
    {
        // The trailing separator stops "C:\data" from matching a file under "C:\data2".
        string sBase = Path.GetFullPath(folder).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar;
        return Path.GetFullPath(file).StartsWith(sBase, StringComparison.OrdinalIgnoreCase);
    }
    private void ShowOutput(string sOutput)
    {
        // Sets raw HTML, so callers must encode any text that comes from outside.
        dvResult.InnerHtml = sOutput;
    }

    /// <summary>
    /// Decrept Password Proctected PDF
    /// </summary>
    /// <param name="inputFile">Input File</param>
    /// <param name="outputFile">Output File</param>
    /// <param name="pdfPwd">Pasword</param>
    /// <returns></returns>
    private string DecreptPDF(string inputFile, string outputFile, string pdfPwd)
    {
        try
        {
            // Opening fails with an exception when the password is wrong, and its message is
            // returned to the caller in place of "OK".
            PdfReader reader = new PdfReader(inputFile, new ASCIIEncoding().GetBytes(pdfPwd));
            MemoryStream ms = new MemoryStream();
            // The document is rewritten in memory through PdfStamper, and the bytes go to
            // outputFile only after the stamper and reader are closed.
            PdfStamper stamper = new PdfStamper(reader, ms);
            stamper.Close();
            reader.Close();
            System.IO.File.WriteAllBytes(outputFile, ms.ToArray());
            // The temporary input is deleted only on success. After a failure ABC.pdf stays in the
            // folder until the next download overwrites it.
            System.IO.File.Delete(inputFile);
            return "OK";
        }
        catch (Exception ex)
        {
            return ex.Message;
        }
    }
}
