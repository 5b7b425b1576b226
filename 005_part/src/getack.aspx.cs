/*
 * Downloads an e-filing acknowledgement PDF for a given acknowledgement number, removes its
 * password and saves it as a file named from the UID and assessment year. Page_Load checks four
 * query values and a time-derived code and puts the UID, year and request code into session.
 * btnLoad_Click takes these from session together with the cookies, folder, date of birth,
 * acknowledgement number and referrer, and removes them all. It then writes the download to a
 * temporary file, and DecreptPDF opens it with a password built from the UID and date of birth,
 * writes the result under the final name and deletes the temporary file. A logout request is sent
 * only after all of this succeeds.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;


using System.Net;
using System.IO;
using System.Text;
using System.Net.Security;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;

public partial class getack : System.Web.UI.Page
{
    /// <summary>
    /// Helper that makes the portal requests; its reqUrl appears HTML-encoded in the error message.
    /// </summary>
    ItaxWS.ITAXWS ObjM = new ItaxWS.ITAXWS();
    private CookieContainer ccCookie;
    private string sPostString;
    private static RemoteCertificateValidationCallback RemoteCertValCallBack;
    public getack()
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
            // month) read as a number and multiplied by 93.57; it must match the SCode parameter's
            // text exactly.
            double res = (Convert.ToDouble(DateTime.Now.ToString("yyyyddHHMM"))) * 93.57;
            sSCode1 = res.ToString();
            if ((Request.Params["U"] != null) && (Request.Params["U"].Trim() != ""))
            {
                sUID = Request.Params["U"].Trim();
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
            // All four values are required; otherwise the invalid-URL message is shown and the
            // session is left untouched.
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
                    // Uid is stored as given, not upper-cased; the file name and the password
                    // below apply their own casing.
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
    /// Single-pass download: requires seven session keys, reads AssYr as well, and removes all of
    /// them before the request, so a second click reports an expired session.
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
        string sAckNo = null;

        ServicePointManager.Expect100Continue = false;
        // Forces TLS 1.2; removing the handler before adding it keeps one copy on the static
        // event.
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12;
        if (RemoteCertValCallBack == null)
        {
            RemoteCertValCallBack = new RemoteCertificateValidationCallback(ValidateServerCertificate);
        }
        ServicePointManager.ServerCertificateValidationCallback -= RemoteCertValCallBack;
        ServicePointManager.ServerCertificateValidationCallback += RemoteCertValCallBack;
        HttpWebResponse webResponse = null;
        if ((Session["Cc"] != null) && (Session["FP"] != null) && (Session["Uid"] != null) && (Session["DOB"] != null) && (Session["Code"] != null) && (Session["AckNo"] != null) && (Session["referURL"] != null))
        {
            CookieContainer Cc = (CookieContainer)Session["Cc"];
            sUID = Session["Uid"].ToString();
            sDOB = Session["DOB"].ToString();
            sAssYr = Session["AssYr"].ToString();
            sFolderPath = Session["FP"].ToString();
            sCode = Session["Code"].ToString();
            sAckNo = Session["AckNo"].ToString();
            sReferURL = Session["referURL"].ToString();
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
                // The request code and acknowledgement number go into the query string of the
                // details request.
                sURL = "https://incometaxindiaefiling.gov.in/e-Filing/MyAccount/ViewMyDetails.html?ID=" + sCode.Trim() + "&ackNumber=" + sAckNo + "";
                webResponse = ObjM.GetWebResponse(sURL, sReferURL, "GET", "text/html,application/xhtml+xml,application/xml;q=0.9,*/*;q=0.8", Cc);

                Stream stResponse = webResponse.GetResponseStream();
                byte[] myData = new byte[100000];
                int size = myData.Length;
                int offset = 0;
                int read;
                // Fills the fixed 100000-byte buffer, moving offset forward and reducing size by
                // each read. It stops at the end of the stream or when the buffer is full, and
                // CopyTo then appends whatever is left, so a larger response is still kept whole.
                while (size > 0)
                {
                    read = stResponse.Read(myData, offset, size);
                    if (read == 0)
                    {
                        break;
                    }
                    offset += read;
                    size = size - read;
                }

                System.IO.MemoryStream ms = new System.IO.MemoryStream();
                ms.Write(myData, 0, offset); stResponse.CopyTo(ms);
                stResponse.Close();
                byte[] b = ms.ToArray();
                ms.Close();

                if (!Directory.Exists(sFolderPath))
                {
                    System.IO.Directory.CreateDirectory(sFolderPath);
                }
                // The raw download always goes to a fixed name, ABC.pdf, in the folder; the final
                // name is built from the upper-cased UID and the year, and only that name is
                // checked by IsInsideFolder.
                string sDecryptFile = sFolderPath + "//ABC.pdf";
                string sFile = sFolderPath + "//" + sUID.Trim().ToUpper() + "-" + sAssYr.Trim() + ".pdf";
                if (!IsInsideFolder(sFolderPath, sFile))
                {
                    ShowOutput("<center><b><span class=\"clsRed\">Invalid File Name.</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                    spnInfo.InnerText = "";
                    return;
                }
                System.IO.FileStream stream = new System.IO.FileStream(sDecryptFile, System.IO.FileMode.Create, System.IO.FileAccess.Write);
                stream.Write(b, 0, b.Length);
                stream.Close();

                string sX = null;
                // Password: lower-cased UID followed by the date of birth without slashes, so UID
                // "ABCDE" and "dd/mm/yyyy" give "abcdeddmmyyyy".
                sX = DecreptPDF(sDecryptFile, sFile, (sUID.Trim().ToLower() + sDOB.Trim().Replace("/", "")));

                // A failed decryption shows the exception message returned by DecreptPDF and skips
                // the logout.
                if (sX != "OK")
                {
                    ShowOutput("<center><b><span class=\"clsRed\">" + sX + "</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                    spnInfo.InnerText = "";
                    return;
                }
                ShowOutput("<center><b><span class=\"clsRed\">ZALVERIX-V File Downloaded Successfully !</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                spnInfo.InnerText = "";
            }
            catch (Exception ex)
            {
                ShowOutput("<center><b><span class=\"clsRed\">Error Occured While Resolving Url :" + HttpUtility.HtmlEncode(ObjM.reqUrl) + "</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                spnInfo.InnerText = "";
                return;
            }
            // Reached only when the PDF was saved, since every failure path in the try block
            // returns first.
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
    /// True only when the full path of sFile starts with the full folder path plus a trailing
    /// separator, compared without regard to case; the separator stops a sibling folder with a
    /// longer name from matching.
    /// </summary>
    private static bool IsInsideFolder(string sFolderPath, string sFile)
    {
        string sBase = Path.GetFullPath(sFolderPath).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar;
        return Path.GetFullPath(sFile).StartsWith(sBase, StringComparison.OrdinalIgnoreCase);
    }
    /// <summary>
    /// Opens inputFile with the ASCII bytes of pdfPwd, passes it through a PdfStamper into memory
    /// with no encryption set on the stamper, and writes those bytes to outputFile. The input is
    /// deleted only on success; any exception, such as a wrong password, is returned as its message
    /// instead of "OK".
    /// </summary>
    private string DecreptPDF(string inputFile, string outputFile, string pdfPwd)
    {
        try
        {
            iTextSharp.text.pdf.PdfReader pdfReader = new iTextSharp.text.pdf.PdfReader(inputFile, new System.Text.ASCIIEncoding().GetBytes(pdfPwd));
            System.IO.MemoryStream memoryStream = new System.IO.MemoryStream();
            iTextSharp.text.pdf.PdfStamper pdfStamper = new iTextSharp.text.pdf.PdfStamper(pdfReader, memoryStream);
            pdfStamper.Close();
            pdfReader.Close();
            System.IO.File.WriteAllBytes(outputFile, memoryStream.ToArray());
            System.IO.File.Delete(inputFile);
            return "OK";
        }
        catch (Exception ex)
        {
            return ex.Message;
        }
    }
}
