using System.ComponentModel;
using LVXHELPERLib;

namespace Panel.DictionaryBrowserLight
{
    /// <summary>
    /// One lookup in the viewer's history: what was asked (dictionary, pair, style, query) and the
    /// result page shown for it.
    /// </summary>
    public class LookupData
    {
        public LookupData(LOOKUPMODETYPE lookupType, string languagePair, string styleName, string queryText, string resultHtml)
        {
            LookupType = lookupType;
            LanguagePair = languagePair;
            StyleName = styleName;
            QueryText = queryText;
            ResultHtml = resultHtml;
        }

        public LOOKUPMODETYPE LookupType { get; private set; }
        public string LanguagePair { get; private set; }
        public string StyleName { get; private set; }
        public string QueryText { get; private set; }
        public string ResultHtml { get; private set; }
    }

    /// <summary>The lookup history, bound to the form's binding source.</summary>
    public class LookupDatas : BindingList<LookupData>
    {
    }
}
