// Stand-in for System.Speech's recognition engine, which Mono lacks. The installed recognizers are
// the cultures named in VOICEINPUT_RECOGNIZERS ("en-US;ja-JP"; unset: en-US; a value naming none,
// such as ";", means no recognizer). The default audio device is the text file named by
// VOICEINPUT_SPEECH_FILE (unset or missing: no device, InvalidOperationException); each non-empty
// line is one spoken phrase, raised as SpeechRecognized on the thread that called RecognizeAsync, one
// phrase per posted message (RecognizeMode.Single: the first phrase only), until the lines are used
// up or RecognizeAsyncStop or Dispose is called.
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.IO;
using System.Threading;
using System.Windows.Forms;

namespace System.Speech.Recognition
{
	public enum RecognizeMode
	{
		Single,
		Multiple
	}

	public class Grammar
	{
	}

	public class DictationGrammar : Grammar
	{
	}

	public class RecognizerInfo
	{
		internal RecognizerInfo(CultureInfo culture)
		{
			Culture = culture;
		}

		public CultureInfo Culture { get; private set; }
	}

	public class RecognitionResult
	{
		internal RecognitionResult(string text)
		{
			Text = text;
		}

		public string Text { get; private set; }
	}

	public class SpeechRecognizedEventArgs : EventArgs
	{
		internal SpeechRecognizedEventArgs(RecognitionResult result)
		{
			Result = result;
		}

		public RecognitionResult Result { get; private set; }
	}

	public class SpeechRecognitionRejectedEventArgs : EventArgs
	{
		public RecognitionResult Result { get; private set; }
	}

	public class SpeechRecognitionEngine : IDisposable
	{
		private string fSpeechFile;
		// Each RecognizeAsync starts a new run; phrases posted for an older or stopped run are dropped.
		private int fRun;
		private bool fRunning;

		public event EventHandler<SpeechRecognizedEventArgs> SpeechRecognized;
		// Raised by no phrase: the file's lines are always understood.
		public event EventHandler<SpeechRecognitionRejectedEventArgs> SpeechRecognitionRejected;

		// The culture plays no part here: the phrases are taken as written.
		public SpeechRecognitionEngine(RecognizerInfo recognizerInfo)
		{
		}

		public static ReadOnlyCollection<RecognizerInfo> InstalledRecognizers()
		{
			string names = Environment.GetEnvironmentVariable("VOICEINPUT_RECOGNIZERS") ?? "en-US";
			List<RecognizerInfo> list = new List<RecognizerInfo>();
			foreach (string name in names.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries))
			{
				list.Add(new RecognizerInfo(new CultureInfo(name.Trim())));
			}
			return list.AsReadOnly();
		}

		public void SetInputToDefaultAudioDevice()
		{
			string file = Environment.GetEnvironmentVariable("VOICEINPUT_SPEECH_FILE");
			if (string.IsNullOrEmpty(file) || !File.Exists(file))
				throw new InvalidOperationException("No audio input device is available.");
			fSpeechFile = file;
		}

		// Dictation is the only grammar here, and it takes every phrase.
		public void LoadGrammar(Grammar grammar)
		{
		}

		public void RecognizeAsync(RecognizeMode mode)
		{
			Queue<string> phrases = new Queue<string>();
			foreach (string line in File.ReadAllLines(fSpeechFile))
			{
				if (line.Length > 0 && (mode == RecognizeMode.Multiple || phrases.Count == 0))
					phrases.Enqueue(line);
			}
			SynchronizationContext context = SynchronizationContext.Current ?? new WindowsFormsSynchronizationContext();
			int run = ++fRun;
			fRunning = true;
			PostNext(context, run, phrases);
		}

		private void PostNext(SynchronizationContext context, int run, Queue<string> phrases)
		{
			if (phrases.Count == 0)
			{
				fRunning = false;
				return;
			}
			context.Post(delegate
			{
				if (!fRunning || run != fRun)
					return;
				string phrase = phrases.Dequeue();
				EventHandler<SpeechRecognizedEventArgs> handler = SpeechRecognized;
				if (handler != null)
					handler(this, new SpeechRecognizedEventArgs(new RecognitionResult(phrase)));
				PostNext(context, run, phrases);
			}, null);
		}

		public void RecognizeAsyncStop()
		{
			fRunning = false;
		}

		public void Dispose()
		{
			fRunning = false;
			SpeechRecognized = null;
			SpeechRecognitionRejected = null;
		}
	}
}
