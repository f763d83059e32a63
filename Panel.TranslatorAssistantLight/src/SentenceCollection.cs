using System.ComponentModel;

namespace Panel.TranslatorAssistantLight
{
	/// <summary>
	/// Vector of SentenceInfo objects. A BindingList containing Sentences (SentenceInfo).
	/// </summary>
	public class SentenceCollection : BindingList<SentenceInfo>
	{
		/// <summary>
		/// Add and Clear raise ListChanged, so bound controls see each sentence as it arrives.
		/// </summary>
		public SentenceCollection()
		{
		}
	}
}
