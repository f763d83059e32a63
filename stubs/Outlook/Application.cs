// Stand-in for Outlook's application object model (Microsoft.Office.Interop.Outlook): the Application with
// its version, one explorer (the main window: command bars and the selected items), the open inspectors
// (item windows, each with a Word document as its editor) and the shown folder's items.
using System;
using System.Collections;
using System.Collections.Generic;
using Microsoft.Office.Core;

namespace Microsoft.Office.Interop.Outlook
{
	public enum OlObjectClass
	{
		olAppointment = 26,
		olContact = 40,
		olMail = 43,
		olNote = 44,
		olPost = 45,
		olTask = 48
	}

	public enum OlInspectorClose
	{
		olSave = 0,
		olDiscard = 1
	}

	public delegate void ItemsEvents_ItemAddEventHandler(object Item);

	public delegate void ItemsEvents_ItemChangeEventHandler(object Item);

	public delegate void InspectorsEvents_NewInspectorEventHandler(Inspector Inspector);

	public class Application
	{
		Explorer fExplorer;
		internal Inspector fActiveInspector;

		// version: as Outlook reports it, e.g. "14.0.0.7015"; the editor font: what an item's Word
		// editor shows its text in.
		public Application(string version, string editorFontName, float editorFontSize)
		{
			Version = version;
			EditorFontName = editorFontName;
			EditorFontSize = editorFontSize;
			fExplorer = new Explorer(this);
			Inspectors = new Inspectors(this);
			Items = new Items();
		}

		public string Version { get; }
		public string EditorFontName { get; }
		public float EditorFontSize { get; }
		public Inspectors Inspectors { get; }

		// The items of the folder that the explorer shows; an item's first Save adds it here.
		public Items Items { get; }

		// Nothing once the explorer is closed.
		public Explorer ActiveExplorer() => fExplorer;

		// The inspector last displayed or activated; Nothing when none is open.
		public Inspector ActiveInspector() => fActiveInspector;

		internal void ExplorerClosed() => fExplorer = null;
	}

	public class Explorer
	{
		readonly Application fApplication;
		readonly List<object> fSelected = new List<object>();

		internal Explorer(Application application)
		{
			fApplication = application;
			CommandBars = new CommandBars();
		}

		public CommandBars CommandBars { get; }

		public Selection Selection => new Selection(fSelected);

		public void AddToSelection(object Item)
		{
			if (!fSelected.Contains(Item))
				fSelected.Add(Item);
		}

		public void ClearSelection() => fSelected.Clear();

		public void Close() => fApplication.ExplorerClosed();
	}

	// The explorer's selected items at the time it was asked for.
	public class Selection : IEnumerable
	{
		readonly object[] fItems;

		internal Selection(IEnumerable<object> items)
		{
			fItems = new List<object>(items).ToArray();
		}

		public int Count => fItems.Length;

		public object this[object Index] => fItems[Convert.ToInt32(Index) - 1];

		public IEnumerator GetEnumerator() => fItems.GetEnumerator();
	}

	public class Items : IEnumerable
	{
		readonly List<object> fItems = new List<object>();

		public int Count => fItems.Count;

		public object this[object Index] => fItems[Convert.ToInt32(Index) - 1];

		public event ItemsEvents_ItemAddEventHandler ItemAdd;
		public event ItemsEvents_ItemChangeEventHandler ItemChange;

		internal void Saved(object item)
		{
			if (fItems.Contains(item))
			{
				ItemChange?.Invoke(item);
			}
			else
			{
				fItems.Add(item);
				ItemAdd?.Invoke(item);
			}
		}

		public IEnumerator GetEnumerator() => fItems.ToArray().GetEnumerator();
	}

	public class Inspectors : IEnumerable
	{
		readonly Application fApplication;
		readonly List<Inspector> fInspectors = new List<Inspector>();

		internal Inspectors(Application application)
		{
			fApplication = application;
		}

		public int Count => fInspectors.Count;

		public Inspector this[object Index] => fInspectors[Convert.ToInt32(Index) - 1];

		public event InspectorsEvents_NewInspectorEventHandler NewInspector;

		internal void Open(Inspector inspector)
		{
			if (!fInspectors.Contains(inspector))
			{
				fInspectors.Add(inspector);
				NewInspector?.Invoke(inspector);
			}
			fApplication.fActiveInspector = inspector;
		}

		internal void Closed(Inspector inspector)
		{
			fInspectors.Remove(inspector);
			if (fApplication.fActiveInspector == inspector)
				fApplication.fActiveInspector = fInspectors.Count > 0 ? fInspectors[fInspectors.Count - 1] : null;
		}

		public IEnumerator GetEnumerator() => fInspectors.ToArray().GetEnumerator();
	}

	// An item's window; its editor is a Word document over the item's body as it was when the
	// inspector was made.
	public class Inspector
	{
		readonly OutlookItem fItem;
		readonly Word.Document fEditor;

		internal Inspector(OutlookItem item)
		{
			fItem = item;
			fEditor = new Word.Document(item.Body, item.Application.EditorFontName, item.Application.EditorFontSize);
		}

		public object CurrentItem => fItem;

		// A Microsoft.Office.Interop.Word.Document.
		public object WordEditor => fEditor;

		public void Activate() => fItem.Application.Inspectors.Open(this);

		// olSave writes the editor's text back to the item's body and saves the item.
		public void Close(OlInspectorClose SaveMode)
		{
			if (SaveMode == OlInspectorClose.olSave)
			{
				fItem.Body = fEditor.Content.Text;
				fItem.Save();
			}
			fItem.InspectorClosed();
			fItem.Application.Inspectors.Closed(this);
		}
	}
}
