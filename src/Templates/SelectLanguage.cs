#if true
// Multi-Language sets the condition above: true when the project does not reference MLRuntime (the
// choice becomes the UI culture of the program's threads), false when it does (MLRuntime switches
// the language and tells the open forms through its LanguageChanged event).
#define SET_CULTURE_HERE
#endif

using System;
using System.Globalization;
using System.IO;
using System.Threading;
using System.Windows.Forms;

namespace MultiLang
{
  /// <summary>
  /// Added by Multi-Language: lets the user choose the language of the program's user interface from
  /// the languages of SupportedCultures and remembers the choice for the next start.
  /// </summary>
  public partial class SelectLanguage : Form
  {
    private static string[] SupportedCultures = { } ;

    public SelectLanguage()
    {
      InitializeComponent();
    }

    /// <summary>The file that keeps the chosen culture name between runs.</summary>
    private static string SettingsFile
    {
      get { return Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), Application.ProductName), "SelectLanguage.txt"); } //MLHIDE
    }

    /// <summary>
    /// Applies the language chosen last time, then shows the dialog with that language selected.
    /// OK applies and remembers the selected language; Cancel keeps the current one.
    /// </summary>
    public void LoadSettingsAndShow()
    {
      string Saved = File.Exists(SettingsFile) ? File.ReadAllText(SettingsFile).Trim() : null;
      if (!String.IsNullOrEmpty(Saved) && Array.IndexOf(SupportedCultures, Saved) >= 0)
        ApplyCulture(new CultureInfo(Saved));

      lstLanguages.Items.Clear();
      foreach (string Name in SupportedCultures)
      {
        CultureInfo ci = new CultureInfo(Name);
        lstLanguages.Items.Add(new LanguageItem(ci));
        if (ci.Name == Thread.CurrentThread.CurrentUICulture.Name)
          lstLanguages.SelectedIndex = lstLanguages.Items.Count - 1;
      }
      if (lstLanguages.SelectedIndex < 0 && lstLanguages.Items.Count > 0)
        lstLanguages.SelectedIndex = 0;

      if (ShowDialog() == DialogResult.OK && lstLanguages.SelectedItem != null)
      {
        CultureInfo Chosen = ((LanguageItem)lstLanguages.SelectedItem).Culture;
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

    private void lstLanguages_DoubleClick(object sender, EventArgs e)
    {
      if (lstLanguages.SelectedItem != null)
        DialogResult = DialogResult.OK;
    }

    /// <summary>A list entry: shows the language's native name.</summary>
    private class LanguageItem
    {
      public readonly CultureInfo Culture;
      public LanguageItem(CultureInfo Culture) { this.Culture = Culture; }
      public override string ToString() { return Culture.NativeName; }
    }
  }
}
