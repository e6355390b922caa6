// Stand-in for WPF's System.Windows.Markup.XmlLanguage (PresentationCore; Mono has no WPF): the
// language tag that 111's Server would give WPF's elements; nothing reads it here.
namespace System.Windows.Markup
{
    public sealed class XmlLanguage
    {
        private XmlLanguage(string ietfLanguageTag) { IetfLanguageTag = ietfLanguageTag; }

        public string IetfLanguageTag { get; }

        public static XmlLanguage GetLanguage(string ietfLanguageTag) => new XmlLanguage(ietfLanguageTag);
    }
}
