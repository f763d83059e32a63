/*
 * Exercises the add-in's common library end to end: engine choices kept in the registry, engine
 * pair, language and style lists read from the engine data, the cancel dialog around a synchronous
 * translation, the launchers of the suite's programs, speech, help, and the touch windows that
 * follow the mouse pointer. Each test gets a fresh CommonLibrary and its own random registry
 * subkey. Dispose deletes that subkey and closes every form still open, so the next test starts
 * with none. Anything that needs engines or styles first goes through Initialized, which loads the
 * status, then the engines, then the styles, in that order.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using AddinCommonLibrary;
using Microsoft.Win32;
using SuitePrograms;
using Tests.Common;
using Xunit;

namespace CommonLibrary.Tests
{
	public class CommonLibraryTests : IDisposable
	{
		/// <summary>
		/// Dispose removes the test's subkey below this HKEY_CURRENT_USER key, so this must be the
		/// key under which LoadEngineStatus and SaveEngineStatus keep a subkey's values.
		/// </summary>
		const string kStatusKey = @"Software\DalleTia_Corp\KoryaV19\Addin2007";
		/// <summary>
		/// A new random name per test instance (xUnit makes one instance per test), so status saved
		/// by one test never reaches another.
		/// </summary>
		readonly string fSubkey = "Test" + Guid.NewGuid().ToString("N");
		readonly AddinCommonLibrary.CommonLibrary fLib = new AddinCommonLibrary.CommonLibrary();

		public void Dispose()
		{
			// False for throwOnMissingSubKey, because tests that never save leave no subkey to
			// delete.
			Registry.CurrentUser.DeleteSubKeyTree(kStatusKey + "\\" + fSubkey, false);
			// ToArray copies the list first, because closing a form removes it from
			// Application.OpenForms while the list is being walked.
			foreach (Form form in Application.OpenForms.Cast<Form>().ToArray())
			{
				form.Close();
			}
		}

		/// <summary>
		/// Returns fLib after the steps the library needs, in order: status from this test's
		/// subkey, then the engines, then the styles. Each step is asserted to succeed.
		/// </summary>
		AddinCommonLibrary.CommonLibrary Initialized()
		{
			fLib.LoadEngineStatus(fSubkey);
			Assert.True(fLib.InitializeEngines(false));
			Assert.True(fLib.InitializeStyles());
			return fLib;
		}

		/// <summary>
		/// Every descendant control, depth first with each parent before its children, so searches
		/// also reach text inside nested panels.
		/// </summary>
		static IEnumerable<Control> Controls(Control parent)
		{
			return parent.Controls.Cast<Control>().SelectMany(c => new[] { c }.Concat(Controls(c)));
		}

		/// <summary>
		/// The first visible open form with a control at any depth whose text contains the given
		/// text, or null if there is none. It finds windows opened by the launched programs, whose
		/// form types the test does not use.
		/// </summary>
		static Form FormShowing(string text)
		{
			return Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Visible && Controls(f).Any(c => c.Text.Contains(text)));
		}

		// The engine choices are read back from the registry, with defaults before any save.
		[Fact]
		public void EngineStatusHasDefaultsAndIsKeptInTheRegistry()
		{
			// Nothing is saved under the fresh subkey yet, so the defaults come back, with an
			// empty style.
			fLib.LoadEngineStatus(fSubkey);
			Assert.Equal(new[] { "English to Japanese", "English", "Japanese", "" },
				new[] { fLib.CurrentEnginePair, fLib.CurrentEngineSource, fLib.CurrentEngineTarget, fLib.CurrentEngineStyle });

			fLib.CurrentEnginePair = "Japanese to English";
			fLib.CurrentEngineSource = "Japanese";
			fLib.CurrentEngineTarget = "English";
			fLib.CurrentEngineStyle = "Technical";
			fLib.SaveEngineStatus(fSubkey);

			// A second instance shows that the values come from the registry and not from fLib's
			// memory.
			AddinCommonLibrary.CommonLibrary next = new AddinCommonLibrary.CommonLibrary();
			next.LoadEngineStatus(fSubkey);
			Assert.Equal(new[] { "Japanese to English", "Japanese", "English", "Technical" },
				new[] { next.CurrentEnginePair, next.CurrentEngineSource, next.CurrentEngineTarget, next.CurrentEngineStyle });
		}

		// Two pairs give the pairs, languages and styles with their UI names; a pair change resets the style.
		[Fact]
		public void TwoPairsListPairsLanguagesAndStyles()
		{
			// The default engine data holds two pairs, and index 1 is Japanese to English.
			Initialized();
			Assert.Equal(2, fLib.EnginePairCount);
			Assert.Equal("日本語 → English", fLib.GetEnginePairName(1));
			Assert.Equal("日本語", fLib.GetEngineSourceName(1));
			Assert.Equal("General", fLib.CurrentEngineStyle);
			Assert.True(fLib.EngineAvailable);

			// Changing the pair clears the style to empty until InitializeStyles selects General
			// again.
			fLib.SetEnginePairIndex(1);
			Assert.Equal(new[] { "Japanese to English", "Japanese", "English", "" },
				new[] { fLib.CurrentEnginePair, fLib.CurrentEngineSource, fLib.CurrentEngineTarget, fLib.CurrentEngineStyle });
			fLib.InitializeStyles();
			Assert.Equal("General", fLib.CurrentEngineStyle);
			Assert.Equal("技術", fLib.GetEngineStyleName(1));
			fLib.SetEngineStyleIndex(1);
			Assert.Equal("Technical", fLib.CurrentEngineStyle);
			Assert.Equal(1, fLib.SelectedEngineStyle);

			// The Outlook setter, unlike SetEnginePairIndex, keeps the chosen style, Technical.
			fLib.SetEnginePairIndexOutlook(0);
			Assert.Equal("English to Japanese", fLib.CurrentEnginePair);
			Assert.Equal("Technical", fLib.CurrentEngineStyle);
		}

		// More pairs list every language; an unavailable pair moves to the first available one.
		[Fact]
		public void MorePairsMoveToAnAvailablePair()
		{
			// Switches to the five-pair data and restores the previous setting on dispose.
			using (new EngineDataFile(EngineDataFile.Multi))
			{
				fLib.LoadEngineStatus(fSubkey);
				// An unavailable pair is set before InitializeEngines, which moves it to the first
				// available pair, English to Japanese.
				fLib.CurrentEnginePair = "Korean to English";
				Assert.True(fLib.InitializeEngines(false));
				Assert.Equal(new[] { "English to Japanese", "English", "Japanese" },
					new[] { fLib.CurrentEnginePair, fLib.CurrentEngineSource, fLib.CurrentEngineTarget });
				Assert.Equal(5, fLib.EnginePairCount);
				Assert.Equal(4, fLib.EngineSourceCount);
				Assert.Equal("韓国語", fLib.GetEngineSourceName(2));
				Assert.Equal("中国語(簡体字) → 日本語", fLib.GetEnginePairName(4));

				// Source index 2 is Korean; with the current target the pair becomes Korean to
				// Japanese. Target 0 then gives Korean to English, which the data marks
				// unavailable and which has no styles.
				fLib.SetEngineSourceIndex(2);
				Assert.Equal("Korean to Japanese", fLib.CurrentEnginePair);
				Assert.Equal(2, fLib.SelectedEngineSource);
				fLib.SetEngineTargetIndex(0);
				Assert.Equal("Korean to English", fLib.CurrentEnginePair);
				Assert.False(fLib.EngineAvailable);
				Assert.True(fLib.InitializeStyles());
				Assert.Equal(0, fLib.EngineStyleCount);
			}
		}

		// A synchronous translation runs under the cancel dialog; its Cancel button makes IsCancel true.
		[Fact]
		public void SyncTranslateWithTheCancelDialog()
		{
			Initialized();
			// The dialog is titled with the pair's display name, and SyncTranslate runs while it
			// is open.
			Assert.True(fLib.ShowCancelDialog());
			Form dialog = Application.OpenForms.Cast<Form>().Single(f => f.Text == "English → 日本語");
			Assert.Equal("こんにちは世界。", fLib.SyncTranslate("Hello world."));
			Assert.False(fLib.IsCancel());

			// Clicking its only button sets the cancel flag, yet IsTranslationOK stays true, and
			// HideCancelDialog disposes the form.
			dialog.Controls.OfType<Button>().Single().PerformClick();
			Assert.True(fLib.IsCancel());
			Assert.True(fLib.IsTranslationOK());
			Assert.True(fLib.HideCancelDialog());
			Assert.True(dialog.IsDisposed);
		}

		// The launchers hand the text to their programs, vertical tabs as carriage returns except for search.
		[Fact]
		public void LaunchersReachTheirPrograms()
		{
			Initialized();
			// SuiteLog records each launch as ProgID, a number, text, pair and style joined by
			// bars. It is cleared so that only these four launches remain.
			SuiteLog.Received.Clear();
			Assert.True(fLib.LaunchTranslationAssistant("one\u000Btwo"));
			Assert.True(fLib.LaunchSearchTranslation("one\u000Btwo"));
			// The style manager gets the current style in the text field and an empty style; the
			// preferences editor gets neither text nor pair.
			Assert.True(fLib.LaunchStyleManager(null));
			Assert.True(fLib.LaunchFontPrefsEditor());
			Assert.Equal(new[] {
				"K19TranslationAssistant.Application|0|one\rtwo|English to Japanese|General",
				"K19SearchTranslator.Application|0|one\u000Btwo|English to Japanese|General",
				"K19TranslationStyleManager.Application|0|General|English to Japanese|",
				"K19CommonPreferencesEditor.Application|0|||" }, SuiteLog.Received);

			// The viewer's window shows later, so the test pumps messages for it; the dictionary's
			// window is already there when the launch returns.
			Assert.True(fLib.LaunchTranslationViewer("Hello\u000Bworld."));
			Assert.True(Ui.PumpUntil(() => FormShowing("こんにちは") != null));
			Assert.True(fLib.LaunchDictionaryViewer("machine"));
			Assert.NotNull(FormShowing("machine"));
		}

		// Speech reads non-empty text only.
		[Fact]
		public void SpeechSpeaksNonEmptyTextOnly()
		{
			// Empty and null text both return true but speak nothing, so LastSpokenText still
			// holds "Hello.".
			Assert.True(fLib.LaunchAddinSpeech("Hello."));
			Assert.Equal("Hello.", TAROHELPERLib.HelperCom.LastSpokenText);
			Assert.True(fLib.LaunchAddinSpeech(""));
			Assert.True(fLib.LaunchAddinSpeech(null));
			Assert.Equal("Hello.", TAROHELPERLib.HelperCom.LastSpokenText);
		}

		// Help opens the file under the install folder at the topic.
		[Fact]
		public void HelpAsksTheViewerForTheFileAndTopic()
		{
			// The help viewer writes the path it was asked to open into the file named by
			// HELPVIEWER_LOG.
			string log = Path.GetTempFileName();
			Environment.SetEnvironmentVariable("HELPVIEWER_LOG", log);
			try
			{
				// The path joins this folder, AddinFiles and the help file with slashes, then "::"
				// and the topic with a leading slash:
				// /opt/k19/AddinFiles/Help/Outlook.chm::/html/translate.htm.
				Registry.SetValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\DalleTia_Corp\KoryaV19", "InstallFolder", "/opt/k19");
				Assert.True(fLib.LaunchHtmlHelp("\\Help\\Outlook.chm", "html/translate.htm"));
				// The log is written later, so the test pumps until it has content.
				Assert.True(Ui.PumpUntil(() => File.ReadAllText(log).Length > 0));
				Assert.Equal("/opt/k19/AddinFiles/Help/Outlook.chm::/html/translate.htm\n", File.ReadAllText(log));
			}
			finally
			{
				Environment.SetEnvironmentVariable("HELPVIEWER_LOG", null);
				File.Delete(log);
			}
		}

		// The touch windows are shown, found and hidden.
		[Fact]
		public void TouchWindowsShowAndHide()
		{
			Initialized();
			// After kind 1 is shown, ExistWatchForm(0) answers true on its first call and false on
			// the next; kind 1 also answers false.
			fLib.ShowWatchForm(1, "OUTLOOK");
			Assert.True(fLib.ExistWatchForm(0));
			Assert.False(fLib.ExistWatchForm(0));
			Assert.False(fLib.ExistWatchForm(1));
			fLib.ShowWatchForm(0, "OUTLOOK");
			// Kind 0 is the touch lookup window, found by its title.
			Form lookup = Application.OpenForms.Cast<Form>().Single(f => f.Text == "タッチ辞書引き");
			Assert.True(lookup.Visible);
			// Showing kind 1 and then calling HideWatchForm hides the lookup window.
			fLib.ShowWatchForm(1, "OUTLOOK");
			fLib.HideWatchForm();
			Assert.False(lookup.Visible);
			Assert.False(fLib.ExistWatchForm(0));
		}

		// The sentence under the pointer goes to the viewer once; the word to the dictionary.
		[Fact]
		public void HoveredTextGoesToTheViewerAndTheDictionary()
		{
			Initialized();
			Form host = new Form { Width = 500, Height = 120 };
			// In this text, characters 1, 8 and 14 fall in "Hello", "world" and "Good".
			TextBox box = new TextBox { Multiline = true, Dock = DockStyle.Fill, Text = "Hello world. Good morning." };
			host.Controls.Add(box);
			host.Show();
			Application.DoEvents();

			// Kind 1 with touch on sends the sentence under the pointer to the translation viewer.
			fLib.ShowWatchForm(1, "OUTLOOK");
			fLib.SetTouch(true, false);
			PointAt(box, 1);
			fLib.WatchByTouch();
			Assert.True(Ui.PumpUntil(() => FormShowing("こんにちは世界。") != null));
			Form viewer = FormShowing("こんにちは世界。");

			// The viewer's boxes are emptied, so a repeat of the same sentence would show up
			// again; pointing elsewhere in that sentence must leave them empty.
			foreach (TextBox text in Controls(viewer).OfType<TextBox>())
			{
				text.Text = "";
			}
			PointAt(box, 8);
			fLib.WatchByTouch();
			Application.DoEvents();
			Assert.DoesNotContain(Controls(viewer), c => c.Text.Contains("Hello"));

			// Kind 0 looks up the words under the pointer, "Good morning".
			fLib.ShowWatchForm(0, "OUTLOOK");
			fLib.SetTouch(true, false);
			PointAt(box, 14);
			fLib.WatchByTouch();
			Form lookup = Application.OpenForms.Cast<Form>().Single(f => f.Text == "タッチ辞書引き");
			Assert.Contains(Controls(lookup), c => c.Text == "Good morning");
			host.Close();
		}

		/// <summary>
		/// Moves the real mouse pointer onto the character, a few pixels inside its top-left
		/// corner, and lets the box handle the move.
		/// </summary>
		static void PointAt(TextBox box, int index)
		{
			System.Drawing.Point at = box.GetPositionFromCharIndex(index);
			Cursor.Position = box.PointToScreen(new System.Drawing.Point(at.X + 2, at.Y + 4));
			Application.DoEvents();
		}
	}
}
