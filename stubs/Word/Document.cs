// Stand-in for Word's document model (Microsoft.Office.Interop.Word) as Outlook's item editor exposes it:
// a Document over a plain text buffer with a font name and size per character, Ranges that follow
// edits as Word's do, one Selection, and an Application whose ActiveDocument and Selection are that
// document's. Positions are 0-based character offsets, Characters(i) 1-based, as in Word.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Text;

namespace Microsoft.Office.Interop.Word
{
	public class Application
	{
		readonly Document fDocument;

		internal Application(Document document)
		{
			fDocument = document;
		}

		public Document ActiveDocument => fDocument;
		public Selection Selection => fDocument.Selection;
	}

	public class Document
	{
		readonly StringBuilder fText;
		readonly List<CharFormat> fFormats = new List<CharFormat>();
		readonly List<WeakReference<Range>> fRanges = new List<WeakReference<Range>>();
		readonly CharFormat fDefault;

		// text: Word's form, paragraphs ending in "\r", line breaks "\v".
		public Document(string text, string fontName, float fontSize)
		{
			fText = new StringBuilder(text ?? "");
			fDefault = new CharFormat(fontName, fontSize);
			for (int i = 0; i < fText.Length; i++)
				fFormats.Add(fDefault);
			Application = new Application(this);
			Selection = new Selection(this);
		}

		public Application Application { get; }
		internal Selection Selection { get; }
		public WdProtectionType ProtectionType { get; set; } = WdProtectionType.wdNoProtection;
		public Range Content => new Range(this, 0, fText.Length);

		public Range Range(object Start = null, object End = null)
		{
			return new Range(this, Start == null ? 0 : Convert.ToInt32(Start), End == null ? fText.Length : Convert.ToInt32(End));
		}

		internal int Length => fText.Length;

		internal string GetText(int start, int end) => fText.ToString(start, end - start);

		// The format that text typed over [start, end) takes: the first replaced character's, or at a
		// caret the one before it.
		internal CharFormat FormatForInsertion(int start, int end)
		{
			if (start < end)
				return fFormats[start];
			if (start > 0)
				return fFormats[start - 1];
			return fFormats.Count > 0 ? fFormats[0] : fDefault;
		}

		internal void SetFormat(int start, int end, Func<CharFormat, CharFormat> change)
		{
			for (int i = start; i < end; i++)
				fFormats[i] = change(fFormats[i]);
		}

		internal void Track(Range range) => fRanges.Add(new WeakReference<Range>(range));

		// Replaces [start, end) with text; positions after the replaced part move by the change in
		// length, positions inside it go to its start.
		internal void Replace(int start, int end, string text, CharFormat format)
		{
			if (ProtectionType != WdProtectionType.wdNoProtection)
				throw new COMException("This method or property is not available because the document is locked for editing.");
			fText.Remove(start, end - start).Insert(start, text);
			fFormats.RemoveRange(start, end - start);
			for (int i = 0; i < text.Length; i++)
				fFormats.Insert(start, format);
			int delta = text.Length - (end - start);
			fRanges.RemoveAll(w => !w.TryGetTarget(out _));
			foreach (var weak in fRanges)
			{
				if (weak.TryGetTarget(out var range))
					range.SetBounds(Move(range.Start, start, end, delta), Move(range.End, start, end, delta));
			}
		}

		static int Move(int position, int start, int end, int delta)
		{
			if (position <= start)
				return position;
			return position >= end ? position + delta : start;
		}
	}

	internal struct CharFormat
	{
		public CharFormat(string name, float size)
		{
			Name = name;
			Size = size;
		}

		public readonly string Name;
		public readonly float Size;
	}

	public class Range
	{
		readonly Document fDocument;
		int fStart;
		int fEnd;

		internal Range(Document document, int start, int end)
		{
			fDocument = document;
			SetBounds(start, end);
			document.Track(this);
		}

		public int Start
		{
			get => fStart;
			set => SetBounds(value, Math.Max(value, fEnd));
		}

		public int End
		{
			get => fEnd;
			set => SetBounds(Math.Min(fStart, value), value);
		}

		public string Text => fDocument.GetText(fStart, fEnd);
		public Characters Characters => new Characters(fDocument, fStart, fEnd);
		public Font Font => new Font(fDocument, this, null);

