// Stand-in for the translation engine's COM server (LVXHELPERLib.XlateHelper): translates word by
// word from the engine data (EngineData), answers the language, style and font questions, raises the
// sentence and done events of an asynchronous translation, and launches the suite's programs.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using Microsoft.Win32;

namespace LVXHELPERLib
{
	public enum ALLOWCROSSENGINE
	{
		AlsoCrossEngineTrans = 1,
	}

	/// <summary>Both sets of names stand for the same three dictionaries.</summary>
	public enum LOOKUPMODETYPE
	{
		LOOKUP_KENKYUSHA = 0,
		LOOKUP_QUICK = 1,
		LOOKUP_TRANSLATION = 2,
		FROM_TARGET_TO_SOURCE_RECORD_SEARCH = 0,
		FROM_SOURCE_TO_TARGET_RECORD_SEARCH = 1,
		GENERAL_RECORD_SEARCH = 2,
	}

	public delegate void _IXlateHelperEvents_WriteSentenceEventHandler(
		object sharedWordEntryArray_DictID, object sharedWordEntryArray_DictWordLen,
		object srcWordsArray_Start, object srcWordsArray_Length, object srcWordsArray_PartOfSpeech, object srcWordsArray_WhichSharedWordEntry,
		object trgWordsArray_Start, object trgWordsArray_Length, object trgWordsArray_PartOfSpeech, object trgWordsArray_WhichSharedWordEntry,
		int inputTextConsumed, string outputText);

	public delegate void _IXlateHelperEvents_DoneEventHandler(int terminateNormally);

	public class XlateHelperClass
	{
		public const string FontsKey = @"HKEY_CURRENT_USER\Software\DalleTia_Corp\KoryaV14\CommonPreferences\Fonts";
		static readonly Dictionary<string, object> sApplets = new Dictionary<string, object>();

		string fPair = "";
		string fStyle = "";
		int fRun;
		bool fRunning;

		public event _IXlateHelperEvents_WriteSentenceEventHandler WriteSentence;
		public event _IXlateHelperEvents_DoneEventHandler Done;

		static EngineData Data { get { return EngineData.Current; } }

		public void SetEnginePairAndPrefs(string pair, string style)
		{
			fPair = pair ?? "";
			fStyle = style ?? "";
		}

		public int IsEngineAvailable(string pair)
		{
			return Data.Pairs.Contains(pair) || Data.CrossPairs.Contains(pair) ? 1 : 0;
		}

		public object GetAllLanguagePairs(ALLOWCROSSENGINE cross)
		{
			return (cross == ALLOWCROSSENGINE.AlsoCrossEngineTrans ? Data.Pairs.Concat(Data.CrossPairs) : Data.Pairs).ToArray();
		}

		public string GetUILanguageName(string language, UILANGUAGETYPE type, UILANGUAGESHORTCUT shortcut)
		{
			string name = Data.Language(language).UIName;
			string format;
			if (type != UILANGUAGETYPE.UILANGUAGE_LANGUAGE_ONLY
				&& Data.UIFormats.TryGetValue(type == UILANGUAGETYPE.UILANGUAGE_LANGUAGE_FROM ? "from" : "to", out format))
			{
				name = string.Format(format, name);
			}
			return shortcut == UILANGUAGESHORTCUT.UILANGUAGE_SHORTCUT_TRUE ? "&" + name : name;
		}

		public string GetUILanguagePair(string pair, UILANGUAGESHORTCUT shortcut)
		{
			string[] langs = EngineData.Split(pair);
			string format;
			string name = string.Format(Data.UIFormats.TryGetValue("pair", out format) ? format : "{0} to {1}",
				Data.Language(langs[0]).UIName, Data.Language(langs[1]).UIName);
			return shortcut == UILANGUAGESHORTCUT.UILANGUAGE_SHORTCUT_TRUE ? "&" + name : name;
		}

		public object GetPrefsNames(string pair)
		{
			return Data.StylesOf(pair).Select(s => s[0]).ToArray();
		}

		/// <summary>The UI names of the given styles, in the same order.</summary>
		public object GetUIPrefsNames2(string pair, object names)
		{
			List<string[]> styles = Data.StylesOf(pair);
			return ((Array)names).Cast<string>()
				.Select(n => (styles.FirstOrDefault(s => s[0] == n) ?? new[] { n, n })[1]).ToArray();
		}

		public void GetDefaultFontName(string pair, out string srcFont, out string dstFont)
		{
			string[] langs = EngineData.Split(pair);
			srcFont = Data.Language(langs[0]).FontName;
			dstFont = Data.Language(langs[1]).FontName;
		}

