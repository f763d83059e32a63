using System;
using System.Collections.Generic;
using System.Linq;
using LVXHELPERLib;


namespace Panel.TranslatorAssistantLight
{
	/// <summary>
	/// Encapsulate an XlateHelper that is used for the life of TAM.
	/// Only one instance of this class should be created (multiple will work,
	/// but only tested single).
	/// Encapsulates the translator engine, stores results of translation into
	/// Sentences collection.
	/// </summary>
	public partial class Translator
	{

		/// <summary>
		/// Raised on the engine's background thread after the lock is released. Handlers that touch
		/// controls must marshal to the UI thread.
		/// </summary>
		public event EventHandler<TranslationProgressEventArgs> TranslationProgressEvent;

		/// <param name="xlator">XlateHelper object already Initialized, from Dalletia 4.5</param>
		/// <param name="sentences">Result of translation is stored in here.</param>
		public Translator(XlateHelperClass xlator, SentenceCollection sentences) 
		{
			fXlator = xlator;
			fSentences = sentences;
			fCritical = new object();
		}

		public  bool Translating // true while translator is running
		{
			get { return fTranslating; }
		}

		/// <summary>
		/// Returns false if any step throws. fTranslating is then left false.
		/// </summary>
		public bool StartTranslation(String languagePair, String styleName, String srcText)
		{
			bool isStarted = false;
			try
			{
				if (fTranslating)
				{
					StopTranslation();
					// StopTranslation does not clear the flag itself, so it is cleared here before
					// the restart.
					fTranslating = false;
				}
				// Cleared before the engine starts, so no sentence from this run can be wiped.
				fSentences.Clear(); // Remove results of previous translation.
				fXlator.SetEnginePairAndPrefs(languagePair, styleName);
				fSourceText = srcText;
				// Must be reset with fSourceText, because Substring offsets in
				// fXlator_WriteSentence start from here.
				fSourceConsumed = 0;
				SetXlatorEvents();
				// Set before the engine starts, so a Done that comes before StartTranslation
				// returns clears it. An exception leaves it false.
				fTranslating = true;
				fXlator.StartTranslation(srcText);
				isStarted = true;
			}
			catch
			{
				fTranslating = false;
			}
			return isStarted;
		}

		/// <summary>
		/// Does nothing when idle. fTranslating is cleared later by fXlator_Done.
		/// </summary>
		public void StopTranslation() 
		{
			if (fTranslating)
			{
				fXlator.StopTranslate();
			}
		}

		// Translator calls this for each Sentence that has been translated (called on background worker thread!!)
		private void fXlator_WriteSentence(
			object sharedWordEntryArray_DictID,
			object sharedWordEntryArray_DictWordLen,
			object srcWordsArray_Start,
			object srcWordsArray_Length,
			object srcWordsArray_PartOfSpeech,
			object srcWordsArray_WhichSharedWordEntry,
			object trgWordsArray_Start,
			object trgWordsArray_Length,
			object trgWordsArray_PartOfSpeech,
			object trgWordsArray_WhichSharedWordEntry,
			int inputTextConsumed,
			string outputText)
		{
			// The lock keeps fSourceConsumed and fSentences consistent with fXlator_Done.
			// inputTextConsumed must not exceed the text remaining, or Substring throws.
			lock (fCritical)
			{
				// This is the real callback when results of translation come in.
				// Translator's output contains many details about the kanji parts, but TAL does
				// not care; it just wants source dictionary.

				// Turn the parameters into a SentenceInfo object and store it in our Sentences collection
				SentenceInfo si = new SentenceInfo(fSourceText.Substring(fSourceConsumed, inputTextConsumed), outputText);
				List<SharedWordEntry_X> sharedWordEntryArray = new List<SharedWordEntry_X>();
				List<Word_X> srcWordsArray = new List<Word_X>();
				List<Word_X> trgWordsArray = new List<Word_X>();

				convertOLEFormat(sharedWordEntryArray, sharedWordEntryArray_DictID, sharedWordEntryArray_DictWordLen);
				convertOLEFormat(srcWordsArray, srcWordsArray_Start, srcWordsArray_Length, srcWordsArray_PartOfSpeech, srcWordsArray_WhichSharedWordEntry);
				convertOLEFormat(trgWordsArray, trgWordsArray_Start, trgWordsArray_Length, trgWordsArray_PartOfSpeech, trgWordsArray_WhichSharedWordEntry);

				DictSourceInfoCollection dsiv = new DictSourceInfoCollection();
				mkDictSourceInfoVector(dsiv, sharedWordEntryArray, srcWordsArray, trgWordsArray);

				si.DictSourceInfos = dsiv;

				// Example: with 10 characters of text, a first sentence consuming 4 takes
				// characters 0–3 and the offset becomes 4. The next sentence starts at 4.
				fSourceConsumed += inputTextConsumed;

				// Added last, so the sentence enters the collection with its dictionary entries
				// already set. ListChanged fires on this background thread.
				fSentences.Add(si);
			} // critical section

			{
				// raise translation progress event
				EventHandler<TranslationProgressEventArgs> handler = TranslationProgressEvent;
				// The handler is copied to a local so an unsubscribe between the check and the
				// call cannot make it null.
				if (handler != null)
				{
					// Carries this sentence's length, not a running total, so listeners must add
					// the values up.
					handler(this, new TranslationProgressEventArgs(false, inputTextConsumed));
				}
			}
		}

