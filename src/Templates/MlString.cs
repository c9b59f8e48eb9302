using System;
using System.Globalization;
using System.Resources;
using System.Threading;

namespace MultiLang
{
  /// <summary>
  /// Added by Multi-Language. ml.ml_string(StringID, Text) returns the text of StringID in the current
  /// UI language: the resource "_StringID" of MultiLang.resx and its translations
  /// MultiLang.[culture].resx in this project, else Text. Multi-Language keeps the SupportedCultures
  /// and RootNamespace lines at the end of this class up to date.
  /// </summary>
  public class ml
  {
    private static ResourceManager mResources;

    public static string ml_string(int StringID, string Text)
    {
      try
      {
        if (mResources == null)
          mResources = new ResourceManager(RootNamespace + ".MultiLang", typeof(ml).Assembly); //MLHIDE
        string Translated = mResources.GetString("_" + StringID.ToString(CultureInfo.InvariantCulture), Thread.CurrentThread.CurrentUICulture); //MLHIDE
        if (!String.IsNullOrEmpty(Translated))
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
