namespace Panel.DictionaryBrowserLight
{
    /// <summary>The selected-text helper under the name the dictionary viewer uses.</summary>
    public class DictionaryBrowserLightLib : DalleTia.Controls.WebTranslatorHelper
    {
    }
}
