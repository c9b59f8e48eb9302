#if true
// Multi-Language sets the condition above: true when the project does not reference MLRuntime,
// false when it does (MLRuntime then also tells the open forms through its LanguageChanged event).
#define SET_CULTURE_HERE
#endif

using System;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Windows.Forms;

namespace MultiLang
{
  /// <summary>
  /// Added by Multi-Language (smart devices): lets the user choose the language of the program's user
  /// interface from the languages of SupportedCultures and remembers the choice in a file beside the
  /// program.
  /// </summary>
  public class SelectLanguage : Form
  {
    private static string[] SupportedCultures = { } ;

    private ListBox lstLanguages = new ListBox();
    private Button btOK = new Button();

    public SelectLanguage()
    {
      Text = "Select Language";
      btOK.Text = "OK";
      btOK.Dock = DockStyle.Bottom;
      btOK.Click += new EventHandler(btOK_Click);
      lstLanguages.Dock = DockStyle.Fill;
      Controls.Add(lstLanguages);
      Controls.Add(btOK);
    }

    private static string SettingsFile
    {
      get { return Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().GetName().CodeBase), "SelectLanguage.txt"); } //MLHIDE
    }

    /// <summary>
    /// Applies the language chosen last time, then shows the dialog with that language selected. OK
    /// applies and remembers the selected language.
    /// </summary>
    public void LoadSettingsAndShow()
    {
      if (File.Exists(SettingsFile))
      {
        string Saved;
        using (StreamReader r = File.OpenText(SettingsFile))
          Saved = r.ReadToEnd().Trim();
        if (Array.IndexOf(SupportedCultures, Saved) >= 0)
          ApplyCulture(new CultureInfo(Saved));
      }
      foreach (string Name in SupportedCultures)
      {
        lstLanguages.Items.Add(Name);
        if (Name == ml.UiCulture.Name)
          lstLanguages.SelectedIndex = lstLanguages.Items.Count - 1;
      }
      if (lstLanguages.SelectedIndex < 0 && lstLanguages.Items.Count > 0)
        lstLanguages.SelectedIndex = 0;

      if (ShowDialog() == DialogResult.OK && lstLanguages.SelectedIndex >= 0)
      {
        string Chosen = (string)lstLanguages.SelectedItem;
        ApplyCulture(new CultureInfo(Chosen));
        using (StreamWriter w = File.CreateText(SettingsFile))
          w.Write(Chosen);
      }
    }

    private static void ApplyCulture(CultureInfo Culture)
    {
      ml.UiCulture = Culture;
#if !SET_CULTURE_HERE
      MLRuntime.MLRuntime.SetUiCulture(Culture);
#endif
    }

    private void btOK_Click(object sender, EventArgs e)
    {
      DialogResult = DialogResult.OK;
    }
  }
}
