using LVXHELPERLib;

namespace Panel.TranslatorAssistantLight
{
	public partial class Translator
	{
		/// <summary>
		/// Attaches the sentence and done handlers to the engine for one run; fXlator_Done removes
		/// them again.
		/// </summary>
		private void SetXlatorEvents()
		{
			fXlator.WriteSentence += new _IXlateHelperEvents_WriteSentenceEventHandler(fXlator_WriteSentence);
			fXlator.Done += new _IXlateHelperEvents_DoneEventHandler(fXlator_Done);
		}

		private void RemoveXlatorEvents()
		{
			fXlator.WriteSentence -= new _IXlateHelperEvents_WriteSentenceEventHandler(fXlator_WriteSentence);
			fXlator.Done -= new _IXlateHelperEvents_DoneEventHandler(fXlator_Done);
		}
	}
}
