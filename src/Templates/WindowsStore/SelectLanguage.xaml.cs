#if true
// Multi-Language sets the condition above: true when the project does not reference MLRuntime,
// false when it does (MLRuntime then also tells the open pages through its LanguageChanged event).
#define SET_CULTURE_HERE
#endif

using System;
using System.Globalization;
using Windows.Globalization;
using Windows.UI.Xaml;
using Windows.UI.Xaml.Controls;
using Windows.UI.Xaml.Navigation;

namespace MultiLang
{
  /// <summary>Where the app goes after the language is chosen, and with which arguments.</summary>
  public class SelectLanguageParameters
  {
    public Type MainPageType { get; set; }
    public object Arguments { get; set; }
  }

  /// <summary>
  /// Added by Multi-Language: the page that lets the user choose the app's language from the languages
  /// of SupportedCultures, then goes on to the main page. The choice is kept by the system
  /// (PrimaryLanguageOverride).
  /// </summary>
  public sealed partial class SelectLanguage : Page
  {
    private static string[] SupportedCultures = { } ;

    private SelectLanguageParameters mParameters;

    public SelectLanguage()
    {
      this.InitializeComponent();
    }

    protected override void OnNavigatedTo(NavigationEventArgs e)
    {
      mParameters = e.Parameter as SelectLanguageParameters;
      string Current = ApplicationLanguages.PrimaryLanguageOverride;
      foreach (string Name in SupportedCultures)
      {
        CultureInfo ci = new CultureInfo(Name);
        lstLanguages.Items.Add(ci);
        if (ci.Name == Current)
          lstLanguages.SelectedItem = ci;
      }
      if (lstLanguages.SelectedIndex < 0 && lstLanguages.Items.Count > 0)
        lstLanguages.SelectedIndex = 0;
    }

    private void btOK_Click(object sender, RoutedEventArgs e)
    {
      CultureInfo Chosen = lstLanguages.SelectedItem as CultureInfo;
      if (Chosen != null)
      {
        ApplicationLanguages.PrimaryLanguageOverride = Chosen.Name;
#if !SET_CULTURE_HERE
        MLRuntime.MLRuntime.SetUiCulture(Chosen);
#endif
      }
      if (mParameters != null)
        Frame.Navigate(mParameters.MainPageType, mParameters.Arguments);
    }
  }
}
