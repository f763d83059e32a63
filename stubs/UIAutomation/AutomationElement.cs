// Stand-in for UI Automation (UIAutomationClient/UIAutomationTypes), which Mono lacks: an element is a
// window of this process's Windows Forms controls, found by handle; a text box (TextBoxBase) offers
// the text pattern.
using System;
using System.Windows.Forms;

namespace System.Windows.Automation
{
	public class AutomationPattern
	{
		internal AutomationPattern()
		{
		}
	}

	public class AutomationElement
	{
		private readonly Control fControl;

		private AutomationElement(Control control)
		{
			fControl = control;
		}

		public static AutomationElement FromHandle(IntPtr hwnd)
		{
			if (hwnd == IntPtr.Zero)
				throw new ArgumentException("hwnd cannot be IntPtr.Zero", "hwnd");
			Control control = Control.FromHandle(hwnd);
			if (control == null)
				throw new ArgumentException("No window of this process has this handle", "hwnd");
			return new AutomationElement(control);
		}

		public bool TryGetCurrentPattern(AutomationPattern pattern, out object patternObject)
		{
			patternObject = null;
			TextBoxBase box = fControl as TextBoxBase;
			if (pattern == TextPattern.Pattern && box != null)
				patternObject = new TextPattern(box);
			return patternObject != null;
		}
	}

	public class TextPattern
	{
		public static readonly AutomationPattern Pattern = new AutomationPattern();

		private readonly TextBoxBase fBox;

		internal TextPattern(TextBoxBase box)
		{
			fBox = box;
		}

		// An empty range at the character under the screen point.
		public Text.TextPatternRange RangeFromPoint(Point screenLocation)
		{
			Drawing.Point pt = new Drawing.Point((int)screenLocation.X, (int)screenLocation.Y);
			if (!fBox.RectangleToScreen(fBox.ClientRectangle).Contains(pt))
				throw new ArgumentException("The point is outside the element", "screenLocation");
			int index = fBox.TextLength == 0 ? 0 : fBox.GetCharIndexFromPosition(fBox.PointToClient(pt));
			return new Text.TextPatternRange(fBox.Text, index);
		}
	}
}

namespace System.Windows.Automation.Text
{
	public enum TextUnit
	{
		Character = 0,
		Format = 1,
		Word = 2,
		Line = 3,
		Paragraph = 4,
		Page = 5,
		Document = 6
	}

	public class TextPatternRange
	{
		private readonly string fText;
		private int fStart;
		private int fEnd;

		internal TextPatternRange(string text, int index)
		{
			fText = text;
			fStart = fEnd = index;
		}

		// Widens the range to the unit that holds its start: a character, a word (a run of letters
		// and digits, else the one character), a line or paragraph (the text between line breaks; no
		// wrapping is seen), or, for the units a text box has none of, the whole text.
		public void ExpandToEnclosingUnit(TextUnit unit)
		{
			int i = Math.Min(fStart, fText.Length);
			switch (unit)
			{
				case TextUnit.Character:
					fStart = i;
					fEnd = Math.Min(i + 1, fText.Length);
					break;
				case TextUnit.Word:
					fStart = fEnd = i;
					if (i < fText.Length && char.IsLetterOrDigit(fText[i]))
					{
						while (fStart > 0 && char.IsLetterOrDigit(fText[fStart - 1]))
							fStart--;
						while (fEnd < fText.Length && char.IsLetterOrDigit(fText[fEnd]))
							fEnd++;
					}
					else
					{
						fEnd = Math.Min(i + 1, fText.Length);
					}
					break;
				case TextUnit.Line:
				case TextUnit.Paragraph:
					fStart = i;
					while (fStart > 0 && fText[fStart - 1] != '\n' && fText[fStart - 1] != '\r')
						fStart--;
					fEnd = i;
					while (fEnd < fText.Length && fText[fEnd] != '\r' && fText[fEnd] != '\n')
						fEnd++;
					break;
				default:
					fStart = 0;
					fEnd = fText.Length;
					break;
			}
		}

		// maxLength -1 gives the whole range.
		public string GetText(int maxLength)
		{
			int length = fEnd - fStart;
			if (maxLength >= 0 && maxLength < length)
				length = maxLength;
			return fText.Substring(fStart, length);
		}
	}
}
