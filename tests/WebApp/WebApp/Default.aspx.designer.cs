namespace WebApp
{
    public partial class _Default
    {
        protected global::System.Web.UI.WebControls.Label lblHello;
        protected global::System.Web.UI.WebControls.Button btnGo;
    }
}
