// Stand-in for the dictionary lookup COM server (CSSimpleObject / ICSSimpleObject): looks a word up in the
// translation engine stand-in's word pairs and returns the entry as HTML whose links carry the names the
// dictionary viewer handles (LookupRevTerm: look the target word up; LookupOuterEWDict: open the outer
// English-Japanese dictionary). The Kenkyusha and quick dictionaries answer only where installed, from the
// English/Japanese pair that holds the word (the asked pair first); the translation dictionary from the asked pair.
using System.Collections.Generic;
using System.IO;
using DalleTia.Interfaces;
using LVXHELPERLib;

namespace Panel.DictionaryBrowserLight
{
	public enum DBLLookupResult
	{
		DBLReulst_OK = 0,
		DBLReulst_NothingWord = 1,
	}

	public enum DBLLookupDictionary
	{
		DBLDict_Kenkyusha = 0,
		DBLDict_Quick = 1,
		DBLDict_Translation = 2,
	}

	public interface ICSSimpleObject
	{
		void HelloWorld();
		void InitializeLookupHelper();
		DBLLookupResult LookupDetail(DBLLookupDictionary dict, string languagePair, string styleName, string queryText,
			out string resultLanguagePair, out string resultHtml);
	}

	public class CSSimpleObject : ICSSimpleObject
	{
		static readonly string[] sEnglishJapanese = { "English to Japanese", "Japanese to English" };

		ModuleInfo fModuleInfo;

		/// <summary>The server's liveness call: nothing to prepare here.</summary>
		public void HelloWorld()
		{
		}

		public void InitializeLookupHelper()
		{
			fModuleInfo = new ModuleInfo(new XlateHelperClass());
		}

		public DBLLookupResult LookupDetail(DBLLookupDictionary dict, string languagePair, string styleName, string queryText,
			out string resultLanguagePair, out string resultHtml)
		{
			resultLanguagePair = languagePair;
			resultHtml = "";
			List<string> pairs = new List<string>();
			if (dict == DBLLookupDictionary.DBLDict_Translation)
			{
				pairs.Add(languagePair);
			}
			else if (Installed(dict))
			{
				if (System.Array.IndexOf(sEnglishJapanese, languagePair) >= 0)
				{
					pairs.Add(languagePair);
				}
				pairs.AddRange(sEnglishJapanese);
			}

			string key = (queryText ?? "").Trim().ToLowerInvariant();
			foreach (string pair in pairs)
			{
				string target;
				if (key.Length > 0 && EngineData.Current.WordsOf(pair).TryGetValue(key, out target))
				{
					resultLanguagePair = pair;
					resultHtml = "<div><span class='classSource'><b>" + Html(queryText.Trim()) + "</b></span></div>\r\n"
						+ "<div><span class='classTarget'><a name='LookupRevTerm' href='#'>" + Html(target) + "</a></span></div>\r\n"
						+ "<div><span class='classUILang'><a name='LookupOuterEWDict' href='#'>英和・和英辞典で引く</a></span></div>\r\n";
					return DBLLookupResult.DBLReulst_OK;
				}
			}
			return DBLLookupResult.DBLReulst_NothingWord;
		}

		static string Html(string text)
		{
			return text.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;");
		}

		bool Installed(DBLLookupDictionary dict)
		{
			if (dict == DBLLookupDictionary.DBLDict_Kenkyusha)
			{
				return fModuleInfo.IsInstalledKenDic();
			}
			string path = fModuleInfo.IsInstalledQuickDic();
			return !string.IsNullOrEmpty(path) && File.Exists(path);
		}
	}
}
