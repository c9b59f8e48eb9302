#if false
// Multi-Language sets the condition above: true when the project references MLRuntime (the texts
// shown through {m:Lang} follow its LanguageChanged event), false when it does not.
#define FOLLOW_LANGUAGE_CHANGES
#endif

using System;
using System.Collections.Generic;
using System.Resources;
using System.Windows;
using System.Windows.Markup;

namespace MultiLanguageMarkup
{
  /// <summary>
  /// Added by Multi-Language: the markup extension {m:Lang ResourceName} gives the text of
  /// ResourceName in the current UI language from the project's named resources
  /// (Properties\MultiLang.resx). Multi-Language keeps the RootNamespace line at the end of this class
  /// up to date.
  /// </summary>
  [MarkupExtensionReturnType(typeof(string))]
  public class LangExtension : MarkupExtension
  {
    private static ResourceManager mResources;

    public string ResourceName { get; set; }

    public LangExtension() { }

    public LangExtension(string ResourceName)
    {
      this.ResourceName = ResourceName;
    }

    private static string Text(string ResourceName)
    {
      if (mResources == null)
        mResources = new ResourceManager(RootNamespace + ".Properties.MultiLang", typeof(LangExtension).Assembly); //MLHIDE
      try
      {
        return mResources.GetString(ResourceName) ?? ResourceName;
      }
      catch (MissingManifestResourceException)
      {
        return ResourceName;
      }
    }

    public override object ProvideValue(IServiceProvider serviceProvider)
    {
#if FOLLOW_LANGUAGE_CHANGES
      IProvideValueTarget Target = serviceProvider.GetService(typeof(IProvideValueTarget)) as IProvideValueTarget;
      if (Target != null && Target.TargetObject is DependencyObject && Target.TargetProperty is DependencyProperty)
        Targets.Add(Tuple.Create(new WeakReference(Target.TargetObject), (DependencyProperty)Target.TargetProperty, ResourceName));
#endif
      return Text(ResourceName);
    }

#if FOLLOW_LANGUAGE_CHANGES
    private static readonly List<Tuple<WeakReference, DependencyProperty, string>> Targets = new List<Tuple<WeakReference, DependencyProperty, string>>();

    static LangExtension()
    {
      MLRuntime.MLRuntime.LanguageChanged += new MLRuntime.MLRuntime.LanguageChangedDelegate(LanguageChanged);
    }

    /// <summary>Sets every property that a {m:Lang} gave a text again, in the new language.</summary>
    private static void LanguageChanged()
    {
      Targets.RemoveAll(t => !t.Item1.IsAlive);
      foreach (var t in Targets)
      {
        DependencyObject Obj = t.Item1.Target as DependencyObject;
        if (Obj != null)
          Obj.SetValue(t.Item2, Text(t.Item3));
      }
    }
#endif
  }
}
