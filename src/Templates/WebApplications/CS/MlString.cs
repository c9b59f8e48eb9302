using System;
using System.Globalization;
using System.Resources;

namespace MultiLang
{
  /// <summary>
  /// Added by Multi-Language (web applications). ml.ml_string(StringID, Text) returns the text of
  /// StringID in the current UI language: the resource "_StringID" of MultiLang.resx and its
  /// translations MultiLang.[culture].resx in this project, else Text. ml_j1_string and ml_j2_string
  /// give it escaped for a JavaScript string in single or double quotes. Multi-Language keeps the
  /// SupportedCultures and RootNamespace lines at the end of this class up to date.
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
        string Translated = mResources.GetString("_" + StringID.ToString(CultureInfo.InvariantCulture)); //MLHIDE
        if (!String.IsNullOrEmpty(Translated))
          return Translated;
      }
      catch (MissingManifestResourceException)
      {
        // MultiLang.resx is not in the project yet.
      }
      return Text;
    }

    public static string ml_j1_string(int StringID, string Text)
    {
      return JavaScriptText(ml_string(StringID, Text), "'"); //MLHIDE
    }

    public static string ml_j2_string(int StringID, string Text)
    {
      return JavaScriptText(ml_string(StringID, Text), "\""); //MLHIDE
    }

    private static string JavaScriptText(string Text, string Quote)
    {
      return Text.Replace("\\", "\\\\").Replace(Quote, "\\" + Quote).Replace("\r", "\\r").Replace("\n", "\\n"); //MLHIDE
    }

  }
}
