// Stand-in for the mshtml interop library (Microsoft.mshtml): an HTML document's text and its
// selection, as far as the selected-text helpers read it (selection.type, selection.createRange().text).
// A test builds the document with its text and sets the selection with Select.
namespace mshtml
{
	public class HTMLDocument
	{
		private readonly SelectionObject fSelection;

		public HTMLDocument(string text)
		{
			fSelection = new SelectionObject(text ?? "");
		}

		public IHTMLSelectionObject selection
		{
			get { return fSelection; }
		}

		// Selects length characters from start, as a user's drag over the page would.
		public void Select(int start, int length)
		{
			fSelection.Start = start;
			fSelection.Length = length;
		}

		private class SelectionObject : IHTMLSelectionObject
		{
			private readonly string fText;
			public int Start;
			public int Length;

			public SelectionObject(string text)
			{
				fText = text;
			}

			public string type
			{
				get { return Length > 0 ? "Text" : "None"; }
			}

			public object createRange()
			{
				return new TxtRange(fText.Substring(Start, Length));
			}
		}

		private class TxtRange : IHTMLTxtRange
		{
			public TxtRange(string text)
			{
				this.text = text;
			}

			public string text { get; set; }
		}
	}

	public interface IHTMLSelectionObject
	{
		string type { get; }
		object createRange();
	}

	public interface IHTMLTxtRange
	{
		string text { get; set; }
	}
}
