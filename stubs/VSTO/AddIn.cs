// Stand-in for VSTO's add-in base and factory (Microsoft.Office.Tools): AddInBase runs the life cycle
// that the host drives through IEntryPoint, hands the ribbon to the host through RequestService, gets
// host objects and the data cache from the host's services, and raises Startup and Shutdown.
using System;
using System.ComponentModel;
using Microsoft.Office.Core;
using Microsoft.VisualStudio.Tools.Applications.Runtime;

namespace Microsoft.Office.Tools
{
	public class AddInBase : ISupportInitialize, IEntryPoint
	{
		readonly IServiceProvider fServiceProvider;

		protected AddInBase(Factory factory, IServiceProvider serviceProvider, string primaryCookie, string identifier)
		{
			fServiceProvider = serviceProvider;
		}

		public event EventHandler Startup;
		public event EventHandler Shutdown;

		protected ICachedDataProvider DataHost => fServiceProvider?.GetService(typeof(ICachedDataProvider)) as ICachedDataProvider;

		protected T GetHostItem<T>(Type primaryType, string primaryCookie)
		{
			var provider = (IHostItemProvider)fServiceProvider.GetService(typeof(IHostItemProvider));
			return (T)provider.GetHostObject(primaryType, primaryCookie);
		}

		// What the host asks for with the interface's GUID; the ribbon: typeof(IRibbonExtensibility).GUID.
		public object RequestService(Guid serviceGuid)
		{
			if (serviceGuid == typeof(IRibbonExtensibility).GUID)
				return CreateRibbonExtensibilityObject();
			return null;
		}

		protected virtual IRibbonExtensibility CreateRibbonExtensibilityObject() => null;

		protected virtual void Initialize()
		{
		}

		protected virtual void InitializeDataBindings()
		{
		}

		protected virtual void FinishInitialization()
		{
		}

		protected virtual void OnStartup() => Startup?.Invoke(this, EventArgs.Empty);

		protected virtual void OnShutdown() => Shutdown?.Invoke(this, EventArgs.Empty);

		// Marks a batch of initialisation; nothing here waits for its end.
		public void BeginInit()
		{
		}

		public void EndInit()
		{
		}

		void IEntryPoint.Initialize() => Initialize();
		void IEntryPoint.InitializeDataBindings() => InitializeDataBindings();
		void IEntryPoint.FinishInitialization() => FinishInitialization();
		void IEntryPoint.OnShutdown() => OnShutdown();
	}

	public class Factory
	{
		public CustomTaskPaneCollection CreateCustomTaskPaneCollection(IServiceProvider serviceProvider, IHostItemProvider hostItemProvider, string primaryCookie, string identifier, object containerComponent)
		{
			return new CustomTaskPaneCollection();
		}

		public Ribbon.RibbonFactory GetRibbonFactory() => new Ribbon.RibbonFactory();
	}

	// The add-in's task panes; this add-in adds none.
	public class CustomTaskPaneCollection : ISupportInitialize, IDisposable
	{
		public void BeginInit()
		{
		}

		public void EndInit()
		{
		}

		public void Dispose()
		{
		}
	}
}
