using System;
using System.Globalization;
using System.Resources;

namespace MultiLang
{
  /// <summary>
  /// Added by Multi-Language (smart devices). ml.ml_string(StringID, Text) returns the text of StringID
  /// in UiCulture: the resource "_StringID" of MultiLang.resx and its translations
  /// MultiLang.[culture].resx in this project, else Text. Multi-Language keeps the SupportedCultures
  /// and RootNamespace lines at the end of this class up to date.
  /// </summary>
  public class ml
  {
    /// <summary>The language of the texts; SelectLanguage sets it.</summary>
    public static CultureInfo UiCulture = CultureInfo.CurrentUICulture;

    private static ResourceManager mResources;

    public static string ml_string(int StringID, string Text)
    {
      try
      {
        if (mResources == null)
          mResources = new ResourceManager(RootNamespace + ".MultiLang", typeof(ml).Assembly); //MLHIDE
        string Translated = mResources.GetString("_" + StringID.ToString(CultureInfo.InvariantCulture), UiCulture); //MLHIDE
        if (Translated != null && Translated.Length > 0)
          return Translated;
      }
      catch (MissingManifestResourceException)
      {
        // MultiLang.resx is not in the project yet.
      }
      return Text;
    }

  }
}
