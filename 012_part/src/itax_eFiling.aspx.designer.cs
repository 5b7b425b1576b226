// Controls of itax_eFiling.aspx (eReturn/Online), as the designer declares them for the page's markup.
public partial class itax_eFiling
{
    protected global::System.Web.UI.WebControls.HiddenField hdnCode;
    protected global::System.Web.UI.WebControls.HiddenField hdn_noRegDscFlag;
    protected global::System.Web.UI.WebControls.HiddenField hdn_EvcOption;
    protected global::System.Web.UI.WebControls.HiddenField hdn_bankAccNo;
    protected global::System.Web.UI.WebControls.HiddenField hdn_bankId;
    protected global::System.Web.UI.WebControls.HiddenField hdn_nbUserId;
    protected global::System.Web.UI.WebControls.HiddenField hdn_sec44AB;
    protected global::System.Web.UI.WebControls.HiddenField hdn_sec92E;
    protected global::System.Web.UI.WebControls.HiddenField hdn_captchaCode;
    protected global::System.Web.UI.WebControls.HiddenField hdn_Everify;
    protected global::System.Web.UI.WebControls.HiddenField hdnPan;
    protected global::System.Web.UI.WebControls.HiddenField hdnAY;
    protected global::System.Web.UI.WebControls.HiddenField hdnFType;
    protected global::System.Web.UI.WebControls.HiddenField hdnAudit_44AB;
    protected global::System.Web.UI.WebControls.HiddenField hdnDSC;
    protected global::System.Web.UI.WebControls.HiddenField hdnFPath;
    protected global::System.Web.UI.WebControls.HiddenField hdnSig;
    protected global::System.Web.UI.WebControls.HiddenField hdnEncKey;
    protected global::System.Web.UI.WebControls.HiddenField hdnCerChain;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl dvMain;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl dvAadhaarOtp;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl dvDSC_Usb;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl dvResult;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl spnInfo;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl sp_lblMsg;
    protected global::System.Web.UI.HtmlControls.HtmlInputText txtadhOtp;
}
