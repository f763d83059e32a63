/*
 * Checks the HTML that HtmlFactory builds for two sentences. The side-by-side and interlinear
 * views number the rows and wrap each dictionary span in a label whose id pairs a source span with
 * its target span. The source-only and target-only views join the escaped text with no labels.
 */
using System.Drawing;
using Panel.TranslatorAssistantLight;
using Xunit;

namespace TranslatorViewer.Tests
{
	/// <summary>The four HTML views of translated sentences with dictionary spans.</summary>
	public class HtmlFactoryTests
	{
		/// <summary>
		/// WordRange is start and length. Span 0 covers "ab" and "yz", span 1 covers "&amp;c" and
		/// "x&lt;". Labels follow each text's own order, so the target begins with id 1, and the
		/// text inside labels is HTML-escaped.
		/// </summary>
		const string Src0 = "<label id='0'>ab</label><label id='1'>&amp;c</label>";
		const string Trg0 = "<label id='1'>x&lt;</label><label id='0'>yz</label>";

		/// <summary>
		/// Builds the sentences and fonts and checks that the target cell style takes the target
		/// font's name and size. It returns only the text between the opening BODY line and
		/// "&lt;/BODY&gt;".
		/// </summary>
		static string Body(HtmlViewType type)
		{
			SentenceCollection sentences = new SentenceCollection();
			SentenceInfo first = new SentenceInfo("ab&c", "x<yz");
			first.DictSourceInfos.Add(new DictSourceInfo(new WordRange(0, 2), new WordRange(2, 2), 1, 2, 0, 0));
			first.DictSourceInfos.Add(new DictSourceInfo(new WordRange(2, 2), new WordRange(0, 2), 1, 2, 0, 0));
			sentences.Add(first);
			sentences.Add(new SentenceInfo("Hi.", "Yo."));
			HtmlFactory factory = new HtmlFactory(sentences);
			factory.SourceFont = new Font("DejaVu Sans", 10);
			factory.TargetFont = new Font("DejaVu Serif", 12);
			string html = factory.GetAllHtmlText(type);
			Assert.Contains("td.SsTrg { background-color:'#EEFFFF';font-family:'DejaVu Serif';font-size:12pt }", html);
			// 8 is the length of "<BODY>\r\n", so the body starts right after that line break.
			int body = html.IndexOf("<BODY>\r\n") + 8;
			return html.Substring(body, html.IndexOf("</BODY>") - body);
		}

		[Fact]
		public void SideBySideNumbersRowsAndLabelsSpans()
		{
			Assert.Equal("<table cols=3>"
				+ "<tbody id='G'><tr id='S0'><th rowspan='1'><div>1</div></th><td id='E' class='SsSrc'><div>" + Src0 + "</div></td>"
				+ "<td id='J' class='SsTrg'><div>" + Trg0 + "</div></td></tr></tbody>"
				+ "<tbody id='G'><tr id='S1'><th rowspan='1'><div>2</div></th><td id='E' class='SsSrc'><div>Hi.</div></td>"
				+ "<td id='J' class='SsTrg'><div>Yo.</div></td></tr></tbody></table>", Body(HtmlViewType.HtmlViewSideBySide));
		}

		[Fact]
		public void InterlinearStacksSourceOverTarget()
		{
			Assert.Equal("<table cols=1>"
				+ "<tbody id='G'><tr id='S0'><th rowspan='2'><div>1</div></th><td id='E' class='IlSrc'><div>" + Src0 + "</div></td>"
				+ "</tr><tr id='S0'><td id='J' class='IlTrg'><div>" + Trg0 + "</div></td></tr></tbody>"
				+ "<tbody id='G'><tr id='S1'><th rowspan='2'><div>2</div></th><td id='E' class='IlSrc'><div>Hi.</div></td>"
				+ "</tr><tr id='S1'><td id='J' class='IlTrg'><div>Yo.</div></td></tr></tbody></table>", Body(HtmlViewType.HtmlViewInterlinear));
		}

		[Fact]
		public void SingleSideViewsAreEscapedTextWithoutLabels()
		{
			// The sentences are joined with no separator, and & and < are escaped.
			Assert.Equal("<pri>ab&amp;cHi.</pri>", Body(HtmlViewType.HtmlViewSourceOnly));
			Assert.Equal("<pri>x&lt;yzYo.</pri>", Body(HtmlViewType.HtmlViewTargetOnly));
		}
	}
}
