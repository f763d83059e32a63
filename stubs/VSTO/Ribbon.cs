// Stand-in for VSTO's ribbon collection types (Microsoft.Office.Tools.Ribbon): the generated Globals
// class builds a collection of the add-in's designer ribbons per explorer or inspector (this add-in's
// ribbon is XML, so the collections hold no ribbon).
using System;
using System.Collections.Generic;
using System.Reflection;

namespace Microsoft.Office.Tools.Ribbon
{
	public class RibbonFactory
	{
		internal RibbonFactory()
		{
		}
	}

	public class RibbonCollectionBase
	{
		readonly RibbonFactory fFactory;
		readonly Dictionary<object, RibbonCollectionBase> fContexts = new Dictionary<object, RibbonCollectionBase>();

		protected RibbonCollectionBase(RibbonFactory factory)
		{
			fFactory = factory;
		}

		// One collection of type T per window, made with T's constructor that takes the ribbon factory.
		protected T GetRibbonContextCollection<T>(object windowContext) where T : RibbonCollectionBase
		{
			if (!fContexts.TryGetValue(windowContext, out var collection))
			{
				collection = (T)Activator.CreateInstance(typeof(T), BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic,
					null, new object[] { fFactory }, null);
				fContexts.Add(windowContext, collection);
			}
			return (T)collection;
		}
	}
}
