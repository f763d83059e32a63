/*
 * Hosts a translation viewer window that takes source text from the toolbar, drag and drop, key
 * shortcuts or a launch command, and starts a Translator on it. The Translator and HtmlFactory
 * share one SentenceCollection, and the binding source also watches it, so every change to it
 * rebuilds the target-only text shown in txTarget. Language pair and style are kept in fields,
 * applied to the shared helper object, mirrored in two toolbar menus and saved to user settings on
 * close. Two registry watchers reapply style names and fonts when they change. Clicking a word
 * label in a browser view highlights every element in its sentence container that carries the same
 * Id.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Windows.Forms;
using LVXHELPERLib;
using DalleTia.Interfaces;
using FILTERLANGUAGESLib;

namespace Panel.TranslatorAssistantLight
{
	public partial class TranslationAssistantLightForm : Form, IKoryaAppletInterface
	{
		#region FIELDS
		/// <summary>
		/// Pixel width that the style button caption may take before MakeUIString cuts it and adds
		/// an ellipsis.
		/// </summary>
		const int kMaxStyleNameWidth = 100;

		/// <summary>
		/// Shared helper handed to the menu, module info and translator built in the constructor;
		/// the pair, style, font and style-name queries all go through it.
		/// </summary>
		private XlateHelperClass fXlateHelper;
		private FilterLanguagePairClass m_filterLPairClass;
		private DalleTia.TSLanguagePairMenu.TSLanguagePairMenuClass fLanguagePairMenu = null;
		private DalleTia.Controls.WebTranslatorHelper fWebTranslatorHelper = null;
		private DalleTia.Interfaces.ModuleInfo fModuleInfo = null;
		/// <summary>
		/// Default pair, used only until LoadSettings or the filtering-language scan in
		/// MainForm_Load overwrites it.
		/// </summary>
		private String fCurrentLanguagePair = "English to Japanese";
		private String fCurrentStyleName = "";
		private SentenceCollection fSentences;
		private Translator fTranslator;
		private HtmlFactory fHtmlFactory;
		private TabPage fActiveTabPage;
		private HtmlElementCollection fSentenceElements;
		/// <summary>
		/// Set when a sentence container is found, but no member shown here reads it back.
		/// </summary>
		private string fSentenceIndex;
		/// <summary>
		/// Id of the clicked word; ChangeColor recolors every element in fSentenceElements whose Id
		/// equals this value.
		/// </summary>
		private string fWordIndex;
		/// <summary>
		/// Internal style names for the current pair. Entry i of this array and entry i of
		/// m_uiStyles describe the same style, so both must be refilled together.
		/// </summary>
		private System.Array m_styles;
		private System.Array m_uiStyles;
		/// <summary>
		/// Stays false until LoadGuidanceScenario has built the guidance scenarios once.
		/// </summary>
		private bool bLoadedScenario;

		#endregion

		/// <summary>
		/// The helper is created first because the menu, module info and translator all take it.
		/// Translator and HtmlFactory get the same fSentences instance, so HtmlFactory renders
		/// whatever the translator puts there.
		/// </summary>
		public TranslationAssistantLightForm()
		{
			InitializeComponent();

			fXlateHelper = new XlateHelperClass();
			fLanguagePairMenu = new DalleTia.TSLanguagePairMenu.TSLanguagePairMenuClass(fXlateHelper);
			fWebTranslatorHelper = new DalleTia.Controls.WebTranslatorHelper();
			fModuleInfo = new DalleTia.Interfaces.ModuleInfo(fXlateHelper);

			fSentences = new SentenceCollection();
			fTranslator = new Translator(fXlateHelper, fSentences);
			fHtmlFactory = new HtmlFactory(fSentences);
			
			// This default tab is replaced by LoadSettings during Load.
			fActiveTabPage = tabPageInterlinear;
			tabViewer.SelectedTab = fActiveTabPage;
		}


		private void MainForm_Load(object sender, EventArgs e)
		{			
			// Settings are loaded before the menus are built, so SetupPairMenu and SetPair use the
			// stored pair. The filtering-language scan below can still replace that pair.
			LoadSettings();
			AdjustFormPosition(this);

			m_filterLPairClass = new FilterLanguagePairClass();
			// Uses the first filtering language that is not Japanese as the source side. For
			// example, ["Japanese", "English"] skips index 0 and gives "English to Japanese". When
			// the filter returns null, the pair from settings stays.
			Array filterableLanguages = (Array)m_filterLPairClass.GetFilteringLanguages();
			if (filterableLanguages != null)
			{
				string srcLanguage = (string)filterableLanguages.GetValue(0);
				int srcLanguageCount = 1;
				while (srcLanguage == "Japanese")
				{
					if (filterableLanguages.Length > srcLanguageCount)
					{
						srcLanguage = (string)filterableLanguages.GetValue(srcLanguageCount);
						srcLanguageCount++;
					}
					else
					{
						break;
					}
				}
				fCurrentLanguagePair = srcLanguage + " to Japanese";
			}

			// Order matters: the pair menu is built, the pair is forced (which rebuilds the style
			// list), and then the style is forced. Only after that is the binding pointed at the
			// sentence collection.
			SetupPairMenu();
			SetPair(fCurrentLanguagePair, true);
			SetStyle(fCurrentStyleName, true);
			bindingSentences.DataSource = fSentences;

			ResizeForm();

			// The watchers start last, so their handlers only rerun SetPair, FontSettings and
			// ResetTabContent after the pair, style and fonts are already in place.
			styleNameWatcher.RegistryChanged += new EventHandler(styleNameWatcher_RegistryChanged);
			styleNameWatcher.Start(this);

			fontWatcher.RegistryChanged += new EventHandler(fontWatcher_RegistryChanged);
			fontWatcher.Start(this);
		}

		/// <summary>
		/// Moves the form back inside the working area of its screen without resizing it. For
		/// example, with working-area bottom 1040 and form bottom 1100, Y goes up by 60. The top
		/// and left checks run last, so a form taller or wider than the screen ends up aligned to
		/// the top and left edges.
		/// </summary>
		public void AdjustFormPosition(Form f)
		{
			Rectangle frameRect = f.Bounds;
			Screen s = Screen.FromRectangle(frameRect);
			if (s != null)
			{
				Rectangle wa = s.WorkingArea;
				if (frameRect.Bottom > wa.Bottom)
				{
					frameRect.Y -= frameRect.Bottom - wa.Bottom;
				}
				if (frameRect.Right > wa.Right)
				{
					frameRect.X -= frameRect.Right - wa.Right;
				}
				if (frameRect.Top < wa.Top)
				{
					frameRect.Y += (wa.Top - frameRect.Top);
				}
				if (frameRect.Left < wa.Left)
				{
					frameRect.X += (wa.Left - frameRect.Left);
				}
			}
			f.Bounds = frameRect;
		}

		#region LaunchParametersProcess

		#region IKoryaAppletInterface メンバ

		void IKoryaAppletInterface.SetCommandParam(int lCommand, string strCommand, string strLanguagePair, string strStyleName)
		{
			SetCommandParam(lCommand, strCommand, strLanguagePair, strStyleName);
		}

		#endregion

		/// <summary>
		/// 引数を渡して起動したときのコマンドパラメタの設定 
		/// </summary>
		/// <param name="lCommand"> 変更コマンド </param>
		/// <param name="strCommand"> 選択文字列 </param>
		/// <param name="strLanguagePair"> 言語ペア </param>
		/// <param name="strStyleName"> 翻訳スタイル </param>
		/// <returns> なし </returns>
		public void SetCommandParam(int lCommand, String strCommand, String strLanguagePair, String strStyleName)
		{
			// Setting TopMost to true and then back to its saved value leaves the flag as it was,
			// while the window is raised above non-topmost windows when a command arrives.
			bool topMost = this.TopMost;	 // hack for XFFFFFFFF
			if (this.TopMost != true)		 // hack for XFFFFFFFF
			{								 // hack for XFFFFFFFF
				this.TopMost = true;			 // hack for XFFFFFFFF
			}								 // hack for XFFFFFFFF
			this.TopMost = topMost;		 // hack for XFFFFFFFF

			// Nothing happens without a language pair. The style is applied even when empty, and a
			// translation starts only for non-empty command text.
			if (strLanguagePair != null && strLanguagePair != "")
			{
				SetPair(strLanguagePair, false);
				SetStyle(strStyleName, false);

				if (strCommand != null && strCommand != "")
				{
					DoTranslation(strCommand);
				}
			}
		}

		#endregion

		#region WindowManagement
		
		private void MainForm_FormClosing(object sender, FormClosingEventArgs e)
		{
			// The watchers are detached and stopped before SaveSettings, so a registry change
			// during shutdown cannot run SetPair or FontSettings on a closing form.
			fontWatcher.RegistryChanged -= new EventHandler(fontWatcher_RegistryChanged);
			fontWatcher.Stop();

			styleNameWatcher.RegistryChanged -= new EventHandler(styleNameWatcher_RegistryChanged);
			styleNameWatcher.Stop();

			SaveSettings();
		}

		private void LoadSettings()
		{
			// Reload rereads the stored settings first, so values last saved by another instance
			// are used instead of this process's cached copy.
			global::Panel.TranslatorAssistantLight.Properties.Settings.Default.Reload();
			this.Location = global::Panel.TranslatorAssistantLight.Properties.Settings.Default.MainFormLocation;
			this.Size = global::Panel.TranslatorAssistantLight.Properties.Settings.Default.MainFormSize;
			// Stored tab index 2 means side-by-side, 3 means interlinear and any other value means
			// the target-only tab. These match the TabIndex values of the pages and the 1/2/3
			// written by SaveSettings.
			this.fActiveTabPage =
				(global::Panel.TranslatorAssistantLight.Properties.Settings.Default.CurrentTabPageIndex == 2)
				? this.tabPageSideBySide
				: (global::Panel.TranslatorAssistantLight.Properties.Settings.Default.CurrentTabPageIndex == 3)
					? this.tabPageInterlinear
					: this.tabPageTarget;
			fCurrentLanguagePair = global::Panel.TranslatorAssistantLight.Properties.Settings.Default.CurrentLanguagePair;
			fCurrentStyleName = global::Panel.TranslatorAssistantLight.Properties.Settings.Default.CurrentStyleName;
		}

		private void SaveSettings()
		{
			global::Panel.TranslatorAssistantLight.Properties.Settings.Default.CurrentLanguagePair = fCurrentLanguagePair;
			global::Panel.TranslatorAssistantLight.Properties.Settings.Default.CurrentStyleName = fCurrentStyleName;
			global::Panel.TranslatorAssistantLight.Properties.Settings.Default.CurrentTabPageIndex =
				(this.fActiveTabPage.Equals(this.tabPageSideBySide))
				? 2 : (fActiveTabPage.Equals(this.tabPageInterlinear))
					? 3 : 1;

			// When the form is minimized or maximized, RestoreBounds is saved, so the next start
			// opens at the normal size and position.
			if (this.WindowState == FormWindowState.Normal)
			{
				global::Panel.TranslatorAssistantLight.Properties.Settings.Default.MainFormLocation = this.Location;
				global::Panel.TranslatorAssistantLight.Properties.Settings.Default.MainFormSize = this.Size;
			}
			else
			{
				global::Panel.TranslatorAssistantLight.Properties.Settings.Default.MainFormLocation = this.RestoreBounds.Location;
				global::Panel.TranslatorAssistantLight.Properties.Settings.Default.MainFormSize = this.RestoreBounds.Size;
			}
			global::Panel.TranslatorAssistantLight.Properties.Settings.Default.Save();
		}

		private void MainForm_Resize(object sender, EventArgs e)
		{
			ResizeForm();
		}

		/// <summary>
		/// Fits the progress bar to the form width minus scrollbar, strip offset, strip margin,
		/// both frame borders and 10 more pixels. For example, 17 + 0 + 4 + 2×3 = 27 on a 492-pixel
		/// form gives a bar width of 492 − 27 − 10 = 455.
		/// </summary>
		private void ResizeForm()
		{
			int width = SystemInformation.VerticalScrollBarWidth
				+ statusStrip.Location.X + statusStrip.Margin.Horizontal
				+ SystemInformation.FixedFrameBorderSize.Width * 2;
			this.progressTranslation.Width = this.Width - width 
				- 10 ;  // ステータスバーの幅からラベルの幅を引いた値 
		}
		#endregion

		#region ToolStrip: FontSettings
		/// <summary>
		/// Fonts are reread only when the watched font registry key changes. The target text is
		/// then rebuilt so the new fonts are used.
		/// </summary>
		private void fontWatcher_RegistryChanged(object sender, EventArgs e)
		{
			FontSettings();
			ResetTabContent();
		}

		/// <summary>
		/// Builds new fonts from the font names and sizes the helper returns for the current pair.
		/// It then passes those same Font objects to HtmlFactory so the HTML views match the text
		/// boxes.
		/// </summary>
		private void FontSettings()
		{
			int srccp, trgcp;
			fXlateHelper.GetNeedCodePage(fCurrentLanguagePair, out srccp, out trgcp);

			string srcName, trgName;
			int srcSize, trgSize;
			fXlateHelper.GetAppFontInfo(fCurrentLanguagePair, out srcName, out trgName, out srcSize, out trgSize);

			txSource.Font = new Font(srcName, srcSize);
			txTarget.Font = new Font(trgName, trgSize);
			fHtmlFactory.SourceFont = txSource.Font;
			fHtmlFactory.TargetFont = txTarget.Font;
		}
		#endregion

		#region ToolStrip: LanguagePair/Style

		/// <summary>
		/// 言語ペアに応じて翻訳モードメニューを動的生成する 
		/// </summary>
		/// <returns></returns> 
		private void SetupPairMenu()
		{
			fLanguagePairMenu.SetupPairMenu(btLanguagePair, new EventHandler(this.toolButtonLanguagePairMenu_Click)
				, false // showPath 
				, fCurrentLanguagePair);
		}

		/// <summary>
		/// Handler added to each pair menu item by SetupPairMenu; the menu object maps the clicked
		/// item back to its pair string.
		/// </summary>
		private void toolButtonLanguagePairMenu_Click(object sender, EventArgs e)
		{
			String newPair = fLanguagePairMenu.ClickedLanguagePair(sender);
			SetPair(newPair, false);
		}

		/// <summary>
		/// Runs only when the pair changes or forceUpdate is set. A style that the new pair does
		/// not offer is reset to "" before the style menu is rebuilt and the style is forced. The
		/// return value is always true.
		/// </summary>
		private bool SetPair(String pair, bool forceUpdate)
		{
			if (fCurrentLanguagePair != pair || forceUpdate)
			{
				fCurrentLanguagePair = pair;
				fLanguagePairMenu.CurrentLanguagePair = pair;

				object prefsNames = fXlateHelper.GetPrefsNames(fCurrentLanguagePair);
				m_styles = (System.Array)prefsNames;
				System.Collections.ArrayList list = new System.Collections.ArrayList(m_styles.Length);
				list.AddRange(m_styles);
				if (!list.Contains(fCurrentStyleName))
				{
					fCurrentStyleName = "";
				}
				// The display names are fetched for the same prefsNames array, which keeps them
				// index-aligned with m_styles.
				m_uiStyles = (System.Array)fXlateHelper.GetUIPrefsNames2(fCurrentLanguagePair, prefsNames);
				SetupStyleMenu(fCurrentLanguagePair);
				SetStyle(fCurrentStyleName, true);
			}
			return true;
		}

		/// <summary>
		///	言語ペアに応じて翻訳スタイルメニューを動的生成する 
		/// </summary>
		/// <returns></returns> 
		private void SetupStyleMenu(String pair)
		{
			int separatorIndex = 0;
			for (; separatorIndex < btTranslateStyle.DropDownItems.Count; separatorIndex++)
			{
				ToolStripItem item = btTranslateStyle.DropDownItems[separatorIndex];
				if (item is ToolStripSeparator)
				{
					break;
				}
			}
			for (int i = 0; i < separatorIndex; i++)
			{
				btTranslateStyle.DropDownItems.RemoveAt(0);
			}

			for (int i = 0; i < m_styles.Length; i++)
			{
				ToolStripMenuItem mi = new ToolStripMenuItem();
				mi.Text = (string)m_uiStyles.GetValue(i);
				// Tag holds the internal style name; TranslateStyle_Click and SetStyle compare
				// against Tag, not the display text.
				mi.Tag = m_styles.GetValue(i);
				mi.Click += new EventHandler(this.TranslateStyle_Click);
				btTranslateStyle.DropDownItems.Insert(i, mi);
			}
		}

		private void TranslateStyle_Click(object sender, EventArgs e)
		{
			ToolStripItem aSelectedItem = (ToolStripItem)sender;
			String newStyle = (String)aSelectedItem.Tag;
			SetStyle(newStyle, false);
		}

		/// <summary>
		/// A change under the watched style-name key forces SetPair, which refetches the style
		/// names and rebuilds the style menu for the current pair.
		/// </summary>
		private void styleNameWatcher_RegistryChanged(object sender, EventArgs e)
		{
			SetPair(fCurrentLanguagePair, true);
		}

		/// <summary>
		/// Sends pair and style to the helper, reapplies fonts, sets the shortened display name as
		/// the button caption and checks the matching menu item. An empty display name falls back
		/// to the internal name.
		/// </summary>
		private bool SetStyle(String style, bool forceUpdate)
		{
			if (fCurrentStyleName != style || forceUpdate)
			{
				fCurrentStyleName = style;
				fXlateHelper.SetEnginePairAndPrefs(fCurrentLanguagePair, fCurrentStyleName);
				FontSettings();
				string uiStyle = GetUIStyle(fCurrentStyleName);
				if (uiStyle == string.Empty)
				{
					uiStyle = fCurrentStyleName;
				}
				btTranslateStyle.Text = MakeUIString(uiStyle, btTranslateStyle.Font, kMaxStyleNameWidth);
				// The loop stops at the separator, so the ToolStripMenuItem cast only meets the
				// style items inserted by SetupStyleMenu.
				foreach (ToolStripItem item in btTranslateStyle.DropDownItems)
				{
					if (item is ToolStripSeparator)
					{
						break;
					}
					ToolStripMenuItem mItem = (ToolStripMenuItem)item;
					if ((string)mItem.Tag == fCurrentStyleName)
					{
						mItem.Checked = true;
					}
					else
					{
						mItem.Checked = false;
					}
				}
			}
			return true;
		}

		/// <summary>
		/// メニュー/ツールバーボタンに表示する文字列を、描画幅によって省略して返す。
		/// </summary>
		/// <param name="original">表示したい文字列</param>
		/// <param name="font">描画するフォント</param>
		/// <param name="width">描画可能な文字列の幅</param>
		/// <returns>省略した場合は末尾に省略記号を付加した文字列が返る</returns>
		private string MakeUIString(string original, Font font, int width)
		{
			StringBuilder linebuf = new StringBuilder(original);
			// Graphics from CreateGraphics must be disposed; that happens before the return.
			Graphics graph = this.CreateGraphics();
			graph.PageUnit = GraphicsUnit.Pixel;
			SizeF sz;
			sz = graph.MeasureString(original, font);
			if (sz.Width > width && linebuf.Length > 0)
			{
				SizeF szEllipsis;
				szEllipsis = graph.MeasureString("...", font);
				while (linebuf.Length > 0)
				{
					linebuf.Remove(linebuf.Length - 1, 1);
					sz = graph.MeasureString(linebuf.ToString(), font);
					if (sz.Width < width - szEllipsis.Width)
					{
						break;
					}
				}
				linebuf.Append("...");
			}
			graph.Dispose();
			return linebuf.ToString();
		}

		/// <summary>
		/// Linear search over the parallel arrays. It returns string.Empty when the style is not
		/// found, and SetStyle then shows the internal name.
		/// </summary>
		private string GetUIStyle(string style)
		{
			for (int i = 0; i < m_styles.Length; i++)
			{
				string styleName = (string)m_styles.GetValue(i);
				if (styleName == style)
				{
					return (string)m_uiStyles.GetValue(i);
				}
			}
			return string.Empty;
		}

		#endregion

		#region ToolStrip: StyleManager

		private void Style_StyleManager_Click(object sender, EventArgs e)
		{
			StyleManagerCommand();
		}

		private void StyleManagerCommand()
		{
			if (fXlateHelper != null)
			{
				// The window handle is passed as a 32-bit int for the helper's parameter.
				fXlateHelper.ShowTranslationStyleManager(
					this.Handle.ToInt32(),	// hack for XFFFFFFFF
					0,	// hack for XFFFFFFFF
					fCurrentLanguagePair,
					fCurrentStyleName);
			}
		}

		#endregion

		#region ToolStrip: Translate

		private void btTranslate_Click(object sender, EventArgs e)
		{
			// CanUndo is true only while txSource has been edited since DoTranslation last called
			// ClearUndo. Edited text is translated as typed; otherwise the source side of the
			// current sentences is translated again.
			if (txSource.CanUndo)
			{
				// for text editor mode
				DoTranslation(txSource.Text);
			}
			else
			{
				// for reTranslation
				DoTranslation(fHtmlFactory.GetAllText(HtmlViewType.HtmlViewSourceOnly));
			}
		}

		/// <summary>
		/// Does nothing for empty text or while a translation runs. Passing null would throw, so
		/// callers check for null first.
		/// </summary>
		private void DoTranslation(string sourceText)
		{
			if (sourceText.Length > 0 && !fTranslator.Translating)
			{
				try
				{
					// Clearing undo here is what lets btTranslate_Click and
					// tabViewer_SelectedIndexChanged tell later edits from already-translated
					// text.
					txSource.ClearUndo();
					btLanguagePair.Enabled = false;
					btTranslateStyle.Enabled = false;
					btTranslate.Visible = false;
					btStopTranslation.Visible = true;
					btLoadEditor.Enabled = false;
					btPrintEtc.Enabled = false;
					progressTranslation.Visible = true;
					progressTranslation.Value = 0;
					progressTranslation.Step = 1;
					// The maximum is the character count, and progress events add consumed input
					// to Value. A 200-character source therefore fills the bar after 200 consumed
					// characters.
					progressTranslation.Maximum = sourceText.Length;

					// The handler is attached before StartTranslation so no early progress event
					// is missed. Each attach is matched by one detach, either on Done or in the
					// catch below; otherwise handlers would pile up and each event would count
					// more than once.
					fTranslator.TranslationProgressEvent += new EventHandler<TranslationProgressEventArgs>(fTranslator_TranslationProgressEvent);
					fTranslator.StartTranslation(fCurrentLanguagePair, fCurrentStyleName, sourceText);
					tabViewer.SelectedTab = fActiveTabPage;
				}
				catch
				{
					fTranslator.TranslationProgressEvent -= new EventHandler<TranslationProgressEventArgs>(fTranslator_TranslationProgressEvent);
					progressTranslation.Visible = false;
					btLanguagePair.Enabled = true;
					btTranslateStyle.Enabled = true;
					btTranslate.Visible = true;
					btStopTranslation.Visible = false;
					btLoadEditor.Enabled = true;
					btPrintEtc.Enabled = true;
				}
			}
		}

		private void fTranslator_TranslationProgressEvent(object sender, TranslationProgressEventArgs e)
		{
			// On Done the handler detaches itself and re-enables the controls that DoTranslation
			// disabled.
			if (e.Done)
			{
				fTranslator.TranslationProgressEvent -= new EventHandler<TranslationProgressEventArgs>(fTranslator_TranslationProgressEvent);
				progressTranslation.Visible = false;
				btLanguagePair.Enabled = true;
				btTranslateStyle.Enabled = true;
				btTranslate.Visible = true;
				btStopTranslation.Visible = false;
				btLoadEditor.Enabled = true;
				btPrintEtc.Enabled = true;
			}
			else
			{
				progressTranslation.Value += e.ConsumedInput;
			}
		}

		private void btStopTranslation_Click(object sender, EventArgs e)
		{
			if (fTranslator.Translating)
			{
				// Stop translation.
				fTranslator.StopTranslation();
			}
		}

		#endregion

		#region Tabs: Display

		/// <summary>
		/// Fires whenever the shared sentence collection changes, so the target text follows
		/// translation progress.
		/// </summary>
		private void bindingSentences_ListChanged(object sender, ListChangedEventArgs e)
		{
			ResetTabContent();
		}

		private void ResetTabContent()
		{
			if (fSentences != null)
			{
				this.txTarget.Text = fHtmlFactory.GetAllText(HtmlViewType.HtmlViewTargetOnly);
			}
		}

		private void tabViewer_SelectedIndexChanged(object sender, EventArgs e)
		{
			// The chosen tab is remembered for SaveSettings and for selection after the next
			// translation; pending source edits are translated first.
			fActiveTabPage = tabViewer.SelectedTab;
			if (txSource.CanUndo)
			{
				// for text editor mode
				DoTranslation(txSource.Text);
			}
			ResetTabContent();
		}

		/// <summary>
		/// The click handler is detached from the old document before navigation and attached again
		/// in DocumentCompleted, so clicks are handled on the loaded document.
		/// </summary>
		private void webView_Navigating(object sender, WebBrowserNavigatingEventArgs e)
		{
			if (((WebBrowser)sender).Document != null)
			{
				((WebBrowser)sender).Document.Click -= new HtmlElementEventHandler(Document_Click);
			}
		}

		private void webView_Navigated(object sender, WebBrowserNavigatedEventArgs e)
		{
		}

		private void webView_DocumentCompleted(object sender, WebBrowserDocumentCompletedEventArgs e)
		{
			if (((WebBrowser)sender).Document != null)
			{
				((WebBrowser)sender).Document.Click += new HtmlElementEventHandler(Document_Click); ;
			}
		}

		/// <summary>
		/// Hit-tests the click position; only LABEL elements count as words.
		/// </summary>
		private void Document_Click(object sender, HtmlElementEventArgs e)
		{
			HtmlElement clickedElement = ((HtmlDocument)sender).GetElementFromPoint(e.ClientMousePosition);
			if (clickedElement != null)
			{
				if (IsWordElement(clickedElement))
				{
					FindPair(clickedElement);
				}
			}
		}

		private bool IsWordElement(HtmlElement elm)
		{
			return elm.TagName == "LABEL";
		}

		#region ペア探し
		/// <summary>
		/// Removes the old highlight first, while fSentenceElements and fWordIndex still point at
		/// it, and then looks up the new container and word. Any exception is swallowed and false
		/// is returned. If no container is found, fSentenceElements stays null and
		/// ChangeColor(true) does nothing.
		/// </summary>
		private bool FindPair(HtmlElement wordElement)
		{
			bool bRet = false;
			try
			{
				// The old highlight is removed before fSentenceElements is reset, because ChangeColor
				// reads fSentenceElements and fWordIndex.
				ChangeColor(false);
				fSentenceElements = null;
				if (GetSelectedSentenceCollection(wordElement))
				{
					fWordIndex = wordElement.Id;
				}
				ChangeColor(true);
				bRet = true;
			}
			catch
			{
			}
			return bRet;
		}

		/// <summary>
		/// Walks up from the word through its parents until it reaches a TBODY or an element with
		/// Id "G". Every TR passed on the way overwrites id, so the outermost TR below the stop
		/// wins. All descendants of the stop element become the search set for ChangeColor.
		/// </summary>
		private bool GetSelectedSentenceCollection(HtmlElement wordElement)
		{
			bool bRet = false;
			try
			{
				string id = "";

				// <TR>を探す
				HtmlElement element = wordElement;
				while (true)
				{
					string elementId = element.Id;
					string tagName = element.TagName;
					if (tagName == "TR")
					{
						id = elementId;
					}
					if ((tagName == "TBODY") || (elementId == "G"))
					{
						break;
					}
					HtmlElement parent = element.Parent;
					if (parent != null)
					{
						element = parent;
					}
				}
				fSentenceElements = element.All;
				fSentenceIndex = id;
				bRet = true;
			}
			catch
			{
				if (fSentenceElements != null)
				{
					fSentenceElements = null;
				}
			}
			return bRet;
		}

		/// <summary>
		/// ハイライトを切替えるメソッド
		/// </summary>
		/// <param name="bON">true  :ハイライトOn
		///					 false :ハイライトOff</param>
		private void ChangeColor(bool bON)
		{
			try
			{
				if (fSentenceElements != null)
				{
					foreach (HtmlElement h in fSentenceElements)
					{
						string id = h.Id;
						if (fWordIndex == id)
						{
							if (bON == true)
							{
								h.Style = "COLOR:red";
							}
							else
							{
								h.Style = null;
							}
						}
					}
				}
			}
			catch
			{
				if (fSentenceElements != null)
				{
					fSentenceElements = null;
				}
			}
		}


		#endregion
		#endregion

		#region Clipboard
		/// <summary>
		/// The print items are enabled only on a browser tab whose document exists; the target-only
		/// tab leaves them all disabled.
		/// </summary>
		private void btPrintEtc_DropDownOpening(object sender, EventArgs e)
		{
			bool activated = false;

			if (tabViewer.SelectedTab.Equals(tabPageSideBySide))
			{
				activated =
					this.webViewSideBySide != null
					&& this.webViewSideBySide.Document != null;
			}
			else if (tabViewer.SelectedTab.Equals(tabPageInterlinear))
			{
				activated =
					this.webViewInterlinear != null
					&& this.webViewInterlinear.Document != null;
			}
			miPrint.Enabled = activated;
			miPreview.Enabled = activated;
			miPrinterSettings.Enabled = activated;

		}

		private void miPrint_Click(object sender, EventArgs e)
		{
			WebBrowser webBrowser = tabViewer.SelectedTab.Controls.OfType<WebBrowser>().FirstOrDefault();
			if (webBrowser != null && webBrowser.Document != null)
			{
				// The red highlight is removed before printing so it does not appear on paper.
				ChangeColor(false);
				webBrowser.ShowPrintDialog();
			}
		}

		private void miPreview_Click(object sender, EventArgs e)
		{
			WebBrowser webBrowser = tabViewer.SelectedTab.Controls.OfType<WebBrowser>().FirstOrDefault();
			if (webBrowser != null && webBrowser.Document != null)
			{
				ChangeColor(false);
				webBrowser.ShowPrintPreviewDialog();
			}
		}

		private void miPrinterSettings_Click(object sender, EventArgs e)
		{
			WebBrowser webBrowser = tabViewer.SelectedTab.Controls.OfType<WebBrowser>().FirstOrDefault();
			if (webBrowser != null && webBrowser.Document != null)
			{
				webBrowser.ShowPageSetupDialog();
			}
		}

		/// <summary>
		/// Always returns txTarget, so every context-menu command acts on the target text box.
		/// </summary>
		private Control GetActiveControl()
		{
			return txTarget;
		}
		#endregion


		#region Drag & Drop from Other Applications

		/// <summary>
		/// Accepts the drag as a copy only if the data offers, or can be converted to, the "Text"
		/// format; otherwise the effect stays as it came in.
		/// </summary>
		private void MainForm_DragEnter(object sender, DragEventArgs e)
		{
			IDataObject data = e.Data;
			if (data != null)
			{
				string[] formats = data.GetFormats(true);
				foreach (string f in formats)
				{
					if (f == "Text")
					{
						e.Effect = DragDropEffects.Copy;
						return;
					}
				}
			}
			return;
		}

		private void MainForm_DragDrop(object sender, DragEventArgs e)
		{
			IDataObject data = e.Data;
			if (data != null)
			{
				string text = (string)data.GetData("Text", true);
				if (text != null)
				{
					DoTranslation(text);
				}
			}
		}
		#endregion

		#region ContextMenu: FontSettings
		private void contextMenu_Opening(object sender, CancelEventArgs e)
		{
			// The menu is suppressed while a translation runs. txTarget is read-only, so undo,
			// cut, paste and their separator are hidden, and copy and select-all depend on the
			// selection and the text.
			if (this.fTranslator.Translating)
			{
				e.Cancel = true;
				return;
			}

			Control current = this.GetActiveControl();
			TextBox textBox = current as TextBox;
			cmUndo.Visible = textBox != null && !textBox.ReadOnly;
			cmUndo.Enabled = textBox != null && textBox.CanUndo;
			cmSeparator.Visible = textBox != null && !textBox.ReadOnly;
			cmCut.Visible = textBox != null && !textBox.ReadOnly;
			cmCut.Enabled = textBox != null && textBox.SelectionLength > 0;
			cmCopy.Enabled = this.GetSelectedText(current).Length > 0;
			cmPaste.Visible = textBox != null && !textBox.ReadOnly;
			cmPaste.Enabled = textBox != null && Clipboard.ContainsText();
			cmSelectAll.Visible = textBox != null;
			cmSelectAll.Enabled = textBox != null && textBox.Text.Length > 0;
		}

		private void cmUndo_Click(object sender, EventArgs e)
		{
			this.DoUndo(this.GetActiveControl());
		}

		private void cmCut_Click(object sender, EventArgs e)
		{
			this.DoCut(this.GetActiveControl());
		}

		private void cmCopy_Click(object sender, EventArgs e)
		{
			this.DoCopy(this.GetActiveControl());
		}

		private void cmPaste_Click(object sender, EventArgs e)
		{
			this.DoPaste(this.GetActiveControl());
		}

		private void cmSelectAll_Click(object sender, EventArgs e)
		{
			this.DoSelectAll(this.GetActiveControl());
		}

		/// <summary>
		/// Returns "" rather than null, so callers can test Length directly. The WebBrowser branch
		/// is reached from webBrowser_PreviewKeyDown, which passes the browser control itself.
		/// </summary>
		private string GetSelectedText(Control aControl)
		{			// 戻り値
			string selectedText = "";

			// 選択中のテキストを得る
			if (aControl != null)
			{
				// Controlの種類により得る先が異なる
				Type type = aControl.GetType();
				if (
					type.Equals(typeof(WebBrowser))	// typeof(指定されたtype)とtypeが等しい、または
					|| type.IsSubclassOf(typeof(WebBrowser))
				)
				{
					// Webへの埋め込みの場合
					// TSTranslatorHelperの引数にはWebViewが必要なので変換
					WebBrowser webView = (WebBrowser)aControl;
					if (webView.Document != null)
					{
						selectedText = fWebTranslatorHelper.GetSelectedText((mshtml.HTMLDocument)webView.Document.DomDocument);
					}
				}
				else if (
					type.Equals(typeof(TextBox))
					   || type.IsSubclassOf(typeof(TextBox))
				)
				{
					// TextBoxの場合
					TextBox textBox = (TextBox)aControl;
					selectedText = textBox.SelectedText;
				}
			}
			return selectedText;
		}

		private void DoUndo(Control aControl)
		{
			if (aControl != null)
			{
				// Controlの種類により得る先が異なる
				Type type = aControl.GetType();
				if (type.Equals(typeof(TextBox))
					|| type.IsSubclassOf(typeof(TextBox)))
				{
					// アンドウ
					TextBox textBox = (TextBox)aControl;
					textBox.Undo();
				}
			}
		}

		private void DoCut(Control aControl)
		{
			if (aControl != null)
			{
				// Controlの種類により得る先が異なる
				Type type = aControl.GetType();
				if (type.Equals(typeof(TextBox))
					|| type.IsSubclassOf(typeof(TextBox)))
				{
					// 切り取り
					TextBox textBox = (TextBox)aControl;
					textBox.Cut();
				}
			}
		}

		private void DoCopy(Control aControl)
		{
			if (aControl != null)
			{
				// Controlの種類により得る先が異なる
				Type type = aControl.GetType();
				if (type.Equals(typeof(WebBrowser))	// typeof(指定されたtype)とtypeが等しい、または
					|| type.IsSubclassOf(typeof(WebBrowser))
				)
				{
					// Webへの埋め込みの場合
					// TSTranslatorHelperの引数にはWebViewが必要なので変換
					WebBrowser webView = (WebBrowser)aControl;
					if (webView.Document != null)
					{
						// ExecCommand("Copy") copies the document's current selection to the
						// clipboard.
						webView.Document.ExecCommand("Copy", false, new object());
					}
				}
				else if (type.Equals(typeof(TextBox))
					|| type.IsSubclassOf(typeof(TextBox)))
				{
					// コピー
					TextBox textBox = (TextBox)aControl;
					textBox.Copy();
				}
			}
		}

		private void DoPaste(Control aControl)
		{
			if (aControl != null)
			{
				// Controlの種類により得る先が異なる
				Type type = aControl.GetType();
				if (type.Equals(typeof(TextBox))
					|| type.IsSubclassOf(typeof(TextBox)))
				{
					// 貼り付け
					TextBox textBox = (TextBox)aControl;
					textBox.Paste();
				}
			}
		}

		private void DoSelectAll(Control aControl)
		{
			if (aControl != null)
			{
				// Controlの種類により得る先が異なる
				Type type = aControl.GetType();
				if (type.Equals(typeof(TextBox))
					|| type.IsSubclassOf(typeof(TextBox)))
				{
					// すべて選択
					TextBox textBox = (TextBox)aControl;
					textBox.SelectAll();
				}
			}
		}


		/// <summary>
		/// The three lookups below pass the currently selected text of txTarget; the first two also
		/// pass pair and style.
		/// </summary>
		private void cmEasyToEntry_Click(object sender, EventArgs e)
		{
			fModuleInfo.EasyToEntry(
				GetSelectedText(GetActiveControl()),
				fCurrentLanguagePair, fCurrentStyleName);
		}

		private void cmDictionaryBrowserLight_Click(object sender, EventArgs e)
		{
			fModuleInfo.LookupDBLight(
				GetSelectedText(GetActiveControl()),
				fCurrentLanguagePair, fCurrentStyleName);
		}

		private void cmLVDictionary_Click(object sender, EventArgs e)
		{
			fModuleInfo.LookupLVDictionary(GetSelectedText(GetActiveControl()));
		}

		private void cmFontSettings_Click(object sender, EventArgs e)
		{
			fModuleInfo.LoadFontSettings();
		}

		/// <summary>
		/// These font buttons only call module info. The text boxes pick up a new font when
		/// fontWatcher reports the registry change.
		/// </summary>
		private void btFontSettingLarge_Click(object sender, EventArgs e)
		{
			fModuleInfo.FontSettingsLarge();
		}

		private void btFontSettingSmall_Click(object sender, EventArgs e)
		{
			fModuleInfo.FontSettingsSmall();
		}

		private void btFontSettingReset_Click(object sender, EventArgs e)
		{
			fModuleInfo.FontSettingsReset();
		}
		#endregion


		#region KeyDown/KeyPress Handler
		#region Text Editor

		/// <summary>
		/// Ctrl+T and Ctrl+A are suppressed on key down; their actions run on key up in
		/// txSource_KeyUp. Ctrl+T is suppressed only for txSource.
		/// </summary>
		private void TextBox_KeyDown(object sender, KeyEventArgs e)
		{
			if (e.Control && e.KeyCode == Keys.T)
			{
				// Suppress Ctrl+T
				if (sender.Equals(this.txSource))
				{
					e.SuppressKeyPress = true;
				}
				return;
			}
			if (e.Control && e.KeyCode == Keys.A)
			{
				// Suppress Ctrl+A
				e.SuppressKeyPress = true;
				return;
			}
		}

		private void txSource_KeyUp(object sender, KeyEventArgs e)
		{
			if (e.Control && e.KeyCode == Keys.T)
			{
				// Ctrl+T => 翻訳
				if (sender.Equals(this.txSource))
				{
					// for Text editor
					this.DoTranslation(this.txSource.Text);
				}
				return;
			}
			if (e.Control && e.KeyCode == Keys.A)
			{
				// Ctrl+A => 全アイテム選択
				((TextBox)sender).SelectAll();
				return;
			}
		}

		/// <summary>
		/// The designer disables browser shortcuts, so Ctrl+C is handled here and copies only when
		/// there is a selection.
		/// </summary>
		private void webBrowser_PreviewKeyDown(object sender, PreviewKeyDownEventArgs e)
		{
			if (e.Control && e.KeyCode == Keys.C)
			{
				// Ctrl+C => コピー
				Control aControl = sender as Control;
				if (aControl != null && this.GetSelectedText(aControl).Length > 0)
				{
					this.DoCopy(aControl);
				}
				return;
			}
		}
		#endregion

		#endregion

		#region TOOLBAR: Others
		/// <summary>
		/// Sends the source side of the current sentences, with pair and style, to the editor
		/// through module info.
		/// </summary>
		private void btLoadEditor_Click(object sender, EventArgs e)
		{
			string text = fHtmlFactory.GetAllText(HtmlViewType.HtmlViewSourceOnly);
			fModuleInfo.LoadTranslationAssistant(text
				, fCurrentLanguagePair
				, fCurrentStyleName
				);
		}
		#endregion


		#region Help & About
		private void miHelp_Click(object sender, EventArgs e)
		{
			// The help file is expected beside the assembly, named after it plus ".chm"; for
			// example, App.exe needs App.exe.chm.
			Help.ShowHelp(this, Assembly.GetExecutingAssembly().Location + ".chm");
		}
		private void miAbout_Click(object sender, EventArgs e)
		{
			DalleTia.AboutDialog.AboutDlgForm aboutDlgForm = new DalleTia.AboutDialog.AboutDlgForm("KoryaV14", null, Assembly.GetExecutingAssembly());
			aboutDlgForm.ShowDialog(this);
		}
		#endregion

		#region Guidance
		private void btNavi_Click(object sender, EventArgs e)
		{
			// 取説データの読みこみ
			LoadGuidanceScenario();
			// guidance画面の表示
			guidanceExecutor.StartGuidance(this);
		}

		/// <summary>
		/// Builds the three guidance scenarios once and gives them to guidanceExecutor. The control
		/// names in the scenes are matched as strings, so renaming a designer field such as
		/// btTranslate or btLanguagePair must be reflected here.
		/// </summary>
		private void LoadGuidanceScenario()
		{
			if (!bLoadedScenario)
			{
				// シーンのデータを用意
				DalleTia.Guidance.Scene[] TransScenes = new DalleTia.Guidance.Scene[]{
					new DalleTia.Guidance.Scene("1. 原文（編集）タブへの切り替え", "『原文（編集）』という文字をクリックします。", "tabPageSource", null, null, true, "Click"),
					new DalleTia.Guidance.Scene("2. 翻訳する原文の入力", "翻訳原文を編集します。", "txSource", null, null, true, null),
					new DalleTia.Guidance.Scene("3. 翻訳の実行", "ツールバー上の翻訳ボタンをクリックします。", "btTranslate", null, null, true, "Click"),
					new DalleTia.Guidance.Scene("4. 翻訳されましたか？", "説明は以上です。\n閉じるボタンをクリックしてください。", null, null, null, false, null),
				};

				DalleTia.Guidance.Scene[] ViewerScenes = new DalleTia.Guidance.Scene[]{
					new DalleTia.Guidance.Scene("1. 訳文のみを表示する場合", "『訳文のみ』という文字をクリックします。", "tabPageTarget", null, null, true, "Click"),
					new DalleTia.Guidance.Scene("2. 左右対訳で表示する場合", "『左右対訳』という文字をクリックします。", "tabPageSideBySide", null, null, true, "Click"),
					new DalleTia.Guidance.Scene("3. 上下対訳で表示する場合", "『上下対訳』という文字をクリックします。", "tabPageInterlinear", null, null, true, "Click"),
					new DalleTia.Guidance.Scene("4. 変更されましたか？", "説明は以上です。\n閉じるボタンをクリックしてください。", null, null, null, false, null),
				};

				DalleTia.Guidance.Scene[] TranslationModeScenes = new DalleTia.Guidance.Scene[]{
					new DalleTia.Guidance.Scene("1. 翻訳方向を変更する場合", "ツールバー上の翻訳方向の選択ボタンをクリックして表示されるメニューから翻訳方向を選択します。", "btLanguagePair", null, "ToolTipText", true, "DropDownItemClicked"),
					new DalleTia.Guidance.Scene("2. 翻訳スタイルを変更する場合", "ツールバー上の翻訳スタイルの選択ボタンをクリックして表示されるメニューから翻訳スタイルを選択します。", "btTranslateStyle", null, "Text", true, "TextChanged"),
					new DalleTia.Guidance.Scene("3. 再翻訳の実行", "ツールバー上の翻訳ボタンをクリックします。", "btTranslate", null, null, true, "Click"),
					new DalleTia.Guidance.Scene("4. 翻訳されましたか？", "説明は以上です。\n閉じるボタンをクリックしてください。", null, null, null, false, null),
				};

				// シナリオのデータを用意
				DalleTia.Guidance.Scenario TranslationScenario = new DalleTia.Guidance.Scenario("原文を編集して再翻訳するには", "", TransScenes);
				DalleTia.Guidance.Scenario ViewerScenario = new DalleTia.Guidance.Scenario("表示形式を変更するには", "", ViewerScenes);
				DalleTia.Guidance.Scenario TranslationModeScenario = new DalleTia.Guidance.Scenario("モードを変更して翻訳するには", "", TranslationModeScenes);

				DalleTia.Guidance.ScenarioCollection col = new DalleTia.Guidance.ScenarioCollection();
				col.Add(TranslationScenario);
				col.Add(ViewerScenario);
				col.Add(TranslationModeScenario);

				// シナリオをセット
				guidanceExecutor.GuidanceData = col;
				bLoadedScenario = true;
			}
		}
		#endregion

		#region TouchMouseEvent

		/// <summary>
		/// Backing delegate for TouchMouseEnter; the accessors below change it only through
		/// CompareExchange.
		/// </summary>
		private EventHandler TouchMouseEnterEvent;

		/// <summary>
		/// Lock-free add and remove: each attempt reads the current delegate, builds the combined
		/// or reduced one and stores it only if the field is unchanged. Otherwise it retries, so
		/// concurrent subscribers do not overwrite each other.
		/// </summary>
		public event EventHandler TouchMouseEnter
		{
			add
			{
				EventHandler oldHandler;
				EventHandler newHandler;
				do
				{
					oldHandler = this.TouchMouseEnterEvent;
					newHandler = (EventHandler)Delegate.Combine(oldHandler, value);
				} while (oldHandler != System.Threading.Interlocked.CompareExchange(ref this.TouchMouseEnterEvent, newHandler, oldHandler));
			}
			remove
			{
				EventHandler oldHandler;
				EventHandler newHandler;
				do
				{
					oldHandler = this.TouchMouseEnterEvent;
					newHandler = (EventHandler)Delegate.Remove(oldHandler, value);
				} while (oldHandler != System.Threading.Interlocked.CompareExchange(ref this.TouchMouseEnterEvent, newHandler, oldHandler));
			}
		}

		private EventHandler TouchMouseLeaveEvent;

		public event EventHandler TouchMouseLeave
		{
			add
			{
				EventHandler oldHandler;
				EventHandler newHandler;
				do
				{
					oldHandler = this.TouchMouseLeaveEvent;
					newHandler = (EventHandler)Delegate.Combine(oldHandler, value);
				} while (oldHandler != System.Threading.Interlocked.CompareExchange(ref this.TouchMouseLeaveEvent, newHandler, oldHandler));
			}
			remove
			{
				EventHandler oldHandler;
				EventHandler newHandler;
				do
				{
					oldHandler = this.TouchMouseLeaveEvent;
					newHandler = (EventHandler)Delegate.Remove(oldHandler, value);
				} while (oldHandler != System.Threading.Interlocked.CompareExchange(ref this.TouchMouseLeaveEvent, newHandler, oldHandler));
			}
		}

		/// <summary>
		/// Shared MouseEnter handler for several toolbar items and controls. It raises
		/// TouchMouseEnter with the form as sender, marshalling through Invoke when called off the
		/// UI thread. The handler is copied to a local first, so a concurrent unsubscribe cannot
		/// null it between the check and the call.
		/// </summary>
		private void Control_MouseEnter(object sender, EventArgs e)
		{
			EventHandler handler = TouchMouseEnterEvent;
			if (handler != null)
			{
				if (this.InvokeRequired)
				{
					this.Invoke(handler);
				}
				else
				{
					handler(this, e);
				}
			}
		}

		/// <summary>
		/// Mirror of Control_MouseEnter for TouchMouseLeave, with the same local copy and UI-thread
		/// marshalling.
		/// </summary>
		private void Control_MouseLeave(object sender, EventArgs e)
		{
			EventHandler handler = TouchMouseLeaveEvent;
			if (handler != null)
			{
				if (this.InvokeRequired)
				{
					this.Invoke(handler);
				}
				else
				{
					handler(this, e);
				}
			}
		}
		#endregion
	}
}
