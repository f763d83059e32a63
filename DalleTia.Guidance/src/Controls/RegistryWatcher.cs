/*
 * Polls a registry key on a Windows Forms timer and raises RegistryChanged when its values differ
 * from the last reading. Each reading flattens the key into sorted name=value lines, so one string
 * comparison catches added, removed or changed values. Start takes a baseline reading before the
 * timer runs, and Stop only pauses the ticking.
 */
using System;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using Microsoft.Win32;

namespace DalleTia.Controls
{
	public enum RegChangeNotifyFilter
	{
		RegChangeName = 1,
		RegChangeAttribute = 2,
		RegChangeLastSet = 4,
		RegChangeSecurity = 8,
	}

	/// <summary>
	/// Raises RegistryChanged on the form's thread when the values under WatchRegistryKey change.
	/// There is no change notification here, so the key is read every half second while started.
	/// </summary>
	public class RegistryWatcher : Component
	{
		readonly Timer fTimer = new Timer { Interval = 500 };
		string fLastValues;

		public event EventHandler RegistryChanged;

		public RegChangeNotifyFilter RegChangeNotifyFilter { get; set; }

		public string WatchRegistryKey { get; set; }

		public RegistryWatcher(IContainer container)
		{
			container.Add(this);
			fTimer.Tick += delegate
			{
				string values = ReadValues();
				if (values != fLastValues)
				{
					fLastValues = values;
					RegistryChanged?.Invoke(this, EventArgs.Empty);
				}
			};
		}

		public void Start(Form form)
		{
			// Taking the baseline first keeps the first tick from reporting values that were
			// already there.
			fLastValues = ReadValues();
			fTimer.Start();
		}

		public void Stop()
		{
			fTimer.Stop();
		}

		string ReadValues()
		{
			int split = WatchRegistryKey.IndexOf('\\');
			// Only an HKEY_LOCAL_MACHINE prefix selects that hive and anything else reads the
			// current user's hive. For example, HKEY_CURRENT_USER\Software\X splits at index 17
			// and opens Software\X under the current user.
			RegistryKey root = WatchRegistryKey.StartsWith("HKEY_LOCAL_MACHINE") ? Registry.LocalMachine : Registry.CurrentUser;
			using (RegistryKey key = root.OpenSubKey(WatchRegistryKey.Substring(split + 1)))
			{
				// A key that cannot be opened reads as "", so if the key is later created or
				// removed, the change is reported like any other difference.
				return key == null ? "" : string.Join("\n", key.GetValueNames().OrderBy(n => n).Select(n => n + "=" + key.GetValue(n)));
			}
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				fTimer.Dispose();
			}
			base.Dispose(disposing);
		}
	}

	public class StyleNameWatcher : RegistryWatcher
	{
		public StyleNameWatcher(IContainer container) : base(container) { }
	}

	public class FontWatcher : RegistryWatcher
	{
		public FontWatcher(IContainer container) : base(container) { }
	}
}
