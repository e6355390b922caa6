/*
 * Adds an attached DocumentText property. When it is set on a WebBrowser, the HTML is rewritten
 * and then loaded with NavigateToString. The rewrite strips target attributes inside anchors,
 * removes script elements and on-prefixed event attributes, and makes the body block the context
 * menu. Non-WebBrowser targets and null, non-string or whitespace values are ignored, leaving the
 * current page loaded.
 */
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Controls;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Components
{
  public sealed class WebBrowserSupport
  {
    /// <summary>
    /// Defaults to an empty string; DocumentTextPropertyChanged runs whenever the value changes.
    /// </summary>
    public static readonly DependencyProperty DocumentTextProperty = DependencyProperty.RegisterAttached ("DocumentText", typeof (string), typeof (WebBrowserSupport), new UIPropertyMetadata (string.Empty, new PropertyChangedCallback (DocumentTextPropertyChanged)));
    
    public static string GetDocumentText (DependencyObject obj)
    {
      return (string) obj.GetValue (WebBrowserSupport.DocumentTextProperty);
    }

    public static void SetDocumentText (DependencyObject obj, string value)
    {
      obj.SetValue (WebBrowserSupport.DocumentTextProperty, value);
    }

    public static void DocumentTextPropertyChanged (DependencyObject o, DependencyPropertyChangedEventArgs e)
    {
      if (!(o is WebBrowser browser))
        return;
      if (!(e.NewValue is string newValue) || string.IsNullOrWhiteSpace(newValue))
        return;

      // For example, <a href="x" target="_blank">Go</a> becomes <a href="x">Go</a>; double-quoted,
      // single-quoted and bare values are all matched.
      newValue = Regex.Replace(newValue, "(?i)<a([^>]+)>(.+?)</a>",
        x => Regex.Replace(x.ToString(), "\\s*(?i)target\\s*=\\s*(\"([^\"]*\")|'[^']*'|([^'\">\\s]+))", ""));

      newValue = Regex.Replace(newValue, "<script\\b[^>]*/>|<script\\b[^>]*>.*?</script>",
        string.Empty,
        RegexOptions.IgnoreCase | RegexOptions.Singleline);

      // The lookbehind requires a space, slash or quote inside a tag before the name, so <div
      // onclick="f()"> becomes <div > while text outside tags is left alone.
      newValue = Regex.Replace(newValue, "(?<=<[^>]*[\\s/\"'])on\\w+\\s*=\\s*(\"[^\"]*\"|'[^']*'|[^\\s>]+)",
        string.Empty,
        RegexOptions.IgnoreCase | RegexOptions.Singleline);

      // Turns <body class="a"> into <body oncontextmenu="return false;" class="a">, applied to
      // every case-insensitive "<body" occurrence.
      newValue = Regex.Replace(newValue, "<body", "<body oncontextmenu=\"return false;\"",
        RegexOptions.IgnoreCase | RegexOptions.Singleline);

      browser.NavigateToString(newValue);
    }
  }
}
