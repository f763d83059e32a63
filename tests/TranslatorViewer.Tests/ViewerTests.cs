/*
 * Tests drive the translation viewer window: each opens it through the engine's
 * TranslateTextCommand, finds the single open TranslationAssistantLightForm, and reaches its
 * private controls by field name through Ui.Field. Most tests pump the message loop until Finished
 * reports the work is done, then check the target box, the menus, fonts read from the registry,
 * the clipboard, the hand-off log or drag and drop. The constructor installs a WinForms
 * synchronization context before any launch. Dispose closes every open form so that the next
 * test's Single lookup finds exactly one viewer.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using DalleTia.Interfaces;
using LVXHELPERLib;
using Microsoft.Win32;
using Panel.DictionaryBrowserLight;
using Panel.TranslatorAssistantLight;
using SuitePrograms;
using Tests.Common;
using Xunit;

namespace TranslatorViewer.Tests
{
	/// <summary>The translation viewer, launched by its ProgID through the engine's launcher.</summary>
	public class ViewerTests : IDisposable
	{
		/// <summary>
		/// This pair string is also expected verbatim in the editor hand-off record checked below.
		/// </summary>
		const string EJ = "English to Japanese";
		/// <summary>
		/// Each Launch sets this field, so the helpers below read from whichever viewer was found
		/// last.
		/// </summary>
		TranslationAssistantLightForm fForm;

		public ViewerTests()
		{
			// The engine raises its events on the caller's message loop, as in a WinForms program.
			SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
		}

		public void Dispose()
		{
			// ToArray takes a snapshot first, because closing a form removes it from OpenForms
			// while the loop is still running.
			foreach (Form form in Application.OpenForms.OfType<Form>().ToArray())
			{
				form.Close();
			}
		}

		void Launch(string text, string pair, string style = "General")
		{
			new ModuleInfo(new XlateHelperClass()).TranslateTextCommand(text, pair, style);
			// Single fails unless exactly one viewer is open, so a second Launch in the same test
			// also checks that the existing window is reused rather than duplicated.
			fForm = Application.OpenForms.OfType<TranslationAssistantLightForm>().Single();
		}

		T Get<T>(string name)
		{
			return Ui.Field<T>(fForm, name);
		}

		bool Translating { get { return Get<Translator>("fTranslator").Translating; } }

		/// <summary>
		/// Both conditions must hold, so waiting on this covers the viewer's end-of-translation UI
		/// cleanup as well as the engine going idle.
		/// </summary>
		bool Finished() { return !Translating && !Get<ToolStripProgressBar>("progressTranslation").Visible; }

		[Fact]
		public void LaunchTranslatesSentenceBySentence()
		{
			List<string> shown = new List<string>();
			bool progressShown = false;
			// Launching with null text only opens the window, so the handler below can be attached
			// before the real text arrives.
			Launch(null, EJ);
			TextBox txTarget = Get<TextBox>("txTarget");
			txTarget.TextChanged += delegate
			{
				shown.Add(txTarget.Text);
				// The progress bar only has to be seen once while text is arriving.
				progressShown |= Get<ToolStripProgressBar>("progressTranslation").Visible;
			};
			Launch("Hello world. Good book.", EJ);
			Assert.True(Ui.PumpUntil(Finished));
			// There is one entry per sentence and each adds to the previous one, so the result is
			// shown sentence by sentence rather than all at once.
			Assert.Equal(new[] { "こんにちは世界。", "こんにちは世界。良い本。" }, shown);
			Assert.True(progressShown);
			Assert.True(fForm.Visible);
		}

		[Fact]
		public void CommandWithoutPairDoesNothing()
		{
			Launch("Hello world.", null);
			// The condition never holds, so this only gives queued events a bounded chance to run
			// before the checks.
			Ui.PumpUntil(() => false, 300);
			Assert.False(Translating);
			Assert.Equal("", Get<TextBox>("txTarget").Text);
		}

		[Fact]
		public void TranslateAgainAndStop()
		{
			Launch("Hello world. Good book.", EJ);
			Assert.True(Ui.PumpUntil(Finished));
			TextBox txTarget = Get<TextBox>("txTarget");
			ToolStripButton btTranslate = Get<ToolStripButton>("btTranslate");
			// The target is cleared so the next comparison proves that translating again refilled
			// it.
			txTarget.Text = "";
			btTranslate.PerformClick();
			// This is checked before any pumping, so the click must start the work at once.
			Assert.True(Translating);
			Assert.True(Ui.PumpUntil(Finished));
			Assert.Equal("こんにちは世界。良い本。", txTarget.Text);

			btTranslate.PerformClick();
			Get<ToolStripButton>("btStopTranslation").PerformClick();
			// Stopping has to finish the work at once, with no message pumping needed.
			Assert.True(Finished());
			Ui.PumpUntil(() => false, 300);
			// The earlier result is gone and nothing arrives during the pause after stopping.
			Assert.Equal("", txTarget.Text);
			Assert.True(btTranslate.Visible);
			Assert.True(Get<ToolStripDropDownButton>("btLanguagePair").Enabled);
		}

		static ToolStripItem Tagged(ToolStripItemCollection items, string tag)
		{
			// Searches depth first by Tag and recurses into each submenu; non-menu items such as
			// separators are skipped, and a branch with no match gives null.
			return items.OfType<ToolStripMenuItem>().Select(i => (string)i.Tag == tag ? i : Tagged(i.DropDownItems, tag)).FirstOrDefault(i => i != null);
		}

		[Fact]
		public void PairAndStyleMenusSetTheEngine()
		{
			// Under the English to Japanese pair, Japanese input comes back unchanged.
			Launch("こんにちは世界。", EJ);
			Assert.True(Ui.PumpUntil(Finished));
			Assert.Equal("こんにちは世界。", Get<TextBox>("txTarget").Text);
			Tagged(Get<ToolStripDropDownButton>("btLanguagePair").DropDownItems, "Japanese to English").PerformClick();
			ToolStripDropDownButton btTranslateStyle = Get<ToolStripDropDownButton>("btTranslateStyle");
			ToolStripMenuItem technical = (ToolStripMenuItem)Tagged(btTranslateStyle.DropDownItems, "Technical");
			technical.PerformClick();
			Assert.True(technical.Checked);
			Assert.Equal("技術", btTranslateStyle.Text);
			// The chosen style reaches the engine's helper object and is read from its private
			// fStyle field.
			Assert.Equal("Technical", Ui.Field<string>(Get<XlateHelperClass>("fXlateHelper"), "fStyle"));
			Get<ToolStripButton>("btTranslate").PerformClick();
			Assert.True(Ui.PumpUntil(Finished));
			Assert.Equal("hello world.", Get<TextBox>("txTarget").Text);
		}

		[Fact]
		public void FontChangeUnderTheWatchedKeyChangesTheTextBoxes()
		{
			Launch(null, EJ);
			try
			{
				// Values are "font name,size"; English sets the source box and Japanese sets the
				// target box for this pair.
				Registry.SetValue(XlateHelperClass.FontsKey, "English", "DejaVu Sans,14");
				Registry.SetValue(XlateHelperClass.FontsKey, "Japanese", "DejaVu Serif,12");
				TextBox txSource = Get<TextBox>("txSource");
				TextBox txTarget = Get<TextBox>("txTarget");
				// The test never notifies the viewer, so this wait shows that the viewer picked up
				// the change by watching the key.
				Assert.True(Ui.PumpUntil(() => txTarget.Font.Size == 12));
				Assert.Equal("DejaVu Serif", txTarget.Font.Name);
				Assert.Equal("DejaVu Sans", txSource.Font.Name);
				Assert.Equal(14, txSource.Font.Size);

				// The larger-font button asks the preferences editor, which changes the watched key.
				Get<ToolStripMenuItem>("btFontSettingLarge").PerformClick();
				// Each box grows by one point: 12 to 13 and 14 to 15.
				Assert.True(Ui.PumpUntil(() => txTarget.Font.Size == 13));
				Assert.Equal(15, txSource.Font.Size);
			}
			finally
			{
				// FontsKey is a full path, so the HKEY_CURRENT_USER\ prefix is removed to open the
				// subkey for writing.
				using (RegistryKey key = Registry.CurrentUser.OpenSubKey(XlateHelperClass.FontsKey.Substring("HKEY_CURRENT_USER\\".Length), true))
				{
					key.DeleteValue("English");
					key.DeleteValue("Japanese");
				}
			}
		}

		[Fact]
		public void CopyAndSelectAll()
		{
			Launch("Hello world.", EJ);
			Assert.True(Ui.PumpUntil(Finished));
			TextBox txTarget = Get<TextBox>("txTarget");
			ContextMenuStrip menu = Get<ContextMenuStrip>("contextMenu");
			// Showing the menu runs its opening logic, which sets each item's state from the
			// current selection.
			menu.Show(txTarget, Point.Empty);
			Assert.False(Get<ToolStripMenuItem>("cmCopy").Enabled);
			Assert.False(Get<ToolStripMenuItem>("cmPaste").Visible);
			Get<ToolStripMenuItem>("cmSelectAll").PerformClick();
			menu.Close();
			Assert.Equal("こんにちは世界。", txTarget.SelectedText);
			// The menu is reopened so Copy is enabled from the new selection.
			menu.Show(txTarget, Point.Empty);
			Assert.True(Get<ToolStripMenuItem>("cmCopy").Enabled);
			Get<ToolStripMenuItem>("cmCopy").PerformClick();
			menu.Close();
			Assert.Equal("こんにちは世界。", Clipboard.GetText());
		}

		[Fact]
		public void LoadEditorAndLookupHandTheTextOn()
		{
			Launch("Hello world.", EJ);
			Assert.True(Ui.PumpUntil(Finished));
			// The shared log is cleared so that only the editor hand-off is compared.
			SuiteLog.Received.Clear();
			Get<ToolStripButton>("btLoadEditor").PerformClick();
			// The record's fields are separated by "|": the program ID, 0, the source text, the
			// pair and the style.
			Assert.Equal(new[] { "K19TranslationAssistant.Application|0|Hello world.|English to Japanese|General" }, SuiteLog.Received);

			// In "こんにちは世界。" the characters at indexes 5 and 6 are "世界", which the lookup must pass
			// on.
			Get<TextBox>("txTarget").Select(5, 2);
			Get<ToolStripButton>("btLookup").PerformClick();
			DictionaryBrowserLightForm dictionary = Application.OpenForms.OfType<DictionaryBrowserLightForm>().Single();
			Assert.Equal("世界", Ui.Field<ToolStripComboBox>(dictionary, "txSource").Text);
		}

		[Fact]
		public void DroppedTextIsTranslated()
		{
			Launch(null, EJ);
			// The drag allows every effect and starts with no effect chosen, so the viewer has to
			// pick one.
			DragEventArgs e = new DragEventArgs(new DataObject(DataFormats.Text, "Good morning."), 0, 0, 0, DragDropEffects.All, DragDropEffects.None);
			// Ui.Raise calls the form's protected handler by name, standing in for a real drag.
			Ui.Raise(fForm, "OnDragEnter", e);
			Assert.Equal(DragDropEffects.Copy, e.Effect);
			Ui.Raise(fForm, "OnDragDrop", e);
			Assert.True(Ui.PumpUntil(Finished));
			Assert.Equal("おはよう。", Get<TextBox>("txTarget").Text);
		}
	}
}
