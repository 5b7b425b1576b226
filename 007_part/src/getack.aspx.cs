/*
 * Two-step page that fetches a document from the income-tax e-filing portal and saves it to disk
 * as a PDF. On first load it checks the query string, including a code that must match a value
 * computed from the current time, and stores the user id, assessment year and code in session
 * state. It then registers a client-side call to Init(). btnLoad_Click reads those values along
 * with other session entries, removes them all, and issues a GET through the ITAXWS object using
 * the stored cookie container. It writes the response body to a file named from the user id and
 * year. DecreptPDF can strip a password from a PDF with iTextSharp.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Web.SessionState;
using System.Data.OleDb;
using System.IO;
using System.Net;
using System.Text;
using iTextSharp.text;
using iTextSharp.text.pdf;
using System.Security.Cryptography;
public partial class getack : System.Web.UI.Page
{
    private CookieContainer ccCookie = new CookieContainer();

    private string sPostString = "";

    /// <summary>
    /// Web-service helper whose GetWebResponse performs the portal request; its reqUrl is shown if
    /// the request fails.
    /// </summary>
    private ItaxWS.ITAXWS ObjM = new ItaxWS.ITAXWS();
    protected void Page_Load(object sender, EventArgs e)
    {
        if (!IsPostBack)
        {
            
           
            string uid = null;
            string assYr = null;
            string sCode = null;
            string UCode = null;
            string ReqCode = null;
            
            // The expected code is the current time formatted as "yyyyddHHMM", parsed as a number
            // and multiplied by 93.57. A SCode computed at another time matches only while that
            // formatted time stays the same.
            double result = Convert.ToDouble(DateTime.Now.ToString("yyyyddHHMM")) * 93.57;
            UCode = result.ToString();
            if (Request.Params["U"] != null && Request.Params["U"].Trim() != "")
                uid = Request.Params["U"].Trim();
            if (Request.Params["AY"] != null && Request.Params["AY"].Trim() != "")
                assYr = Request.Params["AY"].Trim();
            if (Request.Params["Code"] != null && Request.Params["Code"].Trim() != "")
                ReqCode = Request.Params["Code"].Trim();
            if (Request.Params["SCode"] != null && Request.Params["SCode"].Trim() != "")
                sCode = Request.Params["SCode"].Trim();
            // All four parameters must be present and non-blank, otherwise the page shows an error
            // and does not touch the session.
            if (uid == null || assYr == null || ReqCode == null || sCode == null)
            {
                ShowOutput("<center><b><span class=\"clsRed\">INVALID USE OF URL....</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                return;
            }
            if (sCode.Trim() != UCode.Trim())
            {
                // Response.Redirect(string) ends the response, so a mismatched code never reaches
                // the session writes below.
                Response.Redirect("Error.htm");
            }
            Session["Uid"] = uid;
            Session["AssYr"] = assYr;
            Session["Code"] = ReqCode;
            spnInfo.InnerHtml = "Please do not Refresh Or Go Back <br/>Processing Please Wait...............";
            Page.ClientScript.RegisterStartupScript(this.Page.GetType(), "jsstring", "Init();", true);
             
        }
    }

    
    //On Click of Load Button
    protected void btnLoad_Click(object sender, EventArgs e)
    {
        string reqUrl = null;
        string refUrl = null;
        string Code = null;
        string path = null;
        string uid = null;
        string assYr = null;
        string ntid = null;
        ServicePointManager.Expect100Continue = false;
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12;
        if (RemoteCertValCallBack == null)
        {
            RemoteCertValCallBack = new System.Net.Security.RemoteCertificateValidationCallback(ValidateServerCertificate);
        }
        // Removing the callback before combining it keeps exactly one copy in the global
        // validation chain, however many times the button is clicked.
        ServicePointManager.ServerCertificateValidationCallback = (System.Net.Security.RemoteCertificateValidationCallback)System.Delegate.Combine(System.Delegate.Remove(ServicePointManager.ServerCertificateValidationCallback, RemoteCertValCallBack), RemoteCertValCallBack);
        HttpWebResponse webResp = null;
        // The other keys must already be in session state. Without them the request cannot be
        // built, so the branch falls through to the expiry message.
        if (Session["Cc"] != null && Session["FP"] != null && Session["Uid"] != null && Session["DOB"] != null && Session["Code"] != null && Session["AckNo"] != null && Session["referURL"] != null)
        {
            CookieContainer CkCon = (CookieContainer)Session["Cc"];
            uid = Session["Uid"].ToString();
            assYr = Session["AssYr"].ToString();
            path = Session["FP"].ToString();
            Code = Session["Code"].ToString();
            ntid = Session["AckNo"].ToString();
            refUrl = Session["referURL"].ToString();
            
            // The values are cleared before the request, so a second click or refresh finds them
            // gone and gets the expiry message instead of repeating the download.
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
                if (refUrl.Contains("www"))
                    reqUrl = "https://www.incometaxindiaefiling.gov.in/e-Filing/MyAccount/ViewMyDetails.html?ID=" + Code.Trim() + "&ackNumber=" + ntid;
                else
                    reqUrl = "https://incometaxindiaefiling.gov.in/e-Filing/MyAccount/ViewMyDetails.html?ID=" + Code.Trim() + "&ackNumber=" + ntid;
                reqUrl = reqUrl.Replace("https://www.", "https://").Replace("https://", "https://portal.");
                webResp = (HttpWebResponse)ObjM.GetWebResponse(reqUrl, refUrl, "GET", "text/html,application/xhtml+xml,application/xml;q=0.9,*/*;q=0.8", CkCon, null, null);
                
                Stream str = webResp.GetResponseStream();
                byte[] arr = new byte[100000];
                int nSize = arr.Length;
                int size = 0;
                int sz1;
                // The buffer doubles whenever it fills. For a 250000-byte body, it fills 100000
                // bytes, grows to 200000, fills again, grows to 400000, reads the last 50000, then
                // stops when Read returns 0, leaving size at 250000.
                while (nSize > 0)
                {
                    sz1 = str.Read(arr, size, nSize);
                    if (sz1 == 0)
                        break;
                    size += sz1;
                    nSize -= sz1;
                    if (nSize == 0)
                    {
                        Array.Resize(ref arr, arr.Length * 2);
                        nSize = arr.Length - size;
                    }
                }
                // The copy through MemoryStream keeps only the first size bytes, dropping the
                // unused tail of the buffer.
                MemoryStream ms = new MemoryStream();
                ms.Write(arr, 0, size);
                str.Close();
                byte[] buf = ms.ToArray();
                ms.Close();

                if (!(Directory.Exists(path)))
                {
                    Directory.CreateDirectory(path);
                }
                // Keeps the first four characters, so "2023-24" becomes "2023". A shorter value
                // throws and lands in the catch block.
                assYr = assYr.Trim().Substring(0, 4);
                string opFileName = uid.Trim().ToUpper() + "-" + assYr.Trim() + ".pdf";
                // Rejects names that contain invalid file-name characters or any directory part.
                // This means the user id cannot steer the write outside path. For example, uid
                // "abc" gives "ABC-2023.pdf".
                if (opFileName.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0 || Path.GetFileName(opFileName) != opFileName)
                {
                    ShowOutput("<center><b><span class=\"clsRed\">INVALID USE OF URL....</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                    spnInfo.InnerText = "";
                    return;
                }
                string opFile = path + "//" + opFileName;
                // FileMode.Create overwrites an earlier file for the same user and year.
                FileStream fw1 = new FileStream(opFile, FileMode.Create, FileAccess.Write);
                fw1.Write(buf, 0, buf.Length);
                fw1.Close();
                string sRet = "OK";
                if (sRet != "OK")
                {
                    ShowOutput("<center><b><span class=\"clsRed\">" + sRet + "</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                    spnInfo.InnerText = "";
                    return;
                }
                ShowOutput("<center><b><span class=\"clsRed\">ZALVERIX-V File Downloaded Successfully !</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                spnInfo.InnerText = "";
            }
            catch (Exception ex)
            {
                // Any failure, including the request, reading, the directory or the file write,
                // ends here. It shows the URL held by ObjM, HTML-encoded.
                ShowOutput("<center><b><span class=\"clsRed\">Error Occured While Resolving Url :" + HttpUtility.HtmlEncode(ObjM.reqUrl) + "</span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
                spnInfo.InnerText = "";
                return;
            }
        }
        else
        {
            ShowOutput("<center><b><span class=\"clsRed\">Session Expired! Please login again.... </span></b><br /><br /><input type=\"button\" value=\"Close\" onClick=\"window.close();\" /></center>");
            spnInfo.InnerText = "";
        }
    }

    private static System.Net.Security.RemoteCertificateValidationCallback RemoteCertValCallBack;

    /// <summary>
    /// Accepts the server certificate only when the SSL policy reports no errors.
    /// </summary>
    private static bool ValidateServerCertificate(object sender, System.Security.Cryptography.X509Certificates.X509Certificate certificate, System.Security.Cryptography.X509Certificates.X509Chain chain, System.Net.Security.SslPolicyErrors sslPolicyErrors)
    {
        return sslPolicyErrors == System.Net.Security.SslPolicyErrors.None;
    }

    /// <summary>
    /// Inserts the markup as-is, so callers must pass ready-made HTML.
    /// </summary>
    private void ShowOutput(string sOutput)
    {
        dvResult.InnerHtml = sOutput;
    }

    /// <summary>
    /// Opens inputFile with the password as ASCII bytes and rewrites it through a PdfStamper into
    /// memory without encryption. It then saves the result to outputFile and deletes the original.
    /// It returns "OK", or the exception message if any step fails, in which case the input file is
    /// left in place.
    /// </summary>
    private string DecreptPDF(string inputFile, string outputFile, string pdfPwd)
    {
        try
        {
            PdfReader reader = new PdfReader(inputFile, new System.Text.ASCIIEncoding().GetBytes(pdfPwd));
            MemoryStream ms = new MemoryStream();
            PdfStamper stamper = new PdfStamper(reader, ms);
            stamper.Close();
            reader.Close();
            File.WriteAllBytes(outputFile, ms.ToArray());
            File.Delete(inputFile);
            return "OK";
        }
        catch (Exception ex)
        {
            return ex.Message;
        }
    }
}
