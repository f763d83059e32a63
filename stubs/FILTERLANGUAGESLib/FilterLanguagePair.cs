// Stand-in for the engine's language filter (FILTERLANGUAGESLib): the installed language pairs and
// languages, answered from the translation engine stand-in's data.
using System.Linq;
using LVXHELPERLib;

namespace FILTERLANGUAGESLib
{
	public class FilterLanguagePairClass
	{
		public object GetFilteringLanguagePairs()
		{
			return EngineData.Current.Pairs.ToArray();
		}

		/// <summary>The languages of the installed pairs, in the order the pairs name them.</summary>
		public object GetFilteringLanguages()
		{
			return EngineData.Current.Pairs.SelectMany(EngineData.Split).Distinct().ToArray();
		}

		public int IsExJFullSpec()
		{
			return 1;
		}
	}

	public class FilterLanguagePair : FilterLanguagePairClass
	{
	}
}
