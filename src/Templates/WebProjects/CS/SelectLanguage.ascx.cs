using System;
using System.Globalization;
using System.Threading;
using System.Web;
using System.Web.UI.WebControls;
using MultiLang;

/// <summary>
/// Added by Multi-Language: a drop-down list of the languages of SupportedCultures. The chosen language
/// is kept in a cookie and becomes the UI culture of each request of this visitor.
/// </summary>
public partial class SelectLanguage : System.Web.UI.UserControl
{
  private const string CookieName = "MultiLangCulture"; //MLHIDE

  protected void Page_Init(object sender, EventArgs e)
  {
    HttpCookie Cookie = Request.Cookies[CookieName];
    if (Cookie != null && Array.IndexOf(ml.SupportedCultures, Cookie.Value) >= 0)
      Thread.CurrentThread.CurrentUICulture = new CultureInfo(Cookie.Value);
    foreach (string Name in ml.SupportedCultures)
    {
      CultureInfo ci = new CultureInfo(Name);
      ListItem Item = new ListItem(ci.NativeName, ci.Name);
      Item.Selected = (ci.Name == Thread.CurrentThread.CurrentUICulture.Name);
      ddlLanguages.Items.Add(Item);
    }
  }

  protected void ddlLanguages_SelectedIndexChanged(object sender, EventArgs e)
  {
    HttpCookie Cookie = new HttpCookie(CookieName, ddlLanguages.SelectedValue);
    Cookie.Expires = DateTime.Now.AddYears(1);
    Response.Cookies.Add(Cookie);
    Response.Redirect(Request.RawUrl);
  }
}
