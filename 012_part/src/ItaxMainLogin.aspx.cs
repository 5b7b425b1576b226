using System;
using System.Net;
using System.Web;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using ItaxWS;

/// <summary>
/// Start page (041 Form2.vb:64-67 through pjtonline1.exe): ItaxMainLogin.aspx?U=&amp;P=&amp;D=&amp;AY=&amp;TType=&amp;Sec92E=&amp;FType=
/// &amp;Audit_44AB=&amp;DSC=&amp;SCode=(k 87.37)&amp;FP=&amp;MSG1=[&amp;MN=]. Logs in to the portal as ITRVRcpt does (014), leaves in
/// Session what the page of TType reads and opens it with that page's SCode: eFile → itax_eFiling (after the
/// upload's captcha and, without DSC, the e-verification), 26AS → get26as, ITRV → getack, AddCA → ItaxAddCA.
/// </summary>
public partial class ItaxMainLogin : System.Web.UI.Page
{
    protected HtmlGenericControl spnMsg, dvResult;
    protected Panel pnlCaptcha, pnlEverify;
    private ITAXWS ObjM = new ITAXWS();
    private const string Accept = "text/html,application/xhtml+xml,application/xml;q=0.9,*/*;q=0.8";

    private static string SCode(double k)
    {
        return (Convert.ToDouble(DateTime.Now.ToString("yyyyddHHMM")) * k).ToString();
    }

    protected void Page_Load(object sender, EventArgs e)
    {
        if (IsPostBack) return;
        string U = Request.Params["U"], P = Request.Params["P"], D = Request.Params["D"], AY = Request.Params["AY"], T = Request.Params["TType"];
        if (Request.Params["SCode"] != SCode(87.37))
        {
            Response.Redirect("Error.htm");
            return;
        }
        if (U == null || P == null || D == null || AY == null || T == null)
        {
            dvResult.InnerHtml = "<span class=\"clsRed\">INVALID USE OF URL....</span>";
            return;
        }
        spnMsg.InnerText = (Request.Params["MSG1"] ?? "").Replace("_", " ");
        string next, url = "https://incometaxindiaefiling.gov.in/e-Filing/UserLogin/LoginHome.html?nextPage=myReturn";
        var cc = new CookieContainer();
        try
        {
            string html = ObjM.GetWebResponseString(url, "https://incometaxindiaefiling.gov.in", "GET", Accept, cc);
            string id = ObjM.GetFieldValue(html, "Login_requestId", false, true), referer = url;
            url = "https://incometaxindiaefiling.gov.in" + ObjM.getposturl(html);
            // Form2's Percentage arrives as %25 (013 decodes %2525 once, ASP.NET once more leaves %25).
            html = ObjM.GetWebResponseString(url, referer, "POST", Accept, cc, "application/x-www-form-urlencoded", "requestId=" + id + "&nextPage=myReturn&userName=" + U.Trim().ToUpper() +
                "&password=" + HttpUtility.UrlEncode(P.Replace("%25", "%")) + "&dob=" + D + "&requestId=" + id);
            if (html.Contains("id=\"Login\""))
            {
                string err = ObjM.GetDivInnTEXT(html, "Login_userName") + " " + ObjM.GetDivInnTEXT(html, "Login_password") + " " + ObjM.GetDivInnTEXT(html, "dateField");
                dvResult.InnerHtml = "<span class=\"clsRed\">" + (err.Trim() == "" ? "User ID or Password is invalid." : HttpUtility.HtmlEncode(err.Trim())) + "</span>";
                return;
            }
            id = ObjM.GETUPLOADCode(html);
            Session["Cc"] = cc;
            Session["referURL"] = url;
            Session["DOB"] = D;
            Session["FP"] = Request.Params["FP"];
            string q = "?U=" + U.Trim().ToUpper() + "&AY=" + AY + "&Code=" + id + "&SCode=";
            if (T == "26AS") next = "get26as.aspx" + q + SCode(32.17);
            else if (T == "ITRV")
            {
                Session["AckNo"] = ObjM.GetAck(ObjM.GetDiv(html, "staticContentsUrl"), AY);
                next = "getack.aspx" + q + SCode(93.57);
            }
            else if (T == "AddCA") next = "ItaxAddCA.aspx" + q + SCode(43.67) + "&MN=" + Request.Params["MN"] + "&FN=" + Request.Params["FType"];
            else
            {
                // eFile: the upload's captcha, and the e-verification when the return is not signed.
                ViewState["Login"] = string.Join("~", id, Request.Params["DSC"], Request.Params["Audit_44AB"], Request.Params["Sec92E"], Request.Params["FType"], U.Trim().ToUpper(), AY);
                string r = ObjM.setCapcha(url, cc, Server.MapPath("~/IMG/"));
                if (r != "OK") dvResult.InnerHtml = "<span class=\"clsRed\">" + r + "</span>";
                pnlCaptcha.Visible = r == "OK";
                pnlEverify.Visible = Request.Params["DSC"] != "Y";
                return;
            }
        }
        catch (Exception)
        {
            dvResult.InnerHtml = "<span class=\"clsRed\">Error Occured While Resolving Url :" + ObjM.reqUrl + "</span>";
            return;
        }
        Response.Redirect(next);
    }

    /// <summary>Leaves in Session Code and EfileOtherDetails, the "~"-joined fields that itax_eFiling splits into its hidden fields, and opens it.</summary>
    protected void btnLogin_Click(object sender, EventArgs e)
    {
        string[] v = ((string)ViewState["Login"]).Split('~'); // ID, DSC, 44AB, 92E, form, PAN, AY
        string ev = Request.Form["ddlEverify"] ?? "", code = (Request.Form["txtCode"] ?? "").Trim();
        string opt = v[1] == "Y" ? "DSC" : ev == "EVC" ? "UNUSEDEVC" : ev.StartsWith("ADH") ? "AADHAAR" : "ITRV";
        string everify = opt != "DSC" && ev == "EVC" ? "EVC$" + code : opt != "DSC" && ev == "ADH" ? "ADH$" + code : opt != "DSC" && ev == "ADHGEN" ? "ADHGEN$" : "";
        Session["Code"] = string.Join("~", v[0], v[1], opt, "", "", "", v[2], v[3], (Request.Form["txtCaptcha"] ?? "").Trim(), everify);
        Session["EfileOtherDetails"] = v[4] + "~" + v[2] + "~" + v[1] + "~~~0";
        Response.Redirect("itax_eFiling.aspx?U=" + v[5] + "&AY=" + v[6] + "&SCode=" + SCode(120.49));
    }
}
