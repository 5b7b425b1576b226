/*
 * Serves a PDF viewer page on first load: when the SCode parameter matches a code built from the
 * server clock, it reads the file named by FP and passes its text to the client Pdf_Init script.
 * Missing parameters or a wrong code redirect to Error.htm.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.IO;

public partial class pdfview : System.Web.UI.Page
{

    #region Page_Load
    protected void Page_Load(object sender, EventArgs e)
    {
        if (!IsPostBack)
        {
            String FP = null;
            String FSC = null;
            String StdCode = null;
            Double s;
            // The time is formatted as year, day, hour and month digits, parsed as a number and
            // multiplied by 52.79, so the code changes whenever those fields change.
            s = (Convert.ToDouble(DateTime.Now.ToString("yyyyddHHMM"))) * 52.79;
            StdCode = s.ToString();
            if (Request.Params["FP"] != null && Request.Params["FP"].Trim() != "")
            {
                FP = Request.Params["FP"].Trim();
            }
            if (Request.Params["SCode"] != null && Request.Params["SCode"].Trim() != "")
            {
                FSC = Request.Params["SCode"].Trim();
            }
            if (FSC != null && FP != null)
            {
                // SCode must match the exact string form of s.
                if (FSC.Trim() != StdCode.Trim())
                {
                    Response.Redirect("Error.htm");
                }
                else
                {
                    String lv_options = null;
                    lv_options = System.IO.File.ReadAllText(FP);
                    // Backslashes, line breaks and tabs are removed so the text becomes one line
                    // before it is encoded into the script call.
                    lv_options = lv_options.Replace(@"\", "");
                    lv_options = lv_options.Replace("\r", "").Replace("\n", "").Replace("\t", "");
                    Page.ClientScript.RegisterStartupScript(Page.GetType(), "jsstring", "Pdf_Init('" + HttpUtility.JavaScriptStringEncode(lv_options) + "');", true);
                }


            }
            else
            {
                Response.Redirect("Error.htm");
            }
        }
    }
    #endregion Page_Load

}
