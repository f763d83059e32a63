/*
 * Provides string helpers for a Windows Forms program. They shorten text with an ellipsis to fit a
 * pixel width, replace characters the shell rejects in file names, and convert between full-width
 * and half-width forms through Visual Basic's StrConv. They also find a file or folder name not
 * yet on disk and replace chosen characters in control text while keeping the caret and selection
 * in place. The three control wrappers read text and selection, pass them to one private routine,
 * and write back only when it reports a replacement. The two unique-name methods likewise share
 * one private probing loop.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;
using System.Drawing;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic;
using System.IO;

namespace DalleTia.StringUtils
{
	public static class StrUtil
	{
		[DllImport("shlwapi", EntryPoint = "PathGetCharTypeW", CharSet = CharSet.Unicode)]
		private static extern UInt32 PathGetCharType(Int16 vKey);
		private const int GCT_INVALID = 0x0000;
		private const int GCT_LFNCHAR = 0x0001;
		private const int GCT_SHORTCHAR = 0x0002;
		private const int GCT_WILD = 0x0004;
		private const int GCT_SEPARATOR = 0x0008;
		#region Method for Path 
		/// <summary>
		/// Measures in pixels with a Graphics object from ctrl. When the text is too wide, it drops
		/// trailing characters one at a time until the rest is narrower than width minus the width
		/// of "...", then appends "...".
		/// </summary>
		public static string MakeUIString(Control ctrl, string original, Font font, int width)
		{
			StringBuilder stringBuilder = new StringBuilder(original);
			Graphics g = ctrl.CreateGraphics();
			g.PageUnit = GraphicsUnit.Pixel;
			SizeF orgSize = new SizeF();

			orgSize = g.MeasureString(original, font);
			if (orgSize.Width > width && stringBuilder.Length > 0)
			{
				SizeF dotSize = new SizeF();

				dotSize = g.MeasureString("...", font);
				// If no prefix is narrow enough, the builder empties and the result is "..."
				// alone.
				while (stringBuilder.Length > 0)
				{
					stringBuilder.Remove(stringBuilder.Length - 1, 1);
					orgSize = g.MeasureString(stringBuilder.ToString(), font);
					if (orgSize.Width < width - dotSize.Width)
					{
						break;
					}
				}
				// Trailing ...
				stringBuilder.Append("...");
			}
			g.Dispose();
			return stringBuilder.ToString();
		}
		// Cleanning the file name.  
		// ch is the character with which an illegal character is replace 
		public static string CleaningFName(string name, char ch)
		{
			StringBuilder sb = new StringBuilder(name.Length);
			char lastCh = '\0';

			for (int i = 0; i < name.Length; i++)
			{
				// Characters are kept only when the shell flags them as valid in long or short
				// names. Runs of rejected characters collapse into a single ch, so "a<>b" with '_'
				// gives "a_b". A rejected character right after a literal ch is dropped. When ch
				// is '\0', rejected characters are simply removed.
				UInt32 nCType = PathGetCharType((Int16)name[i]);

				if ((nCType & GCT_LFNCHAR) > 0 || (nCType & GCT_SHORTCHAR) > 0)
				{
					// Legal character
					sb.Append(name[i]);
					lastCh = name[i];
				}
				else if (ch != '\0' && lastCh != ch)
				{
					sb.Append(ch);
					lastCh = ch;
				}
			}
			return sb.ToString();
		}
		#endregion

		#region Method for 全角・半角関係。 
		#region 変換つかわない場合。
		public static string HanToZen(string hanString)
		{
			string zenString = null;

			/// hankaku "\" --> zenkaku "￥"
			/// hankaku "\" --> zenkaku "＼" NG...
			zenString = Microsoft.VisualBasic.Strings.StrConv(hanString, VbStrConv.Wide, 17);            //Konvertierung
			// This compares the whole converted string, so only an input that converts to exactly
			// one backslash becomes "￥". Backslashes inside longer text stay as they are.
			if (zenString == @"\")
				zenString = @"￥";

			return zenString;
		}
		public static string ZenToHan(string zenString)
		{
			///  zenkaku "，" --> hankaku ","
			return Microsoft.VisualBasic.Strings.StrConv(zenString, VbStrConv.Narrow, 17);
		}

		#endregion
		#endregion
		// Returns a name that does not collide with an existing file or folder.
		// len: no length check when 0 or less
		public static string UniqueFileName(string path, string file, string fileExt, int len)
		{
			return UniqueFName(path, null, file, fileExt, len);
		}
		public static string UniqueFolderName(string path, string dir, int len)
		{
			return UniqueFName(path, dir, null, null, len);
		}

		private static string UniqueFName(string path, string dir, string file, string fileExt, int len)
		{
			// A trailing backslash is added so the name can be joined directly. An empty path
			// leaves the probe relative to the current directory.
			if (path.Length > 0 && path[path.Length - 1] != '\\')
				path += '\\';

			bool isFolder;
			string fileOK, extOK;
			if (dir != null && dir != string.Empty)
			{
				fileOK = dir;
				extOK = string.Empty;
				isFolder = true;
			}
			else
			{
				// With a null fileExt, the extension is split off file. Otherwise file is taken
				// whole as the base name.
				if (fileExt == null)
				{
					fileOK = Path.GetFileNameWithoutExtension(file);
					extOK = Path.GetExtension(file);
				}
				else
				{
					fileOK = file;
					extOK = fileExt;
				}
				isFolder = false;
			}

			string sufix = string.Empty;
			int i = 0;
			while (true)
			{
				// The base name is trimmed so that name, suffix and extension fit within len. For
				// example, with len 10, ".txt" and "~0", the base is cut to 4 characters. When
				// suffix and extension alone pass len, the base is cut to nothing.
				if (len > 0 && (fileOK.Length + sufix.Length + extOK.Length > len))
					fileOK = fileOK.Substring(0, Math.Max(0, len - (sufix.Length + extOK.Length)));
				string fullN = path + fileOK + sufix + extOK;
				// Names are tried in order: "a.txt", then "a~0.txt", "a~1.txt", and so on. A base
				// trimmed for one suffix stays trimmed for later ones, and the returned name
				// excludes path.
				if (isFolder ? Directory.Exists(fullN) : File.Exists(fullN))
				{
					sufix = "~" + i.ToString("D");
					i++;
				}
				else
					break;
			}

			return fileOK + sufix + extOK;
		}

		public static bool FormatTextBoxString(TextBox tbBox, char[] cCheck, string sReplcae)
		{
			int sel_pos = tbBox.SelectionStart;
			int sel_len = tbBox.SelectionLength;
			string all_text = tbBox.Text;
			string format_text = "";

			// Selection is passed by ref so it can follow shifts in the text. Text is reassigned
			// only when something was replaced.
			bool bRes = FormatControlString(all_text,
											cCheck,
											sReplcae,
											out format_text,
											ref sel_pos,
											ref sel_len);

			if (bRes)
			{
				tbBox.Text = format_text;
				tbBox.SelectionStart = sel_pos;
				tbBox.SelectionLength = sel_len;
			}

			return bRes;
		}

		public static bool FormatComboBoxString(ComboBox cbBox, char[] cCheck, string sReplcae)
		{
			int sel_pos = cbBox.SelectionStart;
			int sel_len = cbBox.SelectionLength;
			string all_text = cbBox.Text;
			string format_text = "";

			bool bRes = FormatControlString(all_text,
											cCheck,
											sReplcae,
											out format_text,
											ref sel_pos,
											ref sel_len);

			if (bRes)
			{
				cbBox.Text = format_text;
				cbBox.SelectionStart = sel_pos;
				cbBox.SelectionLength = sel_len;
			}

			return bRes;
		}

		public static bool FormatToolStripComboBoxString(ToolStripComboBox tsBox, char[] cCheck, string sReplcae)
		{
			int sel_pos = tsBox.SelectionStart;
			int sel_len = tsBox.SelectionLength;
			string all_text = tsBox.Text;
			string format_text = "";

			bool bRes = FormatControlString(all_text,
											cCheck,
											sReplcae,
											out format_text,
											ref sel_pos,
											ref sel_len);

			if (bRes)
			{
				tsBox.Text = format_text;
				tsBox.SelectionStart = sel_pos;
				tsBox.SelectionLength = sel_len;
			}

			return bRes;
		}

		private static bool FormatControlString(
											string sAllText,
											char[] cCheck,
											string sReplcae,
											out string sFormat,
											ref int nSelStart,
											ref int nSelLength)
		{
			bool bRes = false;

			string sTemp = sAllText;
			sFormat = "";

			// Each replacement removes one character and inserts sReplcae. Replacing with "--"
			// gives nSub -1, which moves later positions right by one.
			int nSub = 1 - sReplcae.Length;

			do
			{
				int nPos = sTemp.IndexOfAny(cCheck);

				if (nPos >= 0)
				{
					if (nPos > 0)
					{
						sFormat += sTemp.Substring(0, nPos);
					}
					sFormat += sReplcae;

					bRes = true;
				}
				else if (nPos < 0)
				{
					sFormat += sTemp;
					break;
				}

				// The left side is where this replacement starts in the new text. Example: "a/b"
				// with caret 3, '/' and "--": start 1 < 3, so the caret becomes 4, the end of
				// "a--b". A replacement inside the selection grows or shrinks its length instead.
				if (sFormat.Length - sReplcae.Length < nSelStart)
				{
					nSelStart = nSelStart - nSub;
				}
				else if (sFormat.Length - sReplcae.Length < (nSelStart + nSelLength))
				{
					nSelLength = nSelLength - nSub;
				}

				// Scanning resumes after the replaced character. The loop ends only when no
				// checked character remains, and an empty cCheck just copies the text.
				sTemp = sTemp.Substring(nPos + 1);
			} while (true);

			return bRes;
		}

		private const string c_languagePairSeparator = " to ";
		public static string[] SplitLanguagePair(string pair)
		{
			string[] separators = { c_languagePairSeparator };
			// StringSplitOptions.None keeps empty pieces. A string without " to " returns a
			// one-element array holding the whole string.
			return pair.Split(separators, StringSplitOptions.None);
		}

	}
}
