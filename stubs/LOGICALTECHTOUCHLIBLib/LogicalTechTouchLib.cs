// Stand-in for LOGICALTECHTOUCHLIBLib.LogicalTechTouchLib, the touch (hover) text reader: it reads
// the word and the sentence under a screen point from the text controls (TextBoxBase) of this
// process's open windows. GetText's outs, as CommonLibrary.WatchByTouch reads them: the word's screen
// rectangle; lastSentence, the word under the point (first word of the looked-up chunk); lastChunk,
// the last word of the chunk that runs from that word to the end of its sentence; touchSentence, the
// whole sentence. Words are runs of non-blank characters, so they keep their punctuation ("end.").
// Nothing under the point gives empty texts and an empty rectangle.
using System.Drawing;
using System.Windows.Forms;

namespace LOGICALTECHTOUCHLIBLib
{
	public class LogicalTechTouchLib
	{
		// The real library hooks the screen here; the windows of this process need no set-up.
		public void Initialize()
		{
		}

		public void GetText(string languagePair, string style, int x, int y,
			out int rectX, out int rectY, out int rectWidth, out int rectHeight,
			out string lastSentence, out string lastChunk, out string touchSentence)
		{
			rectX = rectY = rectWidth = rectHeight = 0;
			lastSentence = lastChunk = touchSentence = string.Empty;

			Point pt = new Point(x, y);
			TextBoxBase box = null;
			foreach (Form form in Application.OpenForms)
			{
				box = FindTextBox(form, pt);
				if (box != null)
					break;
			}
			if (box == null || box.TextLength == 0)
				return;

			string text = box.Text;
			int index = box.GetCharIndexFromPosition(box.PointToClient(pt));
			if (index < 0 || index >= text.Length || char.IsWhiteSpace(text[index]))
				return;

			int sentenceStart = index;
			while (sentenceStart > 0 && !IsSentenceEnd(text, sentenceStart - 1))
				sentenceStart--;
			int sentenceEnd = index;
			while (sentenceEnd < text.Length && !IsSentenceEnd(text, sentenceEnd))
				sentenceEnd++;
			if (sentenceEnd < text.Length && text[sentenceEnd] != '\r' && text[sentenceEnd] != '\n')
				sentenceEnd++;

			int wordStart = index;
			while (wordStart > sentenceStart && !char.IsWhiteSpace(text[wordStart - 1]))
				wordStart--;
			int wordEnd = index;
			while (wordEnd < sentenceEnd && !char.IsWhiteSpace(text[wordEnd]))
				wordEnd++;

			string word = text.Substring(wordStart, wordEnd - wordStart);
			string chunk = text.Substring(wordStart, sentenceEnd - wordStart).TrimEnd();
			string[] chunkWords = chunk.Split(new char[] { ' ', '\t', '\u3000' }, System.StringSplitOptions.RemoveEmptyEntries);

			lastSentence = word;
			lastChunk = chunkWords[chunkWords.Length - 1];
			touchSentence = text.Substring(sentenceStart, sentenceEnd - sentenceStart).Trim();

			Point topLeft = box.PointToScreen(box.GetPositionFromCharIndex(wordStart));
			Size size = TextRenderer.MeasureText(word, box.Font);
			rectX = topLeft.X;
			rectY = topLeft.Y;
			rectWidth = size.Width;
			rectHeight = size.Height;
		}

		// A line break ends a sentence, and so does . ! ? when a blank or the end of the text follows;
		// the Japanese full stops end one wherever they are.
		private static bool IsSentenceEnd(string text, int i)
		{
			char c = text[i];
			if (c == '\r' || c == '\n' || c == '。' || c == '！' || c == '？')
				return true;
			if (c == '.' || c == '!' || c == '?')
				return i + 1 == text.Length || char.IsWhiteSpace(text[i + 1]);
			return false;
		}

		// The visible text box whose client area holds the screen point, searched from the top of the
		// control tree down.
		private static TextBoxBase FindTextBox(Control parent, Point screenPoint)
		{
			if (!parent.Visible)
				return null;
			TextBoxBase box = parent as TextBoxBase;
			if (box != null && box.RectangleToScreen(box.ClientRectangle).Contains(screenPoint))
				return box;
			foreach (Control child in parent.Controls)
			{
				box = FindTextBox(child, screenPoint);
				if (box != null)
					return box;
			}
			return null;
		}
	}
}
