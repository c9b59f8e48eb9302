/*
 * Puts a fixed message in lblHello whenever btnGo_Click runs.
 */
using System;

namespace WebApp
{
    public partial class _Default : System.Web.UI.Page
    {
        protected void btnGo_Click(object sender, EventArgs e)
        {
            lblHello.Text = "You pressed Go";
        }
    }
}
