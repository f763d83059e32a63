/*
 * Exercises the string helpers. Text is cut to a pixel width with dots, and characters are
 * converted between wide and narrow forms. File and folder names are made unique with a ~n suffix
 * within a length limit. Characters in a text box are replaced while the caret is kept on the same
 * character. A language pair is split at " to ".
 */
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using DalleTia.StringUtils;
using Xunit;

namespace Libraries.Tests
{
	/// <summary>The string helpers. CleaningFName calls a Windows DLL and does not run here.</summary>
	public class StrUtilTests
	{
		[Fact]
		public void MakeUIStringCutsTextToTheWidthWithDots()
		{
			using (Label label = new Label())
			{
				Font font = label.Font;
				// At 60 pixels the sentence is cut and ends with "...", and it measures under 90
				// pixels. At 500 pixels, text that fits comes back unchanged.
				string fitted = StrUtil.MakeUIString(label, "a rather long sentence to fit", font, 60);
				Assert.EndsWith("...", fitted);
				Assert.True(TextRenderer.MeasureText(fitted, font).Width < 90);
				Assert.Equal("short", StrUtil.MakeUIString(label, "short", font, 500));
			}
		}

		[Fact]
		public void WideAndNarrowConvert()
		{
			Assert.Equal("ＡＢ１", StrUtil.HanToZen("AB1"));
			Assert.Equal("AB1", StrUtil.ZenToHan("ＡＢ１"));
		}

		[Fact]
		public void UniqueNamesSkipExistingFilesAndFoldersAndKeepTheLength()
		{
			string dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
			Directory.CreateDirectory(Path.Combine(dir, "sub"));
			File.WriteAllText(Path.Combine(dir, "note.txt"), "");
			File.WriteAllText(Path.Combine(dir, "note~0.txt"), "");
			try
			{
				// note.txt and note~0.txt both exist, so the first free suffix is ~1. A null
				// extension means the name already includes it.
				Assert.Equal("note~1.txt", StrUtil.UniqueFileName(dir, "note.txt", null, 0));
				// other.txt does not exist, so the name is returned with no suffix.
				Assert.Equal("other.txt", StrUtil.UniqueFileName(dir, "other", ".txt", 0));
				Assert.Equal("sub~0", StrUtil.UniqueFolderName(dir, "sub", 0));
				// The limit of 7 cuts the base name so that name plus extension is 7 characters:
				// "lon" plus ".txt".
				Assert.Equal("lon.txt", StrUtil.UniqueFileName(dir, "longname", ".txt", 7));
			}
			finally
			{
				Directory.Delete(dir, true);
			}
		}

		[Fact]
		public void FormatTextBoxReplacesCharactersAndMovesTheSelection()
		{
			using (TextBox box = new TextBox { Text = "a\tb\tc" })
			{
				// In "a\tb\tc", position 4 is before "c". Both tabs before it grow by one
				// character each, so the caret moves to 6. The second call returns false because
				// no tab is left.
				box.SelectionStart = 4;
				Assert.True(StrUtil.FormatTextBoxString(box, new[] { '\t' }, "  "));
				Assert.Equal("a  b  c", box.Text);
				Assert.Equal(6, box.SelectionStart);
				Assert.False(StrUtil.FormatTextBoxString(box, new[] { '\t' }, " "));
			}
			using (TextBox box = new TextBox { Text = "ab\tcdefg\th" })
			{
				// In "ab\tcdefg\th", only the tab at index 2 lies before position 5, so the caret
				// moves by one to 6.
				box.SelectionStart = 5;
				Assert.True(StrUtil.FormatTextBoxString(box, new[] { '\t' }, "  "));
				Assert.Equal(6, box.SelectionStart);
			}
		}

		[Fact]
		public void SplitLanguagePairAtTo()
		{
			Assert.Equal(new[] { "English", "Japanese" }, StrUtil.SplitLanguagePair("English to Japanese"));
			Assert.Single(StrUtil.SplitLanguagePair("English"));
		}
	}
}
