using System;
using System.ComponentModel;
namespace Panel.TranslatorAssistantLight
{
	/// <summary>
	/// Information about a sentence that was just translated.
	/// </summary>
	public class SentenceInfo : INotifyPropertyChanged
	{
		/// <summary>
		/// Fields are set directly, so construction raises no PropertyChanged. Every sentence
		/// starts with its own empty entry list.
		/// </summary>
		public SentenceInfo(String source, String target)
		{
			fSourceSentence = source;
			fTargetSentence = target;
			fDictSourceInfos = new BindingList<DictSourceInfo>();
		}

		#region Properties
		public String SourceSentence // Source sentence as seen by user when Translating from a file or clipboard.
		{
			get { return fSourceSentence; }
			// Setters raise the event on every assignment, even when the value is unchanged.
			set { fSourceSentence = value; NotifyPropertyChanged("SourceSentence"); }
		}
		public String TargetSentence // Target sentence as seen by user.
		{
			get { return fTargetSentence; }
			set { fTargetSentence = value; NotifyPropertyChanged("TargetSentence"); }
		}
		/// <summary>
		/// Replacing the list raises PropertyChanged. Adding to the existing list raises only the
		/// BindingList's own ListChanged.
		/// </summary>
		public BindingList<DictSourceInfo> DictSourceInfos // Source origin and a few other things for this sentence.
		{
			get { return fDictSourceInfos; }
			set { fDictSourceInfos = value; NotifyPropertyChanged("DictSourceInfos"); }
		}
		#endregion Properties

		#region Notify Properties changed, private members
		public event PropertyChangedEventHandler PropertyChanged;
		private void NotifyPropertyChanged(String info)
		{
			if (PropertyChanged != null)
			{
				PropertyChanged(this, new PropertyChangedEventArgs(info));
			}
		}
		private String fSourceSentence;
		private String fTargetSentence;
		private BindingList<DictSourceInfo> fDictSourceInfos;
		#endregion Notify Properties changed
	}
}