		// Translator calls this when finished (called on background worker thread!!)
		private void fXlator_Done(int terminateNormally)
		{
			lock (fCritical)
			{
				fTranslating = false;
				RemoveXlatorEvents();
			}
			{
				EventHandler<TranslationProgressEventArgs> handler = TranslationProgressEvent;
				if (handler != null)
				{
					// Completion is reported with ConsumedInput 0.
					handler(this, new TranslationProgressEventArgs(true, 0));
				}
			}
		}

		/// <summary>
		/// Each element must be a boxed uint, or the cast throws InvalidCastException. A null
		/// array, or arrays of different lengths, add nothing.
		/// </summary>
		private void convertOLEFormat(
			List<SharedWordEntry_X> resultSharedWordEntries,
			object sharedWordEntryArray_DictID,
			object sharedWordEntryArray_DictWordLen)
		{
			// Converts the params of the above function into our simpler format.
			Array sharedWordEntryArrayDictID = (Array)sharedWordEntryArray_DictID;
			Array sharedWordEntryArrayDictWordLen = (Array)sharedWordEntryArray_DictWordLen;
			if (sharedWordEntryArrayDictID != null && sharedWordEntryArrayDictWordLen != null && sharedWordEntryArrayDictID.Length == sharedWordEntryArrayDictWordLen.Length)
			{
				for (int i = 0; i < sharedWordEntryArrayDictID.Length; ++i)
				{
					SharedWordEntry_X swe = new SharedWordEntry_X(
						(uint)sharedWordEntryArrayDictID.GetValue(i),
						(uint)sharedWordEntryArrayDictWordLen.GetValue(i));
					resultSharedWordEntries.Add(swe);
				}
			}
		}
		/// <summary>
		/// All four arrays must be non-null and equal in length; otherwise resultWords stays empty.
		/// Elements must be boxed uints.
		/// </summary>
		private void convertOLEFormat(
			List<Word_X> resultWords,
			object wordsArray_Start,
			object wordsArray_Length,
			object wordsArray_PartOfSpeech,
			object wordsArray_WhichSharedWordEntry)
		{
			// Converts the params of the above function into our simpler format.
			Array wordsArrayStart = (Array)wordsArray_Start;
			Array wordsArrayLength = (Array)wordsArray_Length;
			Array wordsArrayPartOfSpeech = (Array)wordsArray_PartOfSpeech;
			Array wordsArrayWhichSharedWordEntry = (Array)wordsArray_WhichSharedWordEntry;
			if (wordsArrayStart != null && wordsArrayLength != null && wordsArrayPartOfSpeech != null && wordsArrayWhichSharedWordEntry != null
				 && wordsArrayStart.Length == wordsArrayLength.Length
				 && wordsArrayStart.Length == wordsArrayPartOfSpeech.Length
				 && wordsArrayStart.Length == wordsArrayWhichSharedWordEntry.Length)
			{
				for (int i = 0; i < wordsArrayStart.Length; ++i)
				{
					Word_X w = new Word_X(
						(uint)wordsArrayStart.GetValue(i),
						(uint)wordsArrayLength.GetValue(i),
						(uint)wordsArrayPartOfSpeech.GetValue(i),
						(uint)wordsArrayWhichSharedWordEntry.GetValue(i));
					resultWords.Add(w);
				}
			}
		}

