// Stand-in for TAROHELPERLib.HelperCom, the speech output COM helper: it picks the language from the
// text's script and, having no voice here, writes what it would speak to Console.Out. The last spoken
// text and language stay in LastSpokenText and LastSpokenLanguage for a test to read.
using System;

namespace TAROHELPERLib
{
	public class HelperCom
	{
		public static string LastSpokenText { get; private set; }
		public static string LastSpokenLanguage { get; private set; }

		public void LVSpeechWithSelectLanguage(string text)
		{
			string language = "English";
			foreach (char c in text)
			{
				// Kana, CJK ideographs and full-width forms are read with the Japanese voice.
				if ((c >= '\u3040' && c <= '\u30FF') || (c >= '\u4E00' && c <= '\u9FFF') || (c >= '\uFF00' && c <= '\uFFEF'))
				{
					language = "Japanese";
					break;
				}
			}
			LastSpokenText = text;
			LastSpokenLanguage = language;
			Console.Out.WriteLine("Speaking (" + language + "): " + text);
		}
	}
}
