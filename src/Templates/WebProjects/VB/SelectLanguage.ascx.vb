Imports System.Globalization
Imports System.Threading
Imports System.Web
Imports System.Web.UI.WebControls

''' <summary>
''' Added by Multi-Language: a drop-down list of the languages of SupportedCultures. The chosen language
''' is kept in a cookie and becomes the UI culture of each request of this visitor.
''' </summary>
Partial Class SelectLanguage
    Inherits System.Web.UI.UserControl

    Private Const CookieName As String = "MultiLangCulture" 'MLHIDE

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Init
        Dim Cookie As HttpCookie = Request.Cookies(CookieName)
        If Cookie IsNot Nothing AndAlso Array.IndexOf(SupportedCultures, Cookie.Value) >= 0 Then
            Thread.CurrentThread.CurrentUICulture = New CultureInfo(Cookie.Value)
        End If
        For Each Name As String In SupportedCultures
            Dim ci As New CultureInfo(Name)
            Dim Item As New ListItem(ci.NativeName, ci.Name)
            Item.Selected = (ci.Name = Thread.CurrentThread.CurrentUICulture.Name)
            ddlLanguages.Items.Add(Item)
        Next
    End Sub

    Protected Sub ddlLanguages_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddlLanguages.SelectedIndexChanged
        Dim Cookie As New HttpCookie(CookieName, ddlLanguages.SelectedValue)
        Cookie.Expires = DateTime.Now.AddYears(1)
        Response.Cookies.Add(Cookie)
        Response.Redirect(Request.RawUrl)
    End Sub

End Class
