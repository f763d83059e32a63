/*
 * Builds the language-pair drop-down through TSLanguagePairMenuClass over an XlateHelperClass
 * engine. With the default engine data there is one flat item per pair, tagged with the pair's
 * name, shown with an arrow and native language names, and with the current pair checked. With the
 * Multi engine data, the current pair and its reverse come first, then a separator, then a submenu
 * per source language. A click in a submenu reports the new pair, retags the top items and moves
 * the checks. A trailing item named by the caller is checked when there is no pair.
 */
using System.Linq;
using System.Windows.Forms;
using DalleTia.TSLanguagePairMenu;
using LVXHELPERLib;
using Tests.Common;
using Xunit;

namespace Libraries.Tests
{
	/// <summary>The language-pair menu, flat for two pairs and cascading for more.</summary>
	public class LanguagePairMenuTests
	{
		/// <summary>
		/// Set by the cascade test's click handler, so the assertions can read the pair that
		/// ClickedLanguagePair returned.
		/// </summary>
		string fClicked;

		[Fact]
		public void TwoPairsGiveAFlatMenuWithTheCurrentPairChecked()
		{
			TSLanguagePairMenuClass menu = new TSLanguagePairMenuClass(new XlateHelperClass());
			ToolStripDropDownButton button = new ToolStripDropDownButton();
			// The last argument names the pair to check.
			menu.SetupPairMenu(button, delegate { }, false, "Japanese to English");

			ToolStripMenuItem[] items = button.DropDownItems.Cast<ToolStripMenuItem>().ToArray();
			Assert.Equal(new[] { "English to Japanese", "Japanese to English" }, items.Select(i => (string)i.Tag));
			Assert.Equal("English → 日本語", items[0].Text);
			// Checks follow the tags, so only the item tagged "Japanese to English" is checked.
			Assert.Equal(new[] { false, true }, items.Select(i => i.Checked));
			Assert.NotNull(button.Image);
			// The tooltip shows the current pair's display text, not the first item's text.
			Assert.Equal("日本語 → English", button.ToolTipText);

			// A rebuilt menu checks the pair again, also when it was set before the first build.
			menu.SetupPairMenu(button, delegate { }, false, "Japanese to English");
			Assert.Equal(new[] { false, true }, button.DropDownItems.Cast<ToolStripMenuItem>().Select(i => i.Checked));
			// A second menu object gets its pair before its first build and is set up on the same
			// button. The button then holds exactly two items, checked for the new pair, so the
			// rebuild replaced the earlier items instead of adding to them.
			TSLanguagePairMenuClass early = new TSLanguagePairMenuClass(new XlateHelperClass());
			early.CurrentLanguagePair = "English to Japanese";
			early.SetupPairMenu(button, delegate { }, false, "English to Japanese");
			Assert.Equal(new[] { true, false }, button.DropDownItems.Cast<ToolStripMenuItem>().Select(i => i.Checked));
		}

		[Fact]
		public void MorePairsCascadeWithCurrentAndReverseOnTop()
		{
			// Uses the Multi engine data, which gives the cascading layout.
			using (new EngineDataFile(EngineDataFile.Multi))
			{
				TSLanguagePairMenuClass menu = new TSLanguagePairMenuClass(new XlateHelperClass());
				ToolStripDropDownButton button = new ToolStripDropDownButton();
				menu.SetupPairMenu(button, (s, e) => fClicked = menu.ClickedLanguagePair(s), true, "Japanese to Korean");

				ToolStripItemCollection items = button.DropDownItems;
				Assert.Equal("Japanese to Korean", items[0].Tag);
				Assert.Equal("Korean to Japanese", items[1].Tag);
				Assert.IsType<ToolStripSeparator>(items[2]);
				// The source-language submenu is tagged with the bare language name, and its text
				// carries an & access key.
				ToolStripMenuItem japanese = items.OfType<ToolStripMenuItem>().Single(i => (string)i.Tag == "Japanese");
				Assert.True(japanese.Checked);
				Assert.Equal("&日本語 from", japanese.Text);
				ToolStripMenuItem korean = japanese.DropDownItems.Cast<ToolStripMenuItem>().Single(i => (string)i.Tag == "Korean");
				Assert.True(korean.Checked);

				ToolStripMenuItem english = japanese.DropDownItems.Cast<ToolStripMenuItem>().Single(i => (string)i.Tag == "English");
				// Clicking a target in the Japanese submenu reports "Japanese to English". The top
				// two items take the new pair and its reverse, and the check moves from Korean to
				// English.
				english.PerformClick();
				Assert.Equal("Japanese to English", fClicked);
				Assert.Equal("Japanese to English", items[0].Tag);
				Assert.Equal("English to Japanese", items[1].Tag);
				Assert.True(english.Checked);
				Assert.False(korean.Checked);
			}
		}

		[Fact]
		public void NoTranslationItemIsCheckedWithoutAPair()
		{
			TSLanguagePairMenuClass menu = new TSLanguagePairMenuClass(new XlateHelperClass());
			ToolStripDropDownButton button = new ToolStripDropDownButton();
			// With an empty current pair, the trailing item texted "None" is the one checked.
			menu.SetupPairMenu(button, delegate { }, false, "", 2, true, "None");
			ToolStripMenuItem none = (ToolStripMenuItem)button.DropDownItems[button.DropDownItems.Count - 1];
			Assert.Equal("None", none.Text);
			Assert.True(none.Checked);
			// A string without " to " has no reverse, so an empty string comes back.
			Assert.Equal("", menu.ReverseLanguagePair("English"));
		}
	}
}
