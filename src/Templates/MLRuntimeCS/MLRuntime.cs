using System.Globalization;
using System.Threading;

namespace MLRuntime
{
  /// <summary>
  /// Switches the user-interface language of the running program. Forms that show ml_string texts
  /// attach their ml_UpdateControls to LanguageChanged and refill their texts when it is raised.
  /// </summary>
  public class MLRuntime
  {
    public delegate void LanguageChangedDelegate();

    public static event LanguageChangedDelegate LanguageChanged;

    /// <summary>
    /// Makes Culture the UI culture of the calling thread and of threads started later, then raises
    /// LanguageChanged.
    /// </summary>
    public static void SetUiCulture(CultureInfo Culture)
    {
      Thread.CurrentThread.CurrentUICulture = Culture;
      CultureInfo.DefaultThreadCurrentUICulture = Culture;
      LanguageChangedDelegate Handlers = LanguageChanged;
      if (Handlers != null)
        Handlers();
    }
  }
}
