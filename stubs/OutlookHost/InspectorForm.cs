// Part of the Outlook stand-in (see Host.cs): an item's window. The ribbon for reading a mail, and a
// text box standing for Word's editor: the inspector's Word document is the model, the text box its
// view (paragraph marks and line breaks shown as new lines, one character each). The user's selection
// and typing go to the document; after a ribbon action the document's text and selection come back.
// Focus makes it the active inspector; closing it saves the edited text to the item.
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Outlook = Microsoft.Office.Interop.Outlook;
using Word = Microsoft.Office.Interop.Word;

namespace OutlookHost
{
	public sealed class InspectorForm : Form, IRibbonWindow
	{
		readonly Outlook.Inspector fInspector;
		readonly Word.Document fDocument;
		bool fShowing;

		public InspectorForm(Host host, Outlook.Inspector inspector)
		{
			fInspector = inspector;
			fDocument = (Word.Document)inspector.WordEditor;
			Text = ((Outlook.OutlookItem)inspector.CurrentItem).Subject;
			Size = new Size(760, 480);
			Editor = new TextBox { Multiline = true, Dock = DockStyle.Fill, ScrollBars = ScrollBars.Vertical, HideSelection = false };
			Editor.TextChanged += delegate { if (!fShowing) Typed(); };
			Editor.MouseUp += delegate { BeforeAction(); };
			Editor.KeyUp += delegate { BeforeAction(); };
			Controls.Add(Editor);
			Ribbon = host.NewRibbonView(Host.InspectorRibbonId, this);
			if (Ribbon != null)
				Controls.Add(Ribbon);
			Activated += delegate { fInspector.Activate(); };
			FormClosed += delegate
			{
				if (host.App.Inspectors.Cast<Outlook.Inspector>().Contains(fInspector))
					fInspector.Close(Outlook.OlInspectorClose.olSave);
			};
			AfterAction();
		}

		public TextBox Editor { get; }
		public RibbonView Ribbon { get; }

		// The editor's selection goes to the document.
		public void BeforeAction()
		{
			fDocument.Range(Editor.SelectionStart, Editor.SelectionStart + Editor.SelectionLength).Select();
		}

		// The document's text and selection are shown.
		public void AfterAction()
		{
			fShowing = true;
			Editor.Text = View(fDocument.Content.Text);
			Word.Selection selection = fDocument.Application.Selection;
			Editor.Select(selection.Start, selection.End - selection.Start);
			fShowing = false;
		}

		// The user's typing: the changed span of the text is typed over in the document.
		void Typed()
		{
			string old = View(fDocument.Content.Text);
			string now = Editor.Text.Replace("\r\n", "\n");
			int start = 0;
			while (start < old.Length && start < now.Length && old[start] == now[start])
				start++;
			int end = 0;
			while (end < old.Length - start && end < now.Length - start && old[old.Length - 1 - end] == now[now.Length - 1 - end])
				end++;
			fDocument.Range(start, old.Length - end).Select();
			fDocument.Application.Selection.TypeText(now.Substring(start, now.Length - end - start).Replace('\n', '\r'));
		}

		static string View(string text) => text.Replace('\r', '\n').Replace('\v', '\n');
	}
}