		/// <summary>Fonts set under FontsKey ("name,size" per language) win over the data's.</summary>
		public void GetAppFontInfo(string pair, out string srcName, out string trgName, out int srcSize, out int trgSize)
		{
			string[] langs = EngineData.Split(pair);
			AppFont(langs[0], out srcName, out srcSize);
			AppFont(langs[1], out trgName, out trgSize);
		}

		/// <summary>A language's font: the one set under FontsKey, else the data's.</summary>
		public static void AppFont(string language, out string name, out int size)
		{
			EngineLanguage lang = Data.Language(language);
			string[] set = ((Registry.GetValue(FontsKey, language, null) as string) ?? "").Split(',');
			name = set.Length == 2 ? set[0] : lang.FontName;
			size = set.Length == 2 ? int.Parse(set[1]) : lang.PointSize;
		}

		public void GetNeedCodePage(string pair, out int srcCodePage, out int trgCodePage)
		{
			string[] langs = EngineData.Split(pair);
			srcCodePage = Data.Language(langs[0]).CodePage;
			trgCodePage = Data.Language(langs[1]).CodePage;
		}

		public string SyncTranslate(string source)
		{
			List<int[]> spans;
			return Translate(fPair, source ?? "", out spans);
		}

		/// <summary>
		/// The longest dictionary entry of the current pair that starts at the first word in the
		/// sentence; touchWord is that entry as the sentence writes it. Returns 0 when none.
		/// </summary>
		public int LookupTouchWord(string firstWord, string lastWord, string sentence, out string touchWord)
		{
			touchWord = null;
			int start = (sentence ?? "").IndexOf(firstWord ?? "", StringComparison.OrdinalIgnoreCase);
			if (start < 0 || string.IsNullOrEmpty(firstWord))
			{
				return 0;
			}
			int length = LongestEntry(Data.WordsOf(fPair), sentence, start, Data.Language(EngineData.Split(fPair)[0]).DoubleByte);
			if (length == 0)
			{
				return 0;
			}
			touchWord = sentence.Substring(start, length);
			return 1;
		}

		/// <summary>
		/// Translates sentence by sentence, one sentence a message on the calling thread's
		/// synchronization context, then raises Done(1).
		/// </summary>
		public void StartTranslation(string source)
		{
			List<string> sentences = SplitSentences(source ?? "");
			SynchronizationContext context = SynchronizationContext.Current ?? new WindowsFormsSynchronizationContext();
			int run = ++fRun;
			int next = 0;
			fRunning = true;
			SendOrPostCallback step = null;
			step = delegate
			{
				if (run != fRun)
				{
					return;
				}
				if (next >= sentences.Count)
				{
					fRunning = false;
					Done?.Invoke(1);
					return;
				}
				RaiseSentence(sentences[next++]);
				context.Post(step, null);
			};
			context.Post(step, null);
		}

		/// <summary>Ends a running translation at once with Done(0).</summary>
		public void StopTranslate()
		{
			if (fRunning)
			{
				fRunning = false;
				fRun++;
				Done?.Invoke(0);
			}
		}

		void RaiseSentence(string sentence)
		{
			List<int[]> spans;
			string output = Translate(fPair, sentence, out spans);
			uint[] index = Enumerable.Range(0, spans.Count).Select(i => (uint)i).ToArray();
			uint[] pos = spans.Select(s => 0u).ToArray();
			WriteSentence?.Invoke(
				spans.Select(s => 1u).ToArray(), spans.Select(s => (uint)s[1]).ToArray(),
				spans.Select(s => (uint)s[0]).ToArray(), spans.Select(s => (uint)s[1]).ToArray(), pos, index,
				spans.Select(s => (uint)s[2]).ToArray(), spans.Select(s => (uint)s[3]).ToArray(), pos, index,
				sentence.Length, output);
		}

		static List<string> SplitSentences(string text)
		{
			List<string> sentences = new List<string>();
			int start = 0;
			for (int i = 0; i < text.Length; i++)
			{
				bool end = text[i] == '\n' || ".!?。！？".IndexOf(text[i]) >= 0;
				if (end)
				{
					while (i + 1 < text.Length && char.IsWhiteSpace(text[i + 1]))
					{
						i++;
					}
					sentences.Add(text.Substring(start, i + 1 - start));
					start = i + 1;
				}
			}
			if (start < text.Length)
			{
				sentences.Add(text.Substring(start));
			}
			return sentences;
		}