		/// <summary>
		/// An entry is linked to the first source word and the first target word whose
		/// fWhichSharedWordEntry equals its position. Example: entries A and B, with source words
		/// pointing at 1 then 0, give A the second word's range. A missing match leaves start and
		/// length 0.
		/// </summary>
		private void mkDictSourceInfoVector(DictSourceInfoCollection dsiv, List<SharedWordEntry_X> swe, List<Word_X> srcWords, List<Word_X> trgWords)
		{
			// This makes dictionary source info from the format encoded by the translator.
			uint i = 0;
			foreach (SharedWordEntry_X sweRef in swe)
			{
				// find the source range start, length, and POS

				uint start = 0;
				uint length = 0;
				uint POS = 0;
				foreach (Word_X wordRef in srcWords)
				{
					if (wordRef.fWhichSharedWordEntry == i)
					{
						start = wordRef.fStart;
						length = wordRef.fLength;
						POS = wordRef.fPartOfSpeech;
						break;
					}
				}

				// find the target range start, length, and POS
				uint tstart = 0;
				uint tlength = 0;
				uint tPOS = 0;
				foreach (Word_X wordRef in trgWords)
				{
					if (wordRef.fWhichSharedWordEntry == i)
					{
						tstart = wordRef.fStart;
						tlength = wordRef.fLength;
						tPOS = wordRef.fPartOfSpeech;
						break;
					}
				}

				WordRange sourceRange = new WordRange(start, length);
				WordRange targetRange = new WordRange(tstart, tlength);

				// Entries lacking either a source or a target range are dropped.
				if (!sourceRange.Empty() && !targetRange.Empty())
				{
					// we need to have both source and target, otherwise the sentence
					// gets time consuming since it is displayed with no hyperlinks
					// this situation occurs with words in the translation dictionary

					DictSourceInfo dsi = new DictSourceInfo(
						sourceRange, targetRange, sweRef.fOwningDictionary, sweRef.fDictWordLen, POS, tPOS);
					dsiv.Add(dsi);
				}
				// Incremented for skipped entries too, so i always equals the entry's position in
				// swe.
				++i;
			}
		}


		private XlateHelperClass fXlator; // Translator helper object we are encapsulating.
		private SentenceCollection fSentences; // We store results of translation here.
		/// <summary>
		/// Set by StartTranslation on the caller's thread and cleared by fXlator_Done on the engine
		/// thread.
		/// </summary>
		private bool fTranslating;
		private String fSourceText; // Text being translated.
		/// <summary>
		/// Counted in string characters, as used by Substring.
		/// </summary>
		private int fSourceConsumed; // Indicates how far into source string we have translated.
		private Object fCritical; // used for locking.
	}

	/// <summary>
	/// Class for temporary convenient access to translator results.
	/// </summary>
	class SharedWordEntry_X
	{
		public SharedWordEntry_X(uint owningDictionary, uint dictWordLen)
		{
			fOwningDictionary = owningDictionary;
			fDictWordLen = dictWordLen;
		}
		public uint fOwningDictionary;
		public uint fDictWordLen;
	};

	/// <summary>
	/// Class for temporary convenient access to translator results.
	/// </summary>
	class Word_X
	{
		/// <summary>
		/// fWhichSharedWordEntry is a position in the shared entry list built alongside.
		/// </summary>
		public Word_X(uint start, uint length, uint partOfSpeech, uint whichSharedWordEntry)
		{
			fStart = start;
			fLength = length;
			fPartOfSpeech = partOfSpeech;
			fWhichSharedWordEntry = whichSharedWordEntry;
		}
		public uint fStart;
		public uint fLength;
		public uint fPartOfSpeech;
		public uint fWhichSharedWordEntry;
	};

}
