/*
 * Builds an HTML page, or plain text, from a collection of sentences, highlighting the word ranges
 * recorded for each sentence. HtmlFactory writes a style block using the two fonts, then a table
 * or plain block, then one section per sentence. For each sentence, SentenceHtml turns every
 * DictSourceInfo range into a pair of start and end TagInfo markers. TagInfoComparer orders those
 * markers, and the sentence text is emitted HTML-encoded between numbered label elements. Both
 * fonts must be assigned before GetAllHtmlText is called, because StartHtml reads them directly.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.ComponentModel;
using System.Drawing;
using System.Net;
#region TAHTMLMaker

namespace Panel.TranslatorAssistantLight
{
	public class WordRange
	{
		private uint fStart;
		private uint fLength;

		public WordRange()
		{
			fStart = 0;
			fLength = 0;
		}

		public WordRange(uint start, uint length)
		{
			fStart = start;
			fLength = length;
		}

		public uint Start
		{
			get { return fStart; }
			set { fStart = value; }
		}

		public uint Length
		{
			get { return fLength; }
			set { fLength = value; }
		}

		/// <summary>
		/// Only start 0 with length 0 counts as empty, so a range at start 0 with length 3 is not
		/// empty.
		/// </summary>
		public bool Empty()
		{
			return ((fStart == 0) && (fLength == 0));
		}
	}

	/// <summary>
	/// Pairs a source range and a target range with further numeric values; HtmlFactory reads only
	/// the two ranges.
	/// </summary>
	public class DictSourceInfo
	{
		private WordRange fSrcRange;
		private WordRange fTrgRange;
		private uint fOwningDictionary;
		private uint fDictWordLen;
		private uint fSrcPOS;
		private uint fTrgPOS;

		public DictSourceInfo(WordRange srcRange, WordRange trgRange, uint owningDictionary, uint dictWordLen, uint srcPOS, uint trgPOS)
		{
			fSrcRange = srcRange;
			fTrgRange = trgRange;
			fOwningDictionary = owningDictionary;
			fDictWordLen = dictWordLen;
			fSrcPOS = srcPOS;
			fTrgPOS = trgPOS;
		}

		public WordRange SourceRange
		{
			get { return fSrcRange; }
		}

		public WordRange TargetRange
		{
			get { return fTrgRange; }
		}

		public uint OwningDictionary
		{
			get { return fOwningDictionary; }
		}

		public uint DictWordLen
		{
			get { return fDictWordLen; }
		}

		public uint SourcePOS
		{
			get { return fSrcPOS; }
		}

		public uint TargetPOS
		{
			get { return fTrgPOS; }
		}
	}

	/// <summary>
	/// BindingList supplies change notifications to data-bound controls; nothing else is added.
	/// </summary>
	public class DictSourceInfoCollection : BindingList<DictSourceInfo>
	{

	}

	/// <summary>
	/// One boundary marker in a sentence: Index is the ordinal of the DictSourceInfo it came from,
	/// Position is a character offset, and StartTag separates an opening from a closing marker.
	/// </summary>
	internal class TagInfo
	{
		private uint fIndex;
		private uint fPosition;
		private bool fStartTag;

		public TagInfo(uint index, uint position, bool startTag)
		{
			fIndex = index;
			fPosition = position;
			fStartTag = startTag;
		}

		public uint Index
		{
			get { return fIndex; }
		}

		public uint Position
		{
			get { return fPosition; }
		}

		public bool StartTag
		{
			get { return fStartTag; }
		}
	}

	/// <summary>
	/// Orders markers by position; at an equal position, closing markers sort before opening ones,
	/// so a word ending at 5 closes before a word starting at 5 opens; markers of the same kind
	/// fall back to ascending Index.
	/// </summary>
	class TagInfoComparer : IComparer<TagInfo>
	{
		public int Compare(TagInfo x, TagInfo y)
		{
			if (x.Position == y.Position)
			{
				if (x.StartTag == y.StartTag)
					return x.Index.CompareTo(y.Index);
				else if (x.StartTag)
					return 1;
				else
					return -1;
			}
			else
				return x.Position.CompareTo(y.Position);
		}
	}

	public class HtmlFactory
	{
		const string kStartHtml = "<HTML>\r\n";
		const string kEndHtml = "</HTML>\r\n";
		const string kStartHead = "<HEAD>\r\n";
		const string kEndHead = "</HEAD>\r\n";
		const string kStartBody = "<BODY>\r\n";
		const string kEndBody = "</BODY>\r\n";
		const string kStartStyle = "<STYLE>\r\n";
		const string kEndStyle = "</STYLE>\r\n";

		const string kStyleDiv = "div {}\r\n";
		const string kStyleBody = "body { margin: 0; overflow:auto; }\r\n";
		const string kStyleTable = "table { text-decoration: none; border-width:1; border-STYLE:solid; border-color:GAINSBORO; }\r\n";
		const string kStyleTH = "th { border-width:1; border-STYLE:solid; border-color:GAINSBORO; width:2%; background-color:'#FFFFFF'; font-family:'ＭＳ 明朝'; }\r\n";
		const string kStyleTD = "td { border-width:1; border-STYLE:solid; border-color:GAINSBORO; }\r\n";
		/// <summary>
		/// The Il and Ss style rules are split around the font family and point size, which
		/// StartHtml inserts from the assigned fonts.
		/// </summary>
		const string kStyleTDIlSrc1 = "td.IlSrc { background-color:'#FFFFEE';font-family:'";
		const string kStyleTDIlSrc2 = "';font-size:";
		const string kStyleTDIlSrc3 = "pt }\r\n";
		const string kStyleTDIlTrg1 = "td.IlTrg { background-color:'#EEFFFF';font-family:'";
		const string kStyleTDIlTrg2 = "';font-size:";
		const string kStyleTDIlTrg3 = "pt }\r\n";
		const string kStyleTDSsSrc1 = "td.SsSrc { background-color:'#FFFFEE';font-family:'";
		const string kStyleTDSsSrc2 = "';font-size:";
		const string kStyleTDSsSrc3 = "pt }\r\n";
		const string kStyleTDSsTrg1 = "td.SsTrg { background-color:'#EEFFFF';font-family:'";
		const string kStyleTDSsTrg2 = "';font-size:";
		const string kStyleTDSsTrg3 = "pt }\r\n";
		const string kStyleLabel = "label { text-decoration: none; }\r\n";

		const string g_wszSentTag1 = "<td id='";
		const string g_wszSentTag6 = "'>";
		const string g_wszSentTag7 = "</div></td>";

		const string g_wszWordTag1 = "<label id='";
		const string g_wszWordTag2 = "'>";
		const string g_wszWordTag3 = "</label>";

		SentenceCollection fSentences;
		Font fSourceFont;
		Font fTargetFont;

		public HtmlFactory(SentenceCollection sentences)
		{
			fSentences = sentences;
		}

		public Font SourceFont
		{
			set { fSourceFont = value; }
		}

		public Font TargetFont
		{
			set { fTargetFont = value; }
		}

		/// <summary>
		/// Output order is head and styles, table opening, one section per sentence with a
		/// zero-based index, then the closing tags; a null font throws here through StartHtml.
		/// </summary>
		public string GetAllHtmlText(HtmlViewType type)
		{
			StringBuilder sb = new StringBuilder(1024 * 20);

			StartHtml(sb);
			StartTable(type, sb);

			int index = 0;
			foreach (SentenceInfo sentence in fSentences)
			{
				SentenceTable(sentence, index++, type, sb);
			}

			EndTable(type, sb);
			EndHtml(sb);

			return (sb.ToString());
		}

		/// <summary>
		/// Only the source-only and target-only views produce text, with sentences concatenated and
		/// no separator; every other view type returns an empty string.
		/// </summary>
		public string GetAllText(HtmlViewType type)
		{
			StringBuilder sb = new StringBuilder(1024 * 20);
			foreach (SentenceInfo sentence in fSentences)
			{
				if (type == HtmlViewType.HtmlViewSourceOnly)
				{
					sb.Append(sentence.SourceSentence);
				}
				else if (type == HtmlViewType.HtmlViewTargetOnly)
				{
					sb.Append(sentence.TargetSentence);
				}
			}

			return (sb.ToString());
		}

		void StartHtml(StringBuilder sb)
		{
			sb.Append(kStartHtml);
			sb.Append(kStartHead);
			sb.Append(kStartStyle);
			sb.Append(kStyleDiv);
			sb.Append(kStyleBody);
			sb.Append(kStyleTable);
			sb.Append(kStyleTH);
			sb.Append(kStyleTD);
			sb.Append(kStyleTDIlSrc1);
			sb.Append(fSourceFont.FontFamily.Name);
			sb.Append(kStyleTDIlSrc2);
			sb.Append(fSourceFont.SizeInPoints.ToString());
			sb.Append(kStyleTDIlSrc3);
			sb.Append(kStyleTDIlTrg1);
			sb.Append(fTargetFont.FontFamily.Name);
			sb.Append(kStyleTDIlTrg2);
			sb.Append(fTargetFont.SizeInPoints.ToString());
			sb.Append(kStyleTDIlTrg3);
			sb.Append(kStyleTDSsSrc1);
			sb.Append(fSourceFont.FontFamily.Name);
			sb.Append(kStyleTDSsSrc2);
			sb.Append(fSourceFont.SizeInPoints.ToString());
			sb.Append(kStyleTDSsSrc3);
			sb.Append(kStyleTDSsTrg1);
			sb.Append(fTargetFont.FontFamily.Name);
			sb.Append(kStyleTDSsTrg2);
			sb.Append(fTargetFont.SizeInPoints.ToString());
			sb.Append(kStyleTDSsTrg3);
			sb.Append(kStyleLabel);
			sb.Append(kEndStyle);
			sb.Append(kEndHead);
			sb.Append(kStartBody);
		}

		void EndHtml(StringBuilder sb)
		{
			sb.Append(kEndBody);
			sb.Append(kEndHtml);
		}

		/// <summary>
		/// Side-by-side uses three columns (number, source, target); interlinear uses one, because
		/// source and target go on separate rows.
		/// </summary>
		void StartTable(HtmlViewType type, StringBuilder sb)
		{
			if (type == HtmlViewType.HtmlViewSideBySide)
			{
				sb.Append("<table cols=3>");
			}
			else if (type == HtmlViewType.HtmlViewInterlinear)
			{
				sb.Append("<table cols=1>");
			}
			else if ((type == HtmlViewType.HtmlViewSourceOnly) ||
			         (type == HtmlViewType.HtmlViewTargetOnly)) 
			{
				sb.Append("<pri>");
			}
		}

		/// <summary>
		/// Any type other than side-by-side or interlinear gets the closing tag for the block
		/// StartTable opens in the source-only and target-only cases.
		/// </summary>
		void EndTable(HtmlViewType type, StringBuilder sb)
		{
			if ((type == HtmlViewType.HtmlViewSideBySide) ||
				(type == HtmlViewType.HtmlViewInterlinear))
			{
				sb.Append("</table>");
			}
			else
			{
				sb.Append("</pri>");
			}
		}

		/// <summary>
		/// The calls run in a fixed order: open the row, source cell, interlinear row break, target
		/// cell, close. Reordering them would put cells in the wrong row. The single-language views
		/// write encoded plain text without word labels.
		/// </summary>
		void SentenceTable(SentenceInfo sentence, int index, HtmlViewType type, StringBuilder sb)
		{
			StartSentence(index, type, sb);
			if (type != HtmlViewType.HtmlViewTargetOnly)
			{
				if (type != HtmlViewType.HtmlViewSourceOnly)
				{
					SourceHtml(sentence, index, type, sb);
				}
				else
				{
					sb.Append(WebUtility.HtmlEncode(sentence.SourceSentence));
				}
			}

			SeparateSentence(index, type, sb);

			switch (type)
			{
				case HtmlViewType.HtmlViewSourceOnly:
					break;
				case HtmlViewType.HtmlViewTargetOnly:
					sb.Append(WebUtility.HtmlEncode(sentence.TargetSentence));
					break;
				default:
					TargetHtml(sentence, index, type, sb);
					break;
			}

			EndSentence(type, sb);
		}

		void StartSentence(int index, HtmlViewType type, StringBuilder sb)
		{
			if ((type != HtmlViewType.HtmlViewSourceOnly) &&
			     (type != HtmlViewType.HtmlViewTargetOnly))
			{
				// Row ids are 'S' plus the zero-based index, while the visible header shows index
				// + 1, so sentence 0 gets id S0 and is displayed as 1.
				sb.Append("<tbody id='G'>");
				sb.Append("<tr id='S");
				sb.Append(index.ToString());
				sb.Append("'>");

				// In interlinear view the number header spans the source row and the target row
				// that SeparateSentence opens.
				if (type == HtmlViewType.HtmlViewInterlinear)
				{
					sb.Append("<th rowspan='2'><div>");
				}
				else
				{
					sb.Append("<th rowspan='1'><div>");
				}

				sb.Append((index + 1).ToString());
				sb.Append("</div></th>");
			}
		}

		void SeparateSentence(int index, HtmlViewType type, StringBuilder sb)
		{
			// Closes the source row and opens the target row with the same 'S' id, so both rows of
			// a sentence share one id.
			if (type == HtmlViewType.HtmlViewInterlinear)
			{
				sb.Append("</tr><tr id='S");
				sb.Append(index.ToString());
				sb.Append("'>");
			}
		}

		void EndSentence(HtmlViewType type, StringBuilder sb)
		{
			if ((type != HtmlViewType.HtmlViewSourceOnly) &&
			     (type != HtmlViewType.HtmlViewTargetOnly))
			{
				sb.Append("</tr>");
				sb.Append("</tbody>");
			}
		}

		/// <summary>
		/// The cell id is 'E' for every source cell; the class picks the Ss or Il style whose font
		/// was written in StartHtml.
		/// </summary>
		void SourceHtml(SentenceInfo sentence, int index, HtmlViewType type, StringBuilder sb)
		{
			sb.Append(g_wszSentTag1);
			sb.Append("E");
			sb.Append("' class='");
			if (type == HtmlViewType.HtmlViewSideBySide)
				sb.Append("SsSrc");
			else
				sb.Append("IlSrc");
			sb.Append("'>");
			sb.Append("<div>");
			SentenceHtml(sentence, true, sb);
			sb.Append(g_wszSentTag7);
		}

		/// <summary>
		/// Mirrors SourceHtml for the target side, with cell id 'J' and the Trg style classes.
		/// </summary>
		void TargetHtml(SentenceInfo sentence, int index, HtmlViewType type, StringBuilder sb)
		{
			sb.Append(g_wszSentTag1);
			sb.Append("J");
			sb.Append("' class='");
			if (type == HtmlViewType.HtmlViewSideBySide)
				sb.Append("SsTrg");
			else
				sb.Append("IlTrg");
			sb.Append("'>");
			sb.Append("<div>");

			SentenceHtml(sentence, false, sb);
			sb.Append(g_wszSentTag7);
		}

		/// <summary>
		/// Every range yields a start marker at Start and an end marker at Start + Length, with the
		/// shared index count. Example: text "abcdef" with one range (1, 2) gives markers at 1 and
		/// 3 and outputs a&lt;label id='0'&gt;bc&lt;/label&gt;def.
		/// </summary>
		void SentenceHtml(SentenceInfo sentence, bool bSrc, StringBuilder sb)
		{
			List<TagInfo> tagInfo = new List<TagInfo>();
			uint count = 0;

			foreach (DictSourceInfo info in sentence.DictSourceInfos)
			{
				if (bSrc)
				{
					tagInfo.Add(new TagInfo(count, info.SourceRange.Start, true));
					tagInfo.Add(new TagInfo(count, info.SourceRange.Start + info.SourceRange.Length, false));
				}
				else
				{
					tagInfo.Add(new TagInfo(count, info.TargetRange.Start, true));
					tagInfo.Add(new TagInfo(count, info.TargetRange.Start + info.TargetRange.Length, false));
				}

				count++;
			}

			tagInfo.Sort(new TagInfoComparer());

			// A null sentence is treated as empty text. Marker positions must not exceed the text
			// length, or Substring throws ArgumentOutOfRangeException.
			string text = (bSrc ? sentence.SourceSentence : sentence.TargetSentence) ?? string.Empty;
			StringBuilder sb2 = new StringBuilder(2048);
			int nPos = 0;
			foreach (TagInfo tag in tagInfo)
			{
				int nTagPos = (int)tag.Position;
				// The text position only moves forward. Markers at the same position, such as a
				// zero-length range, are written back to back with no text between them.
				if (nTagPos > nPos)
				{
					sb2.Append(WebUtility.HtmlEncode(text.Substring(nPos, nTagPos - nPos)));
					nPos = nTagPos;
				}
				sb2.Append(WordTag(tag));
			}
			// Writes whatever text follows the last marker, or the whole sentence when there are
			// no ranges.
			sb2.Append(WebUtility.HtmlEncode(text.Substring(nPos)));

			sb.Append(sb2.ToString());
		}

		/// <summary>
		/// Opening markers become a label whose id is the range ordinal; closing markers become a
		/// bare closing label, so pairing depends on the sorted order.
		/// </summary>
		string WordTag(TagInfo tagInfo)
		{
			StringBuilder sb = new StringBuilder(256);
			if (tagInfo.StartTag)
			{
				sb.Append(g_wszWordTag1);
				sb.Append(tagInfo.Index.ToString());
				sb.Append("'>");
			}
			else
			{
				sb.Append(g_wszWordTag3);
			}

			return sb.ToString();
		}
	}
}
#endregion
