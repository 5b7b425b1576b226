// Controls of ITRVRcpt.aspx (eReturn/Online), as the designer declares them for the page's markup.
public partial class ITRVRcpt
{
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl spnInfo;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl dvResult;
    protected global::System.Web.UI.WebControls.Button btnLoad;
}
