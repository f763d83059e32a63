// Stand-in for the translation engine's installed data (LVXHELPERLib): languages, language pairs,
// styles and word pairs, read from engine-data.txt beside this assembly, or from the file that the
// environment variable LVX_ENGINE_DATA names.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace LVXHELPERLib
{
	/// <summary>
	/// Parses the data file's tab-separated lines by their first field (lang, pair, style, word,
	/// ui), skipping blank and # lines, and keeps one result per path in sLoaded, so each file is
	/// read once. Word keys are stored lower-cased, and a language missing from the file gets
	/// Arial, 10 point, code page 1252.
	/// </summary>
	public class EngineLanguage
	{
		public string Name, UIName, FontName;
		public int PointSize, CodePage;
		public bool DoubleByte { get { return CodePage == 932 || CodePage == 936 || CodePage == 949 || CodePage == 950; } }
	}

	public class EngineData
	{
		public readonly List<EngineLanguage> Languages = new List<EngineLanguage>();
		public readonly List<string> Pairs = new List<string>();
		public readonly List<string> CrossPairs = new List<string>();
		public readonly Dictionary<string, List<string[]>> Styles = new Dictionary<string, List<string[]>>();
		public readonly Dictionary<string, Dictionary<string, string>> Words = new Dictionary<string, Dictionary<string, string>>();
		public readonly Dictionary<string, string> UIFormats = new Dictionary<string, string>();

		static readonly Dictionary<string, EngineData> sLoaded = new Dictionary<string, EngineData>();

		public static string DataPath
		{
			get
			{
				string path = Environment.GetEnvironmentVariable("LVX_ENGINE_DATA");
				return string.IsNullOrEmpty(path)
					? Path.Combine(Path.GetDirectoryName(new Uri(typeof(EngineData).Assembly.CodeBase).LocalPath), "engine-data.txt")
					: path;
			}
		}

		public static EngineData Current
		{
			get
			{
				string path = DataPath;
				lock (sLoaded)
				{
					EngineData data;
					if (!sLoaded.TryGetValue(path, out data))
					{
						data = new EngineData(File.ReadAllLines(path));
						sLoaded[path] = data;
					}
					return data;
				}
			}
		}

		EngineData(string[] lines)
		{
			foreach (string line in lines)
			{
				if (line.Length == 0 || line.StartsWith("#"))
				{
					continue;
				}
				string[] f = line.Split('\t');
				switch (f[0])
				{
					case "lang":
						Languages.Add(new EngineLanguage { Name = f[1], UIName = f[2], FontName = f[3], PointSize = int.Parse(f[4]), CodePage = int.Parse(f[5]) });
						break;
					case "pair":
						(f.Length > 2 && f[2] == "cross" ? CrossPairs : Pairs).Add(f[1]);
						break;
					case "style":
						StylesOf(f[1]).Add(new[] { f[2], f[3] });
						break;
					case "word":
						WordsOf(f[1])[f[2].ToLowerInvariant()] = f[3];
						break;
					case "ui":
						UIFormats[f[1]] = f[2];
						break;
				}
			}
		}

		public List<string[]> StylesOf(string pair)
		{
			List<string[]> styles;
			if (!Styles.TryGetValue(pair, out styles))
			{
				Styles[pair] = styles = new List<string[]>();
			}
			return styles;
		}

		public Dictionary<string, string> WordsOf(string pair)
		{
			Dictionary<string, string> words;
			if (!Words.TryGetValue(pair ?? "", out words))
			{
				Words[pair ?? ""] = words = new Dictionary<string, string>();
			}
			return words;
		}

		public EngineLanguage Language(string name)
		{
			return Languages.FirstOrDefault(l => l.Name == name) ?? new EngineLanguage { Name = name, UIName = name, FontName = "Arial", PointSize = 10, CodePage = 1252 };
		}

		/// <summary>"English to Japanese" gives "English" and "Japanese".</summary>
		public static string[] Split(string pair)
		{
			string[] langs = (pair ?? "").Split(new[] { " to " }, StringSplitOptions.None);
			return langs.Length == 2 ? langs : new[] { pair ?? "", pair ?? "" };
		}
	}
}
