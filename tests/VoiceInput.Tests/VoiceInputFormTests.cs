/*
 * Tests open the voice input window through the engine helper's launcher, as the suite opens it.
 * Environment variables choose the available recognizers and a speech file whose lines become
 * recognized phrases. Tests wait for the Source box to show those phrases, then switch Mic off or
 * change the pair and check the records in SuiteLog. The constructor saves the old values of the
 * four variables, and Dispose restores them and deletes both temp files.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using LVXHELPERLib;
using Microsoft.Win32;
using SuitePrograms;
using Tests.Common;
using VoiceInputLib;
using Xunit;

namespace VoiceInput.Tests
{
	/// <summary>The voice input window, opened by the engine's launcher as the suite opens it.</summary>
	public class VoiceInputFormTests : IDisposable
	{
		/// <summary>
		/// This is a machine-wide key; the help test overrides its InstallFolder value and then
		/// restores it.
		/// </summary>
		const string HelpKey = @"SOFTWARE\DalleTia_Corp\KoryaV19";
		readonly string fSpeech = Path.GetTempFileName();
		readonly string fHelpLog = Path.GetTempFileName();
		readonly string[] fVariables = { "VOICEINPUT_RECOGNIZERS", "VOICEINPUT_SPEECH_FILE", "MONO_HELP_VIEWER", "HELPVIEWER_LOG" };
		/// <summary>
		/// This is kept in the same order as fVariables, because Dispose restores by index and a
		/// null value removes the variable.
		/// </summary>
		readonly string[] fOld;
		VoiceInputForm fForm;

		public VoiceInputFormTests()
		{
			fOld = fVariables.Select(Environment.GetEnvironmentVariable).ToArray();
			Environment.SetEnvironmentVariable("VOICEINPUT_SPEECH_FILE", fSpeech);
			// SuiteLog is static and shared, so it is cleared to leave each test with only its own
			// records.
			SuiteLog.Received.Clear();
		}

		public void Dispose()
		{
			if (fForm != null)
				fForm.Close();
			for (int i = 0; i < fVariables.Length; i++)
				Environment.SetEnvironmentVariable(fVariables[i], fOld[i]);
			File.Delete(fSpeech);
			File.Delete(fHelpLog);
		}

		T Find<T>(string name) where T : Control
		{
			// This finds direct children only, by name; a missing name gives null.
			return (T)fForm.Controls[name];
		}

		void Launch(string recognizers, string pair, string style, params string[] phrases)
		{
			// A semicolon-separated list of the recognizer cultures on offer.
			Environment.SetEnvironmentVariable("VOICEINPUT_RECOGNIZERS", recognizers);
			// With no phrases the file is written empty, which EmptyTextIsNotSent relies on.
			File.WriteAllLines(fSpeech, phrases);
			new XlateHelperClass().LaunchKoryaAppletEx("VoiceInputLib.VoiceInputForm", 0, "", pair, style);
			fForm = Application.OpenForms.OfType<VoiceInputForm>().Single();
		}

		[Fact]
		public void RecognisedSpeechGoesToTheTranslationAssistantWhenTheMicIsSwitchedOff()
		{
			Launch("en-US;ja-JP", "English to Japanese", "Business", "Hello world,", "this is a pen.");
			CheckBox mic = Find<CheckBox>("Mic");
			Assert.True(mic.Enabled);
			Assert.True(mic.Checked);
			// The phrases are joined with no separator added.
			Assert.True(Ui.PumpUntil(() => Find<TextBox>("Source").Text == "Hello world,this is a pen."));

			// Switching the mic off sends the collected text with the pair and style it was
			// launched with.
			mic.Checked = false;
			Assert.Equal(new[] { "K19TranslationAssistant.Application|0|Hello world,this is a pen.|English to Japanese|Business" }, SuiteLog.Received);

			// A larger window stretches the text box; the status box keeps its height above it.
			TextBox state = Find<TextBox>("State"), source = Find<TextBox>("Source");
			int stateHeight = state.Height, sourceHeight = source.Height;
			// For example, 100 extra pixels of window height all go to Source.
			fForm.Height += 100;
			Assert.Equal(stateHeight, state.Height);
			Assert.Equal(sourceHeight + 100, source.Height);
		}

		[Fact]
		public void AnotherPairPickedWhileListeningSendsTheTextWithThePairItWasSpokenIn()
		{
			Launch("en-US;ja-JP", "English to Japanese", "General", "Hello world.");
			Assert.True(Ui.PumpUntil(() => Find<TextBox>("Source").Text == "Hello world."));

			ToolStripDropDownButton pairs = Ui.Field<ToolStripDropDownButton>(fForm, "toolButtonLanguagePair");
			pairs.DropDownItems.Cast<ToolStripItem>().Single(i => (string)i.Tag == "Japanese to English").PerformClick();

			// The record keeps the pair the text was spoken in, not the one just picked.
			Assert.Equal(new[] { "K19TranslationAssistant.Application|0|Hello world.|English to Japanese|General" }, SuiteLog.Received);
		}

		[Fact]
		public void AJapaneseSourceGetsJapanesePunctuation()
		{
			Launch("en-US;ja-JP", "Japanese to English", "Technical", "こんにちは,", "世界.");
			// For a Japanese source, "こんにちは," and "世界." are joined with the comma and period
			// turned into Japanese punctuation.
			Assert.True(Ui.PumpUntil(() => Find<TextBox>("Source").Text == "こんにちは、世界。"));
		}

		[Fact]
		public void EmptyTextIsNotSent()
		{
			Launch("en-US;ja-JP", "English to Japanese", "General");
			CheckBox mic = Find<CheckBox>("Mic");
			Assert.True(mic.Checked);
			// Pending messages run first so that any recognition of the empty file has landed
			// before the mic is switched off.
			Application.DoEvents();
			mic.Checked = false;
			Assert.Empty(SuiteLog.Received);
		}

		[Fact]
		public void ASourceWithoutRecognizerDisablesTheMicAndItsMessageAsksForHelp()
		{
			RegistryKey key = Registry.LocalMachine.CreateSubKey(HelpKey);
			// The old value is kept so the finally block can put it back, or remove it if there
			// was none.
			object folder = key.GetValue("InstallFolder");
			key.SetValue("InstallFolder", @"C:\Korya");
			// This points the help viewer variable at a helper program found relative to the test
			// output folder.
			Environment.SetEnvironmentVariable("MONO_HELP_VIEWER", Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/HelpViewer/helpviewer")));
			Environment.SetEnvironmentVariable("HELPVIEWER_LOG", fHelpLog);
			string message = null;
			try
			{
				// The dialog appears during Launch, so it has to be handled inside this scope; the
				// handler records its text and clicks OK.
				using (Ui.CloseNextDialog(d => { message = d.Controls["MessageBox"].Text; ((Button)d.Controls["MessageOK"]).PerformClick(); }))
				{
					// Only ja-JP is available while the source language is English, which brings
					// up the message.
					Launch("ja-JP", "English to Japanese", "General");
				}
			}
			finally
			{
				if (folder == null)
					key.DeleteValue("InstallFolder");
				else
					key.SetValue("InstallFolder", folder);
				key.Close();
			}
			Assert.Equal("English は音声認識で使用できる言語の一覧にありません。\r\nコントロールパネルまたはPCの設定から言語を追加してください。", message);
			Assert.False(Find<CheckBox>("Mic").Enabled);
			Assert.False(Find<CheckBox>("Mic").Checked);
			// Clicking OK opens help under the overridden install folder; the logged path uses
			// forward slashes.
			Assert.True(Ui.PumpUntil(() => File.ReadAllText(fHelpLog).Contains("C:/Korya/DotNetModules/K19Interpreter.chm")));
		}
	}
}
