// Stand-ins for the suite's programs outside this repository, each registered under its ProgID: they
// print what they receive and keep it in SuiteLog.Received ("ProgID|command|text|pair|style").
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using DalleTia.Interfaces;
using LVXHELPERLib;
using Microsoft.Win32;

namespace SuitePrograms
{
	public static class SuiteLog
	{
		public static readonly List<string> Received = new List<string>();

		public static void Record(string progId, int command, string text, string pair, string style)
		{
			string line = string.Join("|", progId, command, text, pair, style);
			Console.WriteLine(line);
			Received.Add(line);
		}
	}

	public abstract class SuiteProgram : IKoryaAppletInterface
	{
		public virtual void SetCommandParam(int lCommand, string strCommand, string strLanguagePair, string strStyleName)
		{
			ProgIdAttribute progId = (ProgIdAttribute)Attribute.GetCustomAttribute(GetType(), typeof(ProgIdAttribute));
			SuiteLog.Record(progId.Value, lCommand, strCommand, strLanguagePair, strStyleName);
		}
	}

	[ProgId("K19TranslationAssistant.Application")]
	public class TranslationAssistant : SuiteProgram { }

	[ProgId("K19SearchTranslator.Application")]
	public class SearchTranslator : SuiteProgram { }

	[ProgId("K19Agent.LVSpeech")]
	public class Agent : SuiteProgram { }

	[ProgId("K19TranslationStyleManager.Application")]
	public class TranslationStyleManager : SuiteProgram { }

	[ProgId("K19EWDictionaryBrowserExe.Application")]
	public class EWDictionaryBrowser : SuiteProgram { }

	/// <summary>Command 1 makes the fonts under the engine's font key larger, -1 smaller, -2 resets them.</summary>
	[ProgId("K19CommonPreferencesEditor.Application")]
	public class CommonPreferencesEditor : SuiteProgram
	{
		public override void SetCommandParam(int lCommand, string strCommand, string strLanguagePair, string strStyleName)
		{
			base.SetCommandParam(lCommand, strCommand, strLanguagePair, strStyleName);
			foreach (EngineLanguage language in EngineData.Current.Languages)
			{
				string name;
				int size;
				XlateHelperClass.AppFont(language.Name, out name, out size);
				if (lCommand == 1 || lCommand == -1 || lCommand == -2)
				{
					Registry.SetValue(XlateHelperClass.FontsKey, language.Name, name + "," + (lCommand == -2 ? language.PointSize : size + lCommand));
				}
			}
		}
	}

	[ProgId("TamaLVDictionaryViewerExe.Application")]
	public class LVDictionaryViewer
	{
		public void Command(int command, string text)
		{
			SuiteLog.Record("TamaLVDictionaryViewerExe.Application", command, text, null, null);
		}

		public int GetHwnd()
		{
			return 0;
		}
	}
}
