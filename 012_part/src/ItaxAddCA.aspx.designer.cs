// Controls of ItaxAddCA.aspx (eReturn/Online), as the designer declares them for the page's markup.
public partial class ItaxAddCA
{
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl spnInfo;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl dvResult;
    protected global::System.Web.UI.WebControls.Button btnLoad;
    protected global::System.Web.UI.WebControls.HiddenField hdn1;
    protected global::System.Web.UI.WebControls.Panel Panel1;
    protected global::System.Web.UI.WebControls.Panel Panel2;
    protected global::System.Web.UI.WebControls.RadioButtonList rdbtnSelect;
    protected global::System.Web.UI.WebControls.Button btnSubmit;
}
