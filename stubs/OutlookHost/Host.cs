// Stand-in for Outlook as the add-in's host program: it loads the add-in as Outlook and VSTO do (the
// VSTO stand-in's Factory, the add-in's constructor with the host's services, its initialisation, the
// ribbon object and its XML per ribbon ID, Ribbon_Load, Startup), shows the explorer with the items of
// a folder and an inspector per opened item, refreshes a ribbon control after the add-in invalidates
// it, pumps WPF's dispatcher from its message loop as Office's loop does, and raises Shutdown on close.
// Start: OutlookHost.exe <items folder> [Outlook version, e.g. 12.0.0.6423 for Outlook 2007's toolbar].
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Windows.Threading;
using Microsoft.Office.Core;
using Microsoft.VisualStudio.Tools.Applications.Runtime;
using k19Outlook2010AddIn;
using Outlook = Microsoft.Office.Interop.Outlook;

namespace OutlookHost
{
	public static class Program
	{
		[STAThread]
		public static void Main(string[] args)
		{
			Host host = Host.Start(args.Length > 0 ? args[0] : null, args.Length > 1 ? args[1] : Host.Outlook2010);
			Application.Run(host.Explorer);
		}
	}

	public sealed class Host : IServiceProvider, IHostItemProvider, IRibbonUI
	{
		public const string Outlook2010 = "14.0.0.7015";
		public const string ExplorerRibbonId = "Microsoft.Outlook.Explorer";
		public const string InspectorRibbonId = "Microsoft.Outlook.Mail.Read";

		readonly List<RibbonView> fViews = new List<RibbonView>();
		readonly Dictionary<string, string> fRibbonXml = new Dictionary<string, string>();
		readonly List<string> fInvalid = new List<string>();
		Timer fPump;
		bool fShutDown;

		public Outlook.Application App { get; private set; }
		public ThisAddIn AddIn { get; private set; }
		public object Ribbon { get; private set; }
		public ExplorerForm Explorer { get; private set; }

		// The version's major number: 12 is Outlook 2007 (command bars in the explorer, no explorer ribbon).
		public int MajorVersion => int.Parse(App.Version.Split('.')[0]);

		public static Host Start(string folder, string version)
		{
			Host host = new Host();
			host.App = new Outlook.Application(version, "Arial", 10);
			host.fPump = new Timer { Interval = 50 };
			host.fPump.Tick += delegate { PumpDispatcher(); };
			host.fPump.Start();
			host.Explorer = new ExplorerForm(host);
			if (folder != null)
				host.LoadItems(folder);

			host.AddIn = new ThisAddIn(new Microsoft.Office.Tools.Outlook.Factory(), host);
			IEntryPoint entry = host.AddIn;
			entry.Initialize();
			entry.InitializeDataBindings();
			host.Ribbon = host.AddIn.RequestService(typeof(IRibbonExtensibility).GUID);
			if (host.Ribbon is IRibbonExtensibility extensibility)
			{
				foreach (string id in new[] { ExplorerRibbonId, InspectorRibbonId })
					host.fRibbonXml[id] = extensibility.GetCustomUI(id);
			}
			if (host.MajorVersion >= 14)
				host.Explorer.ShowRibbon(host.NewRibbonView(ExplorerRibbonId, null));
			entry.FinishInitialization();
			host.Explorer.ShowToolbar();
			return host;
		}

		// Each file: a Subject line, a class line (an OlObjectClass name such as olMail), then the body.
		void LoadItems(string folder)
		{
			foreach (string file in Directory.GetFiles(folder, "*.txt").OrderBy(f => f))
			{
				string[] lines = File.ReadAllLines(file);
				var itemClass = (Outlook.OlObjectClass)Enum.Parse(typeof(Outlook.OlObjectClass), lines[1].Trim());
				Outlook.OutlookItem item = itemClass == Outlook.OlObjectClass.olMail ? new Outlook.MailItem(App) : new Outlook.OutlookItem(App, itemClass);
				item.Subject = lines[0];
				// Word's form of the body: paragraphs end in "\r".
				item.Body = string.Join("\r", lines, 2, lines.Length - 2);
				item.Save();
			}
		}

		// The window's ribbon from the XML for the ribbon ID; null when the add-in gives none.
		internal RibbonView NewRibbonView(string ribbonId, IRibbonWindow window)
		{
			if (!fRibbonXml.TryGetValue(ribbonId, out string xml) || string.IsNullOrEmpty(xml))
				return null;
			RibbonView view = new RibbonView(Ribbon, xml, this, window);
			fViews.Add(view);
			view.Disposed += delegate { fViews.Remove(view); };
			return view;
		}

		// The add-in asks for the control's callbacks to be called again, in every window that shows it. As
		// Office does, the control is only marked; the marked controls are refreshed from the message loop,
		// once the add-in's running callback has returned.
		public void InvalidateControl(string ControlID)
		{
			if (fInvalid.Count == 0)
				Explorer.BeginInvoke(new Action(RefreshInvalid));
			if (!fInvalid.Contains(ControlID))
				fInvalid.Add(ControlID);
		}

		void RefreshInvalid()
		{
			string[] ids = fInvalid.ToArray();
			fInvalid.Clear();
			foreach (RibbonView view in fViews.ToArray())
			{
				foreach (string id in ids)
					view.Refresh(id);
			}
		}

		public object GetService(Type serviceType) => serviceType == typeof(IHostItemProvider) ? this : null;

		public object GetHostObject(Type primaryType, string primaryCookie) => App;

		// Closes the item windows and the explorer and raises the add-in's Shutdown.
		public void Shutdown()
		{
			if (fShutDown)
				return;
			fShutDown = true;
			foreach (InspectorForm form in Application.OpenForms.OfType<InspectorForm>().ToArray())
				form.Close();
			((IEntryPoint)AddIn).OnShutdown();
			App.ActiveExplorer()?.Close();
			fPump.Stop();
			if (!Explorer.IsDisposed)
				Explorer.Close();
		}

		// Runs WPF's dispatcher (DispatcherTimer and its other work) until its queue reaches Background.
		static void PumpDispatcher()
		{
			DispatcherFrame frame = new DispatcherFrame();
			Dispatcher.CurrentDispatcher.BeginInvoke(DispatcherPriority.Background,
				new DispatcherOperationCallback(f => { ((DispatcherFrame)f).Continue = false; return null; }), frame);
			Dispatcher.PushFrame(frame);
		}
	}
}
