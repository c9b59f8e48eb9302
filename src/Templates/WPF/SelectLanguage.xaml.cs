#if true
// Multi-Language sets the condition above: true when the project does not reference MLRuntime (the
// choice becomes the UI culture of the program's threads), false when it does (MLRuntime switches
// the language and tells the open windows through its LanguageChanged event).
#define SET_CULTURE_HERE
#endif

using System;
using System.Globalization;
using System.IO;
using System.Threading;
using System.Windows;

namespace MultiLang
{
  /// <summary>
  /// Added by Multi-Language: lets the user choose the language of the program's user interface from
  /// the languages of SupportedCultures and remembers the choice for the next start.
  /// </summary>
  public partial class SelectLanguage : Window
  {
    private static string[] SupportedCultures = { } ;

    public SelectLanguage()
    {
      InitializeComponent();
    }

    /// <summary>The file that keeps the chosen culture name between runs.</summary>
    private static string SettingsFile
    {
      get { return Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), typeof(SelectLanguage).Assembly.GetName().Name), "SelectLanguage.txt"); } //MLHIDE
    }

    /// <summary>
    /// Applies the language chosen last time, then shows the window with that language selected.
    /// OK applies and remembers the selected language; Cancel keeps the current one.
    /// </summary>
    public void LoadSettingsAndShow()
    {
      string Saved = File.Exists(SettingsFile) ? File.ReadAllText(SettingsFile).Trim() : null;
      if (!String.IsNullOrEmpty(Saved) && Array.IndexOf(SupportedCultures, Saved) >= 0)
        ApplyCulture(new CultureInfo(Saved));

      foreach (string Name in SupportedCultures)
      {
        CultureInfo ci = new CultureInfo(Name);
        lstLanguages.Items.Add(ci);
        if (ci.Name == Thread.CurrentThread.CurrentUICulture.Name)
          lstLanguages.SelectedItem = ci;
      }
      if (lstLanguages.SelectedIndex < 0 && lstLanguages.Items.Count > 0)
        lstLanguages.SelectedIndex = 0;

      if (ShowDialog() == true && lstLanguages.SelectedItem != null)
      {
        CultureInfo Chosen = (CultureInfo)lstLanguages.SelectedItem;
        ApplyCulture(Chosen);
        Directory.CreateDirectory(Path.GetDirectoryName(SettingsFile));
        File.WriteAllText(SettingsFile, Chosen.Name);
      }
    }

    private static void ApplyCulture(CultureInfo Culture)
    {
#if SET_CULTURE_HERE
      Thread.CurrentThread.CurrentUICulture = Culture;
      CultureInfo.DefaultThreadCurrentUICulture = Culture;
#else
      MLRuntime.MLRuntime.SetUiCulture(Culture);
#endif
    }

    private void btOK_Click(object sender, RoutedEventArgs e)
    {
      if (lstLanguages.SelectedItem != null)
        DialogResult = true;
    }
  }
}
