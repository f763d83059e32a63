// Stand-in for VSTO's Outlook add-in types (Microsoft.Office.Tools.Outlook): the factory the host makes
// and passes to the add-in's constructor, the Outlook add-in base, and form regions (this add-in has
// none, so its collections are empty).
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Reflection;

namespace Microsoft.Office.Tools.Outlook
{
	public class Factory : Microsoft.Office.Tools.Factory
	{
	}

	public interface IFormRegion
	{
	}

	public class FormRegionCollectionBase : ReadOnlyCollection<IFormRegion>
	{
		protected FormRegionCollectionBase(IList<IFormRegion> list) : base(list)
		{
		}
	}

	public class OutlookAddInBase : AddInBase
	{
		readonly List<IFormRegion> fFormRegions = new List<IFormRegion>();

		protected OutlookAddInBase(Factory factory, IServiceProvider serviceProvider, string primaryCookie, string identifier)
			: base(factory, serviceProvider, primaryCookie, identifier)
		{
		}

		public IList<IFormRegion> GetFormRegions() => fFormRegions.AsReadOnly();

		// The form regions of an explorer or inspector, in a collection of the given type (made with
		// its constructor that takes the list).
		public FormRegionCollectionBase GetFormRegions(object windowContext, Type formRegionCollectionType)
		{
			return (FormRegionCollectionBase)Activator.CreateInstance(formRegionCollectionType,
				BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic, null, new object[] { GetFormRegions() }, null);
		}
	}
}
