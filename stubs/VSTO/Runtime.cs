// Stand-in for the VSTO runtime's interfaces (Microsoft.VisualStudio.Tools.Applications.Runtime): the
// attribute on the generated add-in class, the services an add-in gets from its host through the
// IServiceProvider given to its constructor (the host item provider, the data cache), and the entry
// point through which the host runs the add-in's life cycle.
using System;

namespace Microsoft.VisualStudio.Tools.Applications.Runtime
{
	[AttributeUsage(AttributeTargets.Class)]
	public sealed class StartupObjectAttribute : Attribute
	{
		public StartupObjectAttribute(int index)
		{
			Index = index;
		}

		public int Index { get; }
	}

	// Implemented by the host: gives the host's object (e.g. the Outlook Application) for the type and
	// cookie that the add-in asks for.
	public interface IHostItemProvider
	{
		object GetHostObject(Type primaryType, string primaryCookie);
	}

	// Implemented by a host that caches data in its documents; an Outlook host has none.
	public interface ICachedDataProvider
	{
		bool IsCacheInitialized { get; }
		void FillCachedData(object hostItem);
		void StartCaching(object hostItem, string memberName);
		void StopCaching(object hostItem, string memberName);
		bool IsCached(object hostItem, string memberName);
		bool NeedsFill(object hostItem, string memberName);
	}

	// Implemented by AddInBase, called by the host in this order: Initialize, InitializeDataBindings, then
	// (after asking for the ribbon with AddInBase.RequestService) FinishInitialization, which raises
	// Startup; OnShutdown at the end raises Shutdown.
	public interface IEntryPoint
	{
		void Initialize();
		void InitializeDataBindings();
		void FinishInitialization();
		void OnShutdown();
	}
}
