// Example: opens the voice input window (a library form that no file starts) as the suite opens its
// programs, through the engine's launcher with a command; pair and style come from the command line.
using System;
using System.Linq;
using System.Windows.Forms;
using LVXHELPERLib;
using VoiceInputLib;

namespace VoiceInputExample
{
	static class Program
	{
		[STAThread]
		static void Main(string[] args)
		{
			string pair = args.Length > 0 ? args[0] : "English to Japanese";
			string style = args.Length > 1 ? args[1] : "General";
			new XlateHelperClass().LaunchKoryaAppletEx("VoiceInputLib.VoiceInputForm", 0, "", pair, style);
			Application.Run(Application.OpenForms.OfType<VoiceInputForm>().Single());
		}
	}
}
