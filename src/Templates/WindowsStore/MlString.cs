using System;
using System.Collections.ObjectModel;
using System.Globalization;
using Windows.ApplicationModel.Resources;

namespace MultiLang
{
  /// <summary>
  /// Added by Multi-Language (Windows Store apps). GetString(ResourceName) returns a text of the app's
  /// Strings\[language]\Resources.resw in the current language; ml_string(StringID, Text) the resource
  /// "_StringID", else Text. Multi-Language keeps the SupportedCultures, RootNamespace and
  /// SupportedCultureObjects lines at the end of this class up to date.
  /// </summary>
  public class ml
  {
    private static ResourceLoader mLoader;

    public static string GetString(string ResourceName)
    {
      if (mLoader == null)
        mLoader = ResourceLoader.GetForViewIndependentUse();
      return mLoader.GetString(ResourceName);
    }

    public static string ml_string(int StringID, string Text)
    {
      string Translated = GetString("_" + StringID.ToString(CultureInfo.InvariantCulture)); //MLHIDE
      return String.IsNullOrEmpty(Translated) ? Text : Translated;
    }

  }
}
