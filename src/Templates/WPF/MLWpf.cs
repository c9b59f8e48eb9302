using System.Globalization;
using System.Threading;
using System.Windows;
using System.Windows.Markup;

namespace MultiLang
{
  /// <summary>
  /// Added by Multi-Language for WPF projects whose XAML resources are localized: switches the user
  /// interface language. Texts read after the switch (ml_UpdateControls, x:Static ml_resources,
  /// {m:Lang}) come in the new language, and the open windows take its formatting.
  /// </summary>
  public static class MLWpf
  {
    public static void SetUiCulture(CultureInfo Culture)
    {
      Thread.CurrentThread.CurrentUICulture = Culture;
      CultureInfo.DefaultThreadCurrentUICulture = Culture;
      if (Application.Current != null)
        foreach (Window w in Application.Current.Windows)
          w.Language = XmlLanguage.GetLanguage(Culture.IetfLanguageTag);
    }
  }
}
