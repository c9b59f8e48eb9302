using System;
using System.Globalization;
using System.Web;

namespace MultiLang
{
  /// <summary>
  /// Added by Multi-Language (web sites, App_Code). ml.ml_string(StringID, Text) returns the text of
  /// StringID in the current UI language: the resource "_StringID" of App_GlobalResources\MultiLang.resx
  /// and its translations MultiLang.[culture].resx, else Text. ml_j1_string and ml_j2_string give it
  /// escaped for a JavaScript string in single or double quotes. Multi-Language keeps the
  /// SupportedCultures line at the end of this class up to date.
  /// </summary>
  public class ml
  {
    public static string ml_string(int StringID, string Text)
    {
      string Translated = HttpContext.GetGlobalResourceObject("MultiLang", "_" + StringID.ToString(CultureInfo.InvariantCulture)) as string; //MLHIDE
      return String.IsNullOrEmpty(Translated) ? Text : Translated;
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