		// Moves the start by Count characters (never past the document's ends); returns how far it moved.
		public int MoveStart(object Unit = null, object Count = null)
		{
			if (Unit != null && (WdUnits)Convert.ToInt32(Unit) != WdUnits.wdCharacter)
				throw new ArgumentException("Only wdCharacter is supported", nameof(Unit));
			int old = fStart;
			Start = fStart + (Count == null ? 1 : Convert.ToInt32(Count));
			return fStart - old;
		}

		public void Collapse(object Direction = null)
		{
			if (Direction != null && (WdCollapseDirection)Convert.ToInt32(Direction) == WdCollapseDirection.wdCollapseEnd)
				fStart = fEnd;
			else
				fEnd = fStart;
		}

		public void Select() => fDocument.Selection.SetRange(fStart, fEnd);

		internal void SetBounds(int start, int end)
		{
			fStart = Math.Max(0, Math.Min(start, fDocument.Length));
			fEnd = Math.Max(fStart, Math.Min(end, fDocument.Length));
		}
	}

	public class Selection
	{
		readonly Document fDocument;
		readonly Range fSpan;

		internal Selection(Document document)
		{
			fDocument = document;
			fSpan = new Range(document, 0, 0);
			Typing = document.FormatForInsertion(0, 0);
		}

		// The format that TypeText gives to the text it types.
		internal CharFormat Typing { get; set; }

		public int Start => fSpan.Start;
		public int End => fSpan.End;

		// As in Word, a caret's Text is the character after it.
		public string Text => Start < End ? fDocument.GetText(Start, End) : Start < fDocument.Length ? fDocument.GetText(Start, Start + 1) : "";

		public WdSelectionType Type => Start == End ? WdSelectionType.wdSelectionIP : WdSelectionType.wdSelectionNormal;
		public Range Range => new Range(fDocument, Start, End);
		public Characters Characters => new Characters(fDocument, Start, End);
		public Font Font => new Font(fDocument, fSpan, this);

		public void Collapse(object Direction = null)
		{
			if (Direction != null && (WdCollapseDirection)Convert.ToInt32(Direction) == WdCollapseDirection.wdCollapseEnd)
				SetRange(End, End);
			else
				SetRange(Start, Start);
		}

		// Replaces the selected text (or inserts at the caret) and leaves the caret after the typed text.
		public void TypeText(string Text)
		{
			int start = Start;
			fDocument.Replace(start, End, Text, Typing);
			fSpan.SetBounds(start + Text.Length, start + Text.Length);
		}

		internal void SetRange(int start, int end)
		{
			fSpan.SetBounds(start, end);
			Typing = fDocument.FormatForInsertion(Start, End);
		}
	}

	public class Characters : IEnumerable
	{
		readonly Document fDocument;
		readonly int fStart;
		readonly int fEnd;

		internal Characters(Document document, int start, int end)
		{
			fDocument = document;
			fStart = start;
			fEnd = end;
		}

		public int Count => fEnd - fStart;

		public Range this[int Index]
		{
			get
			{
				if (Index < 1 || Index > Count)
					throw new ArgumentOutOfRangeException(nameof(Index));
				return new Range(fDocument, fStart + Index - 1, fStart + Index);
			}
		}

		public IEnumerator GetEnumerator()
		{
			for (int i = 1; i <= Count; i++)
				yield return this[i];
		}
	}

	// The font of a range's characters (its first character's when read); a selection's font is also
	// the one that its TypeText uses.
	public class Font
	{
		readonly Document fDocument;
		readonly Range fSpan;
		readonly Selection fSelection;

		internal Font(Document document, Range span, Selection selection)
		{
			fDocument = document;
			fSpan = span;
			fSelection = selection;
		}

		public string Name
		{
			get => Current.Name;
			set => Apply(f => new CharFormat(value, f.Size));
		}

		public float Size
		{
			get => Current.Size;
			set => Apply(f => new CharFormat(f.Name, value));
		}

		CharFormat Current => fSelection != null && fSpan.Start == fSpan.End ? fSelection.Typing : fDocument.FormatForInsertion(fSpan.Start, fSpan.End);

		void Apply(Func<CharFormat, CharFormat> change)
		{
			fDocument.SetFormat(fSpan.Start, fSpan.End, change);
			if (fSelection != null)
				fSelection.Typing = change(fSelection.Typing);
		}
	}
}
