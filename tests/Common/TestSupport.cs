using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Tests.Common
{
	/// <summary>Points the engine stand-in at another data file while it is in use.</summary>
	public sealed class EngineDataFile : IDisposable
	{
		public const string Multi = "engine-data-multi.txt";
		readonly string fOld = Environment.GetEnvironmentVariable("LVX_ENGINE_DATA");

		public EngineDataFile(string name)
		{
			Environment.SetEnvironmentVariable("LVX_ENGINE_DATA", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, name));
		}

		public void Dispose()
		{
			Environment.SetEnvironmentVariable("LVX_ENGINE_DATA", fOld);
		}
	}

	public static class Ui
	{
		/// <summary>Closes the next modal dialog (a form other than those open now) once it shows.</summary>
		public static Timer CloseNextDialog(Action<Form> inspect = null)
		{
			Form[] before = Application.OpenForms.Cast<Form>().ToArray();
			Timer timer = new Timer { Interval = 100 };
			timer.Tick += delegate
			{
				Form dialog = Application.OpenForms.Cast<Form>().FirstOrDefault(f => !before.Contains(f) && f.Modal);
				if (dialog != null)
				{
					timer.Stop();
					inspect?.Invoke(dialog);
					dialog.Close();
				}
			};
			timer.Start();
			return timer;
		}

		/// <summary>A private field of an object, such as a form's control.</summary>
		public static T Field<T>(object owner, string name)
		{
			return (T)owner.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(owner);
		}

		/// <summary>Calls a control's protected On... method, as the control does for a user's action.</summary>
		public static void Raise(Control control, string method, EventArgs e)
		{
			typeof(Control).GetMethod(method, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(control, new object[] { e });
		}

		/// <summary>Pumps the message loop until the condition holds or the time is up.</summary>
		public static bool PumpUntil(Func<bool> condition, int milliseconds = 5000)
		{
			DateTime end = DateTime.Now.AddMilliseconds(milliseconds);
			while (!condition() && DateTime.Now < end)
			{
				Application.DoEvents();
				System.Threading.Thread.Sleep(10);
			}
			return condition();
		}
	}
}