		/// <summary>
		/// Word by word: the longest dictionary entry at each place, unknown words kept. A
		/// double-byte target takes no spaces between words. spans: source start, source length,
		/// target start, target length of each dictionary word.
		/// </summary>
		static string Translate(string pair, string text, out List<int[]> spans)
		{
			string[] langs = EngineData.Split(pair);
			bool dbSource = Data.Language(langs[0]).DoubleByte;
			bool dbTarget = Data.Language(langs[1]).DoubleByte;
			Dictionary<string, string> words = Data.WordsOf(pair);
			StringBuilder output = new StringBuilder();
			spans = new List<int[]>();
			int pos = 0;
			while (pos < text.Length)
			{
				int length;
				string piece;
				if (char.IsWhiteSpace(text[pos]))
				{
					for (length = 1; pos + length < text.Length && char.IsWhiteSpace(text[pos + length]); length++) { }
					piece = text.Substring(pos, length);
					output.Append(dbTarget ? new string(piece.Where(c => c == '\r' || c == '\n').ToArray()) : piece);
					pos += length;
					continue;
				}
				length = LongestEntry(words, text, pos, dbSource);
				bool known = length > 0;
				if (!known)
				{
					for (length = 1; IsWordChar(text[pos]) && pos + length < text.Length && IsWordChar(text[pos + length])
						&& (!dbSource || text[pos + length] < 0x100); length++) { }
				}
				piece = known ? words[text.Substring(pos, length).ToLowerInvariant()] : text.Substring(pos, length);
				if (!dbTarget && output.Length > 0 && char.IsLetterOrDigit(output[output.Length - 1]) && char.IsLetterOrDigit(piece[0]))
				{
					output.Append(' ');
				}
				if (known)
				{
					spans.Add(new[] { pos, length, output.Length, piece.Length });
				}
				output.Append(piece);
				pos += length;
			}
			return output.ToString();
		}

		static bool IsWordChar(char c)
		{
			return char.IsLetterOrDigit(c) || c == '\'';
		}

		/// <summary>Length of the longest entry at start; a single-byte source needs it to end a word.</summary>
		static int LongestEntry(Dictionary<string, string> words, string text, int start, bool dbSource)
		{
			int longest = 0;
			foreach (string entry in words.Keys)
			{
				int end = start + entry.Length;
				if (entry.Length > longest && end <= text.Length
					&& string.Compare(text, start, entry, 0, entry.Length, StringComparison.OrdinalIgnoreCase) == 0
					&& (dbSource || end == text.Length || !IsWordChar(text[end]) || !IsWordChar(text[end - 1])))
				{
					longest = entry.Length;
				}
			}
			return longest;
		}

		public void ShowTranslationStyleManager(int hwnd, int reserved, string pair, string style)
		{
			LaunchKoryaApplet("K19TranslationStyleManager.Application", 0, style, pair);
		}

		public void EditProductPreferences()
		{
			LaunchKoryaApplet("K19CommonPreferencesEditor.Application", 0, null, null);
		}

		public void LaunchKoryaApplet(string progId, int command, string text, string pair)
		{
			LaunchKoryaAppletEx(progId, command, text, pair, null);
		}

		/// <summary>
		/// Creates the program registered under progId once (as CreateObject does), shows it again
		/// while its window is open, and hands it the command through SetCommandParam.
		/// </summary>
		public void LaunchKoryaAppletEx(string progId, int command, string text, string pair, string style)
		{
			object applet;
			if (!sApplets.TryGetValue(progId, out applet) || (applet is Form && ((Form)applet).IsDisposed))
			{
				try
				{
					applet = Microsoft.VisualBasic.Interaction.CreateObject(progId, "");
				}
				catch (Exception)
				{
					throw new COMException("Class not registered: " + progId, unchecked((int)0x80040154));
				}
				sApplets[progId] = applet;
			}
			Form form = applet as Form;
			if (form != null)
			{
				form.Show();
				form.Activate();
			}
			applet.GetType().GetMethod("SetCommandParam").Invoke(applet, new object[] { command, text, pair, style });
		}
	}

	/// <summary>The name Visual Basic and the add-in's library create the engine by.</summary>
	public class XlateHelper : XlateHelperClass
	{
	}

	/// <summary>Stand-in for the engine's VBA helper: the modeless cancel dialog of a long translation.</summary>
	public class VBAHelper
	{
		Form fDialog;

		/// <summary>0 once the dialog's Cancel button was pressed.</summary>
		public int bCancel { get; private set; } = 1;

		public void ShowCancelDialog(string caption)
		{
			HideCancelDialog();
			bCancel = 1;
			fDialog = new Form { Text = caption, Width = 240, Height = 100, FormBorderStyle = FormBorderStyle.FixedDialog, ShowInTaskbar = false };
			Button cancel = new Button { Text = "Cancel", Dock = DockStyle.Fill };
			cancel.Click += delegate { bCancel = 0; };
			fDialog.Controls.Add(cancel);
			fDialog.Show();
		}

		public void HideCancelDialog()
		{
			if (fDialog != null)
			{
				fDialog.Close();
				fDialog = null;
			}
		}

		public bool GetIsVistaEaro()
		{
			return false;
		}
	}
}
