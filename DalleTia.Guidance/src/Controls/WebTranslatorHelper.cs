using mshtml;

namespace DalleTia.Controls
{
	public class WebTranslatorHelper
	{
		/// <summary>The text selected in the document, or "" when nothing is.</summary>
		public string GetSelectedText(HTMLDocument document)
		{
			IHTMLSelectionObject selection = document.selection;
			return selection.type == "Text" ? ((IHTMLTxtRange)selection.createRange()).text : "";
		}
	}
}
