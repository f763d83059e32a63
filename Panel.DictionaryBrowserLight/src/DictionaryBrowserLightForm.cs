/*
 * Hosts a dictionary and translation lookup window: a query typed, dropped or passed in through
 * SetCommandParam goes through GoLookup to a COM lookup server, and the HTML it returns is stored
 * as a LookupData entry in fLookupDatas. bindingSourceLookupData is the single path to the
 * display: whenever its current item changes, the query box is refilled and SetWebView wraps the
 * entry's HTML in a styled page for the embedded browser. The back and forward buttons only move
 * that binding position. SetPair, SetStyle and SetLookupMode keep the language pair, translation
 * style and lookup mode in fields, in the toolbar menus and in the translation helper. Startup
 * order matters: the COM helpers must exist before settings are applied and the menus are built.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Text;
using System.Reflection;
using System.IO;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;
using mshtml;

using LVXHELPERLib;
using DalleTia.Interfaces;
using DalleTia.TSLanguagePairMenu;
using DalleTia.Guidance;
using DalleTia.AboutDialog;
using DalleTia.StringUtils;

namespace Panel.DictionaryBrowserLight
{
	[System.Runtime.InteropServices.ProgId("K19DictionaryBrowserLight.Application")]
	public partial class DictionaryBrowserLightForm : Form, IKoryaAppletInterface
	{
        /// <summary>
        /// Width handed to StrUtil.MakeUIString when fitting the chosen style's display name into
        /// the style button's text.
        /// </summary>
        private const int kStyleNameWidth = 100;
        /// <summary>
        /// Only the starting capacity of the StringBuilder in SetWebView; the page can grow past
        /// it.
        /// </summary>
        private const int kMaxPodFileSize = 4096;

        /// <summary>
        /// ORed into the window class style in the CreateParams override.
        /// </summary>
        private const int CP_NOCLOSE_BUTTON = 0x200;

        #region <<HTML>> Constant
        private const string kStartHtml = "<HTML>\r\n";
        private const string kEndHtml = "</HTML>\r\n";

        private const string kStartHead = "<HEAD>\r\n";
        private const string kEndHead = "</HEAD>\r\n";

        private const string kStartBody = "<BODY>\r\n";
        private const string kEndBody = "</BODY>\r\n";

        private const string kStartStyle = "<STYLE>\r\n";
        private const string kEndStyle = "</STYLE>\r\n";

        private const string kStyleBody = "body { margin: 1; }\r\n";

        /// <summary>
        /// Each group of three constants wraps a font name and a point size into one CSS rule;
        /// SetWebView appends part 1, the face name, part 2, the size and part 3.
        /// </summary>
        private const string kUILang1 = "span.classUILang\r\n{\r\nfont-family:'";
        private const string kUILang2 = "';font-size:";
        private const string kUILang3 = "pt;\r\n}\r\n";
        private const string kSourceLang1 = "span.classSource\r\n{\r\nfont-family:'";
        private const string kSourceLang2 = "';font-size:";
        private const string kSourceLang3 = "pt;\r\n}\r\n";
        private const string kTargetLang1 = "span.classTarget\r\n{\r\nfont-family:'";
        private const string kTargetLang2 = "';font-size:";
        private const string kTargetLang3 = "pt;\r\n}\r\n";

        #endregion

        /// <summary>
        /// Both fields refer to the same COM object; lookups go through the interface field, and
        /// the class field is what is released on close.
        /// </summary>
        private CSSimpleObject COMServer;
        private ICSSimpleObject fCOMServer;
        private DictionaryBrowserLightLib fDictionaryBrowserHelper;
        private XlateHelperClass fXlateHelper;
        private TSLanguagePairMenuClass fLanguagePairMenu;
        private ModuleInfo fModuleInfo;

        /// <summary>
        /// Read once at load to pick the first language pair whose source is not Japanese.
        /// </summary>
        private FILTERLANGUAGESLib.FilterLanguagePairClass m_filterLPairClass = null;

        private string fCurrentLanguagePair;
        private string fCurrentStyleName;
        private LOOKUPMODETYPE fCurrentLookupType;
        /// <summary>
        /// Navigation history behind bindingSourceLookupData; the binding position marks the entry
        /// on screen.
        /// </summary>
        private LookupDatas fLookupDatas;
        private bool m_installKenDic = false;
        /// <summary>
        /// Parallel arrays for the current pair: index i of m_styles is an internal style name that
        /// is stored in menu tags and settings, and index i of m_uiStyles is its display text.
        /// </summary>
        private Array m_styles = null;
        private Array m_uiStyles = null;

        /// <summary>
        /// Set on an Enter KeyDown only while lookup is enabled, so the matching KeyUp knows to run
        /// the lookup.
        /// </summary>
        private bool fEnterKey;
        /// <summary>
        /// Set after the guidance scenarios have been built, so they are built only once.
        /// </summary>
        private bool bLoadedScenario;
        #region << Touch Event >>
        /// <summary>
        /// フォーム上にタッチされたとき
        /// </summary>
        public event EventHandler TouchMouseEnter;

        /// <summary>
        /// フォンム上からタッチが離されたとき
        /// </summary>
        public event EventHandler TouchMouseLeave;

        /// <summary>
        /// タッチの開始を通知する
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Control_MouseEnter(object sender, EventArgs e)
        {
            // Copying to a local first means a handler removed at the same moment can't leave a
            // null delegate to be called.
            EventHandler tme = TouchMouseEnter;
            if (tme != null)
            {
                // From another thread the call is marshalled to the form's thread, and the return
                // keeps the handler from running a second time here.
                if (InvokeRequired)
                {
                    Invoke(tme);
                    return;
                }
                tme(this, e);
            }
        }

        /// <summary>
        /// タッチの終了を通知する
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Control_MouseLeave(object sender, EventArgs e)
        {
            // Same pattern as Control_MouseEnter, for the leave event.
            EventHandler tml = TouchMouseLeave;
            if (tml != null)
            {
                if (InvokeRequired)
                {
                    Invoke(tml);
                    return;
                }
                tml(this, e);
            }
        }
        #endregion

        public DictionaryBrowserLightForm()
		{
            // The history list exists before InitializeComponent, but it can only be bound after
            // that call, because the binding source is created there.
            fLookupDatas = new LookupDatas();
            InitializeComponent();
            bindingSourceLookupData.DataSource = fLookupDatas;
		}

        /// <summary>
        /// Reload drops any unsaved in-memory values, so the window reopens with what was last
        /// saved. A stored CurrentDictionary of 0 maps to Kenkyusha lookup, 1 to quick lookup, and
        /// any other value, for example 5, to translation.
        /// </summary>
        private void LoadSettings()
        {
            Properties.Settings.Default.Reload();

            this.Location = Properties.Settings.Default.MainFormLocation;
            this.Size = Properties.Settings.Default.MainFormSize;
            fCurrentLanguagePair = Properties.Settings.Default.CurrentLanguagePair;
            fCurrentStyleName = Properties.Settings.Default.CurrentStyleName;
            fCurrentLookupType = (Properties.Settings.Default.CurrentDictionary == 0) ? LOOKUPMODETYPE.LOOKUP_KENKYUSHA :
                                (Properties.Settings.Default.CurrentDictionary == 1) ? LOOKUPMODETYPE.LOOKUP_QUICK :
                                                                                  LOOKUPMODETYPE.LOOKUP_TRANSLATION;
        }

        /// <summary>
        /// Exact inverse of the mapping in LoadSettings, so the chosen mode survives a restart.
        /// </summary>
        private void SaveSettings()
        {
            Properties.Settings.Default.CurrentLanguagePair = fCurrentLanguagePair;
            Properties.Settings.Default.CurrentStyleName = fCurrentStyleName;
            Properties.Settings.Default.CurrentDictionary = (fCurrentLookupType == LOOKUPMODETYPE.LOOKUP_KENKYUSHA) ? 0 :
                                                            (fCurrentLookupType == LOOKUPMODETYPE.LOOKUP_QUICK) ? 1 : 2;

            // When minimized or maximized, RestoreBounds gives the normal-state bounds, so the
            // saved size is the one the window returns to, not the maximized one.
            if (WindowState == FormWindowState.Normal)
            {
                Properties.Settings.Default.MainFormLocation = this.Location;
                Properties.Settings.Default.MainFormSize = this.Size;
            }
            else
            {
                Properties.Settings.Default.MainFormLocation = this.RestoreBounds.Location;
                Properties.Settings.Default.MainFormSize = this.RestoreBounds.Size;
            }
            Properties.Settings.Default.Save();
        }

        /// <summary>
        /// Entry point for callers outside the form. Nothing happens unless a language pair is
        /// given. Any pair other than the two English/Japanese directions first switches to
        /// translation mode. PerformClick runs the handler attached in SetupLookupMode, so this
        /// only works after Load has run.
        /// </summary>
        public void SetCommandParam(int lCommand, string strCommand, string strLanguagePair, string strStyleName)
        {
            // Setting TopMost on and then back to its old value raises the window in the z-order
            // without leaving it topmost.
            bool topMost = this.TopMost;
            if (!this.TopMost) this.TopMost = true;
            this.TopMost = topMost;

            if (!String.IsNullOrEmpty(strLanguagePair))
            {
                if (strLanguagePair != "English to Japanese" && strLanguagePair != "Japanese to English")
                {
                    menuTranslate.PerformClick();
                }

                // Neither call is forced, so an unchanged pair or style does not rebuild the
                // menus.
                SetPair(strLanguagePair, false);
                SetStyle(strStyleName, false);

                txSource.Text = strCommand;
                if (txSource.Text.Length >= 0)
                {
                    GoLookup(txSource.Text);
                }
            }
        }

		/// <summary>
		/// The COM objects are created first because everything after them reads from them:
		/// settings are checked against fModuleInfo, and the menus are built from fXlateHelper.
		/// </summary>
		private void DictionaryBrowserLightForm_Load(object sender, EventArgs e)
		{
            COMServer = new CSSimpleObject();
            fCOMServer = COMServer;
            fCOMServer.HelloWorld();
            fCOMServer.InitializeLookupHelper();
            fXlateHelper = new XlateHelperClass();
            fLanguagePairMenu = new TSLanguagePairMenuClass(fXlateHelper);
            fModuleInfo = new ModuleInfo(fXlateHelper);
            fDictionaryBrowserHelper = new DictionaryBrowserLightLib();

            LoadSettings();
            AdjustFormPosition(this);

            // 英→日辞書を起動時のデフォルトとする
            m_filterLPairClass = new FILTERLANGUAGESLib.FilterLanguagePairClass();
            // The first entry that is not "Japanese" becomes the source language. For ["Japanese",
            // "English"], index 0 is skipped, index 1 gives "English to Japanese". If every entry
            // is "Japanese", the loop stops at the end and the pair becomes "Japanese to
            // Japanese". This overrides the pair loaded from settings.
            Array languages = (Array)m_filterLPairClass.GetFilteringLanguages();
            if (languages != null)
            {
                // 現在表示されているメニューのコード
                string strCode = (string)languages.GetValue(0);

                // 日本語基礎単語登録がOFFのときの例外処理
                int i = 1;
                while (strCode == "Japanese")
                {
                    // 表示している英和辞書のメニューが存在するかを判定
                    if (languages.Length > i)
                    {
                        strCode = (string)languages.GetValue(i);
                        i++;
                    }
                    else
                    {
                        break;
                    }
                }
                // 初回起動都市の英→日 辞書を読み込む
                fCurrentLanguagePair = strCode + " to " + "Japanese";
            }

            // Runs before SetLookupMode so that a saved mode whose dictionary is missing has
            // already been switched to translation.
            CheckComponent();
            ResizeForm();

            SetupPairMenu();
            // Puts each lookup type into its menu item's Tag; SetLookupMode casts those tags, so
            // this must come before it.
            SetupLookupMode();

            // Forced so the style lists and menu are built even when the pair equals the field's
            // current value. SetPair must come before SetStyle, because it fills m_styles, which
            // SetStyle reads.
            SetPair(fCurrentLanguagePair, true);
            SetStyle(fCurrentStyleName, true);
            SetLookupMode(fCurrentLookupType, true);
        }

        #region コンテキストメニューのXボタンを非表示に
        /// <summary>
        /// Read by WinForms when the window handle is created, so the extra class style is in place
        /// from creation on.
        /// </summary>
        protected override CreateParams CreateParams
        {
            get
            {
                CreateParams p = base.CreateParams;
                p.ClassStyle = p.ClassStyle | CP_NOCLOSE_BUTTON;
                return p;
            }
        }
        #endregion

        /// <summary>
        /// A dictionary that is not installed is hidden from the menu, and a lookup set to it falls
        /// back to translation.
        /// </summary>
        private void CheckComponent()
        {
            // A hidden menu item can't be picked, and the mode is moved to translation so that a
            // saved Kenkyusha setting doesn't point at a missing dictionary.
            m_installKenDic = fModuleInfo.IsInstalledKenDic();
            menuKenkyusha.Visible = m_installKenDic;
            if (!m_installKenDic && fCurrentLookupType == LOOKUPMODETYPE.LOOKUP_KENKYUSHA)
            {
                menuKenkyusha.Checked = false;
                menuTranslate.Checked = true;
                fCurrentLookupType = LOOKUPMODETYPE.LOOKUP_TRANSLATION;
            }

            bool installQuickDic = false;
            String packagePath = String.Empty;
            // The quick dictionary counts as installed only when a path is returned and that file
            // exists.
            packagePath = fModuleInfo.IsInstalledQuickDic();
            if (!String.IsNullOrEmpty(packagePath))
            {
                installQuickDic = File.Exists(packagePath);
            }
            menuQuick.Visible = installQuickDic;
            if (!installQuickDic && fCurrentLookupType == LOOKUPMODETYPE.LOOKUP_QUICK)
            {
                menuQuick.Checked = false;
                menuTranslate.Checked = true;
                fCurrentLookupType = LOOKUPMODETYPE.LOOKUP_TRANSLATION;
            }
            // Repaints the dictionary button so the menu visibility changes show at once.
            btSelectDictionary.Invalidate(btSelectDictionary.Bounds);
        }

        /// <summary>
        /// Pulls the bounds inside the working area of the screen that holds the form. Bottom and
        /// right are fixed first, then top and left, so top-left wins when the form is larger than
        /// the area. Example: work area 0–1040 high, form at Y 0 and 1200 high: the bottom rule
        /// gives Y −160, then the top rule moves it back to 0.
        /// </summary>
        public void AdjustFormPosition(Form f)
        {
            Rectangle tw = f.Bounds;
            Screen sc = Screen.FromRectangle(tw);
            if (sc != null)
            {
                if (tw.Bottom > sc.WorkingArea.Bottom)
                {
                    tw.Y = tw.Y - (tw.Bottom - sc.WorkingArea.Bottom);
                }
                if (tw.Right > sc.WorkingArea.Right)
                {
                    tw.X = tw.X - (tw.Right - sc.WorkingArea.Right);
                }

                if (tw.Top < sc.WorkingArea.Top)
                {
                    tw.Y = tw.Y + (sc.WorkingArea.Top - tw.Top);
                }
                if (tw.Left < sc.WorkingArea.Left)
                {
                    tw.X = tw.X + (sc.WorkingArea.Left - tw.Left);
                }
            }
            f.Bounds = tw;
        }

        private void DictionaryBrowserLightForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Settings are saved before the COM objects are released; SaveSettings reads only form
            // state and fields.
            SaveSettings();

            if (fXlateHelper != null)
            {
                // ReleaseComObject frees the runtime wrapper now instead of waiting for garbage
                // collection; the check keeps it from being called on a plain .NET object.
                if (System.Runtime.InteropServices.Marshal.IsComObject(fXlateHelper)) System.Runtime.InteropServices.Marshal.ReleaseComObject(fXlateHelper);
            }

            if (COMServer != null)
            {
                if (System.Runtime.InteropServices.Marshal.IsComObject(COMServer)) System.Runtime.InteropServices.Marshal.ReleaseComObject(COMServer);
            }
        }

        private void DictionaryBrowserLightForm_Resize(object sender, EventArgs e)
        {
            ResizeForm();
        }

        /// <summary>
        /// Gives the query box whatever width the other lookup-bar items leave. Example: form width
        /// 280 and 160 pixels for the other items, bar offset, margins and both resize borders,
        /// with a box margin of 2: the box gets 280 − 160 − 4 = 116.
        /// </summary>
        private void ResizeForm()
        {
            int parts = 0;
            foreach (ToolStripItem it in tsLookupBar.Items)
            {
                if (it != txSource)
                {
                    parts += it.Width;
                    parts += it.Margin.Horizontal;
                }
            }
            parts += tsLookupBar.Location.X + tsLookupBar.Margin.Horizontal + SystemInformation.HorizontalResizeBorderThickness * 2;
            txSource.Width = this.Width - parts - txSource.Margin.Horizontal * 2;
        }

        // =================================================================
        // Language menu handlers
        // =================================================================
        private void SetupPairMenu()
        {
            // The helper fills btLanguagePair with pair items wired to
            // toolButtonLanguagePairMenu_Click and marks fCurrentLanguagePair.
            fLanguagePairMenu.SetupPairMenu(btLanguagePair, new System.EventHandler(this.toolButtonLanguagePairMenu_Click), 
                false, fCurrentLanguagePair);
        }

        private void toolButtonLanguagePairMenu_Click(object sender, System.EventArgs e)
        {
            // The menu helper maps the clicked item back to its pair name.
            string newPair = fLanguagePairMenu.ClickedLanguagePair(sender);
            SetPair(newPair, false);
        }

        /// <summary>
        /// Reloads the style names for the new pair, rebuilds the style menu and reapplies the
        /// style. forceUpdate rebuilds even if the pair is unchanged. The return value is true on
        /// every path.
        /// </summary>
        private bool SetPair(string pair, bool forceUpdate)
        {
            // pair と同じ場合は変更しない
            if (fCurrentLanguagePair != pair || forceUpdate)
            {
                fCurrentLanguagePair = pair;
                fLanguagePairMenu.CurrentLanguagePair = pair;

                // 翻訳方向を変更したときは翻訳スタイルをリロード
                object prefsNames = fXlateHelper.GetPrefsNames(fCurrentLanguagePair);
                // The internal style names for the pair; m_uiStyles below is built from the same
                // array, so the two stay index-aligned.
                m_styles = (Array)prefsNames;

                ArrayList list = new ArrayList(m_styles.Length);
                list.AddRange(m_styles);
                // When the current style doesn't exist for the new pair, the name is blanked. The
                // forced SetStyle below then sends a blank style to the engine, and no menu item
                // gets checked.
                if (!list.Contains(fCurrentStyleName))
                {
                    fCurrentStyleName = "";         // リロードのためにブランクをわざと入れる
                }

                // Display names are derived from the internal names just fetched, which keeps them
                // in the same order.
                prefsNames = fXlateHelper.GetUIPrefsNames2(fCurrentLanguagePair, prefsNames);
                m_uiStyles = (Array)prefsNames;

                // Must run after both arrays are filled, because it reads both by index.
                SetupStyleMenu(fCurrentLanguagePair);

                SetStyle(fCurrentStyleName, true);
            }
            return true;
        }

        /// <summary>
        /// Forces a full reload of the current pair, so style names added or renamed elsewhere
        /// appear in the menu.
        /// </summary>
        private void styleNameWatcher_RegistryChanged(object sender, EventArgs e)
        {
            SetPair(fCurrentLanguagePair, true);
        }

        // =================================================================
        // Translation style handlers
        // =================================================================
        private void SetupStyleMenu(string pair)
        {
            // Style items sit in front of the first separator; the separator and the style-manager
            // item after it stay put. The first loop finds that separator's index, and the second
            // removes that many items from the top. With no separator at all, every item is
            // removed.
            int firstDynamicItemIndex = 0;
            for (; firstDynamicItemIndex < btTranslateStyle.DropDownItems.Count; firstDynamicItemIndex++)
            {
                ToolStripItem it = btTranslateStyle.DropDownItems[firstDynamicItemIndex];
                if (it is ToolStripSeparator) break;
            }

            for (int i = 0; i < firstDynamicItemIndex; i++)
            {
                btTranslateStyle.DropDownItems.RemoveAt(0);
            }

            // New items are inserted from index 0 in m_styles order, so they end up in front of
            // the kept separator. The display text comes from m_uiStyles and the internal name
            // goes into Tag.
            for (int i = 0; i < m_styles.Length; i++)
            {
                ToolStripMenuItem item = new ToolStripMenuItem();
                item.Text = (string)m_uiStyles.GetValue(i);
                item.Tag = m_styles.GetValue(i);
                item.Click += new EventHandler(TranslateStyle_Click);
                btTranslateStyle.DropDownItems.Insert(i, item);
            }
        }

        private void TranslateStyle_Click(object sender, EventArgs e)
        {
            ToolStripItem item = sender as ToolStripItem;
            // Tag holds the internal style name set in SetupStyleMenu, not the text on screen.
            string style = (string)item.Tag;

            SetStyle(style, false);
        }

        /// <summary>
        /// Sends the pair and style to the translation engine, moves the check mark and updates the
        /// button text. An unchanged style is skipped unless forced. The return value is true on
        /// every path.
        /// </summary>
        private bool SetStyle(string style, bool forceUpdate)
        {
            // style と同じ場合は変更しない
            if (fCurrentStyleName != style || forceUpdate)
            {
                fCurrentStyleName = style;

                fXlateHelper.SetEnginePairAndPrefs(fCurrentLanguagePair, fCurrentStyleName);

                string style_str = GetUIStyle(fCurrentStyleName);
                // When the name has no display form, for example a blank or unknown style, the raw
                // name is shown instead.
                if (style_str == string.Empty)
                    style_str = fCurrentStyleName;

                foreach (ToolStripItem it in btTranslateStyle.DropDownItems)
                {
                    // Only items in front of the separator are style items; the style-manager
                    // entry after it has no style tag.
                    if (it is ToolStripSeparator) break;

                    ToolStripMenuItem item = (ToolStripMenuItem)it;
                    if ((string)item.Tag == fCurrentStyleName)
                    {
                        item.Checked = true;
                    }
                    else
                    {
                        item.Checked = false;
                    }
                }

                btTranslateStyle.Text = StrUtil.MakeUIString(this, style_str, btTranslateStyle.Font, kStyleNameWidth);
            }

            return true;
        }

        /// <summary>
        /// Linear lookup from an internal name to the display name at the same index. Returns an
        /// empty string when the name is not in m_styles.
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

        private void Style_StyleManager_Click(object sender, EventArgs e)
        {
            StyleManagerCommand();
        }

        private void StyleManagerCommand()
        {
            if (fXlateHelper != null)
            {
                // Opens the engine's style manager for the current pair and style, with this
                // window's handle passed as an Int32.
                fXlateHelper.ShowTranslationStyleManager((Int32)this.Handle, 0, fCurrentLanguagePair, fCurrentStyleName);
            }
        }

        // =================================================================
        // Lookup mode handlers
        // =================================================================
        private void SetupLookupMode()
        {
            // Each Tag holds its lookup mode, so one click handler serves all three items and
            // SetLookupMode can match items against a mode.
            menuKenkyusha.Tag = LOOKUPMODETYPE.LOOKUP_KENKYUSHA;
            menuKenkyusha.Click += new EventHandler(btSelectDictionary_DropDownItemClicked);

            menuQuick.Tag = LOOKUPMODETYPE.LOOKUP_QUICK;
            menuQuick.Click += new EventHandler(btSelectDictionary_DropDownItemClicked);

            menuTranslate.Tag = LOOKUPMODETYPE.LOOKUP_TRANSLATION;
            menuTranslate.Click += new EventHandler(btSelectDictionary_DropDownItemClicked);
        }

        private void btSelectDictionary_DropDownItemClicked(object sender, EventArgs e)
        {
            ToolStripItem it = sender as ToolStripItem;
            // Relies on the tags set in SetupLookupMode; an item without one would fail this cast.
            LOOKUPMODETYPE lookupType = (LOOKUPMODETYPE)it.Tag;

            SetLookupMode(lookupType, false);
        }

        /// <summary>
        /// Pair and style only matter for translation, so their buttons are enabled only in that
        /// mode. The mode is also written to the static DictionaryBrowserLightHelper.LookupType.
        /// The dictionary button takes the chosen item's text and image.
        /// </summary>
        private void SetLookupMode(LOOKUPMODETYPE lookupType, bool forceUpdate)
        {
            // lookupType と同じ場合は変更しない
            if (fCurrentLookupType != lookupType || forceUpdate)
            {
                fCurrentLookupType = lookupType;

                btLanguagePair.Enabled = fCurrentLookupType == LOOKUPMODETYPE.LOOKUP_TRANSLATION;
                btTranslateStyle.Enabled = fCurrentLookupType == LOOKUPMODETYPE.LOOKUP_TRANSLATION;

                DictionaryBrowserLightHelper.LookupType = fCurrentLookupType;

                foreach (ToolStripItem it in btSelectDictionary.DropDownItems)
                {
                    if (it is ToolStripSeparator) break;

                    ToolStripMenuItem item = (ToolStripMenuItem)it;
                    if ((LOOKUPMODETYPE)item.Tag == fCurrentLookupType)
                    {
                        btSelectDictionary.Text = item.Text;
                        btSelectDictionary.Image = item.Image;
                        item.Checked = true;
                    }
                    else
                    {
                        item.Checked = false;
                    }
                }
            }
        }

        // =================================================================
        // Look up
        // =================================================================
        private void btLookup_Click(object sender, EventArgs e)
        {
            GoLookup(txSource.Text);
        }

        private void txSource_TextChange(object sender, EventArgs e)
        {
            // Tab, CR and LF are passed to StrUtil with a space as the replacement, which keeps
            // pasted multi-line text on one line. Lookup is enabled only when the box is not
            // empty.
            StrUtil.FormatToolStripComboBoxString(txSource, new char[] { '\t', '\r', '\n' }, " ");
            btLookup.Enabled = (txSource.Text.Length > 0);
        }

        private void txSource_KeyDown(object sender, KeyEventArgs e)
        {
            // Enterキーで確定した時、英語版は文字入力時のメニューが開くため、
            // キー処理を日本語版に合わせる
            if (e.KeyCode == Keys.Enter)
            {
                e.SuppressKeyPress = true;
                if (btLookup.Enabled) fEnterKey = true;
            }
        }

        private void txSource_KeyUp(object sender, KeyEventArgs e)
        {
            // The lookup runs on the release of Enter, and only if its press was accepted in
            // txSource_KeyDown. An Enter released after being pressed elsewhere does nothing.
            if (fEnterKey && e.KeyCode == Keys.Enter)
            {
                fEnterKey = false;
                e.Handled = true;
                GoLookup(txSource.Text);
            }
        }

        private void GoLookup(string queryText)
        {
            // Disabling the lookup bar blocks a second query while this one runs; finally
            // re-enables it even if the COM call throws.
            tsLookupBar.Enabled = false;
            try
            {
                lblNotFound.Visible = false;

                StringBuilder sbHTML = new StringBuilder(2048);
                // Stays at the not-found value if the mode matches none of the cases, so nothing
                // is added to history.
                DBLLookupResult result = DBLLookupResult.DBLReulst_NothingWord;
                // Replaced by the pair the server reports, which is stored with the entry and
                // later picks the fonts in SetWebView.
                string languagePair = fCurrentLanguagePair;
                switch (fCurrentLookupType)
                {
                    case LOOKUPMODETYPE.LOOKUP_KENKYUSHA:
                        result = LookupDictionary(DBLLookupDictionary.DBLDict_Kenkyusha, queryText, out languagePair, sbHTML);
                        break;
                    case LOOKUPMODETYPE.LOOKUP_QUICK:
                        result = LookupDictionary(DBLLookupDictionary.DBLDict_Quick, queryText, out languagePair, sbHTML);
                        break;
                    case LOOKUPMODETYPE.LOOKUP_TRANSLATION:
                        result = LookupDictionary(DBLLookupDictionary.DBLDict_Translation, queryText, out languagePair, sbHTML);
                        break;
                }

                // Only a successful lookup enters the combo history and the navigation history;
                // adding the entry is what puts it on screen. Failures leave the previous result
                // showing and flag not-found for a non-empty query.
                if (result == DBLLookupResult.DBLReulst_OK)
                {
                    AddComboHistory(txSource);
                    AddHistory(new LookupData(fCurrentLookupType, languagePair, fCurrentStyleName, queryText, sbHTML.ToString()));
                }
                else if (queryText.Length > 0)
                {
                    lblNotFound.Visible = true;
                }
            }
            finally
            {
                tsLookupBar.Enabled = true;
            }
        }

        #region テキストボックスの操作
        /// <summary>
        /// 指定のComboboxに入力履歴を追加する
        /// </summary>
        /// <param name="cbText">Combobox</param>
        private void AddComboHistory(ToolStripComboBox cbText)
        {
            // Moves the text to the top of the list with no duplicates and keeps at most
            // MaxDropDownItems entries. Example: with a limit of 8 and 8 entries, a new word drops
            // index 7 and is inserted at 0; a word already in the list is first removed from its
            // old place.
            string txt = cbText.Text;
            int pos = cbText.Items.IndexOf(cbText.Text);
            if (pos >= 0)
            {
                cbText.Items.RemoveAt(pos);
            }

            if (cbText.Items.Count >= cbText.MaxDropDownItems)
            {
                cbText.Items.RemoveAt(cbText.MaxDropDownItems - 1);
            }

            cbText.Items.Insert(0, txt);
            // The text is set back after the list edits, so the box still shows the query.
            cbText.Text = txt;
        }
        #endregion

        private DBLLookupResult LookupDictionary(
            DBLLookupDictionary dict,
            string queryText,
            out string resultLanguagePair,
            StringBuilder sbHTML)
        {
            DBLLookupResult result;
            string outHtml;

            // One COM call returns both the status and the HTML fragment, and reports the language
            // pair the result is actually in.
            result = fCOMServer.LookupDetail(dict,
                fCurrentLanguagePair,
                fCurrentStyleName,
                queryText,
                out resultLanguagePair,
                out outHtml);

            // result with language both in Drs and Trs version
            sbHTML.Append(outHtml);

            return result;
        }

        /// <summary>
        /// Acts like browser history. Entries after the current one are dropped before the new one
        /// is appended. A result matching the current entry's mode, pair, style and query replaces
        /// it instead of stacking. Example: [A, B, C] with B current and a new D gives [A, B, D]; a
        /// repeat of B gives [A, B′].
        /// </summary>
        private void AddHistory(LookupData data)
        {
            LookupData current = (LookupData)bindingSourceLookupData.Current;
            int pos = fLookupDatas.IndexOf(current);
            // When the current entry isn't in the list, nothing is trimmed and the data is simply
            // appended.
            if (pos >= 0)
            {
                if (current.LookupType != data.LookupType ||
                    current.LanguagePair != data.LanguagePair ||
                    current.StyleName != data.StyleName ||
                    current.QueryText != data.QueryText)
                {
                    pos += 1;
                }

                for (int i = fLookupDatas.Count - 1; i >= pos; i--)
                {
                    fLookupDatas.RemoveAt(i);
                }
            }

            fLookupDatas.Add(data);
            // Positions on the new entry; the binding source's current-item change then renders it
            // through bindingSourceLookupData_CurrentItemChanged.
            bindingSourceLookupData.MoveLast();
        }

        private void fontWatcher_RegistryChanged(object sender, EventArgs e)
        {
            // Re-raising the current-item change rebuilds the page, so new font settings show
            // without a new lookup.
            bindingSourceLookupData.ResetCurrentItem();
        }

        #region <<Web View>>
        /// <summary>
        /// Wraps a result fragment in a full page whose CSS classes set fonts: UI text from the
        /// form's font, source and target text from the helper's fonts for the given pair. Example:
        /// face Arial at 9 points makes the source rule font-family:'Arial';font-size:9pt.
        /// </summary>
        private void SetWebView(string lookupXML, string languagePair)
        {
            if (webResultView.Document != null)
            {
                // Detached from the document being replaced, because DocumentCompleted attaches it
                // again to the new one.
                webResultView.Document.Click -= Document_Click;
            }

            string fromFaceName, toFaceName;
            int toPointSize, fromPointSize;

            fXlateHelper.GetAppFontInfo(languagePair,
                out fromFaceName,
                out toFaceName,
                out fromPointSize,
                out toPointSize);

            StringBuilder result = new StringBuilder(kMaxPodFileSize);

            result.Append(kStartHtml);
            result.Append(kStartHead);
            result.Append("<BASE href='res://");
            result.Append(Assembly.GetExecutingAssembly().Location);
            result.Append("/' />");
            result.Append(kStartStyle);
            result.Append(kStyleBody);
            result.Append(kUILang1);
            result.Append(this.Font.FontFamily.Name);
            result.Append(kUILang2);
            result.Append(this.Font.SizeInPoints.ToString());
            result.Append(kUILang3);
            result.Append(kSourceLang1);
            result.Append(fromFaceName);
            result.Append(kSourceLang2);
            result.Append(fromPointSize.ToString());
            result.Append(kSourceLang3);
            result.Append(kTargetLang1);
            result.Append(toFaceName);
            result.Append(kTargetLang2);
            result.Append(toPointSize.ToString());
            result.Append(kTargetLang3);
            result.Append(kEndStyle);
            result.Append(kEndHead);
            result.Append(kStartBody);
            result.Append(lookupXML);
            result.Append(kEndBody);
            result.Append(kEndHtml);

            // The new document loads after this returns; its click handler is attached when
            // loading completes.
            webResultView.DocumentText = result.ToString();
        }

        /// <summary>
        /// Attaches the click handler once the new document is loaded, as SetWebView expects.
        /// </summary>
        private void webResultView_DocumentCompleted(object sender, WebBrowserDocumentCompletedEventArgs e)
        {
            if (webResultView.Document != null)
            {
                webResultView.Document.Click += Document_Click;
            }
        }

        /// <summary>
        /// The element under the pointer decides the action. One marked LookupRevTerm puts its text
        /// in the query box and looks it up. One marked LookupOuterEWDict sends the current query
        /// to the external dictionary. Handled clicks stop bubbling.
        /// </summary>
        private void Document_Click(object sender, HtmlElementEventArgs e)
        {
            HtmlElement element = webResultView.Document.GetElementFromPoint(e.ClientMousePosition);
            if (element != null)
            {
                if (element.Name == "LookupRevTerm")
                {
                    e.BubbleEvent = false;
                    txSource.Text = element.InnerText;
                    if (txSource.Text.Length >= 0)
                    {
                        GoLookup(txSource.Text);
                    }
                }
                else if (element.Name == "LookupOuterEWDict")
                {
                    e.BubbleEvent = false;

                    fModuleInfo.LookupEWDictionary(txSource.Text);
                }
            }
        }
        #endregion

        /// <summary>
        /// Every history move or new entry passes through here, so this is the single place that
        /// refills the query box and redraws. Back is enabled unless at index 0, and forward unless
        /// at the last index. Example: 3 entries at index 2 enables back and disables forward.
        /// </summary>
        private void bindingSourceLookupData_CurrentItemChanged(object sender, EventArgs e)
        {
            LookupData data = (LookupData)bindingSourceLookupData.Current;
            if (data != null)
            {
                txSource.Text = data.QueryText;
                SetWebView(data.ResultHtml, data.LanguagePair);

                int itemCount = fLookupDatas.Count;
                int currentPos = fLookupDatas.IndexOf(data);
                btGoBack.Enabled = (itemCount > 1) && (currentPos != 0);
                btGoForward.Enabled = (itemCount > 1) && (currentPos + 1 < itemCount);
            }
        }

        private void btGoBack_Click(object sender, EventArgs e)
        {
            // The label belongs to the last failed lookup, not to the entry being shown.
            lblNotFound.Visible = false;
            bindingSourceLookupData.MovePrevious();
        }

        private void btGoForward_Click(object sender, EventArgs e)
        {
            lblNotFound.Visible = false;
            bindingSourceLookupData.MoveNext();
        }

        #region <<ContextMenu on WebView>>
        /// <summary>
        /// The designer turns off the browser's own shortcuts, so Ctrl+C is handled here, and only
        /// when text is selected.
        /// </summary>
        private void webResultView_PreviewKeyDown(object sender, PreviewKeyDownEventArgs e)
        {
            if (e.Control && e.KeyCode == Keys.C && GetSelectedTextOnWeb().Length > 0)
            {
                wcmCopy_Click(null, new EventArgs());
            }
        }

        /// <summary>
        /// Copy is enabled only when text is selected in the result.
        /// </summary>
        private void webContextMenu_Opening(object sender, CancelEventArgs e)
        {
            wcmCopy.Enabled = GetSelectedTextOnWeb().Length > 0;
        }

        private void wcmCopy_Click(object sender, EventArgs e)
        {
            if (webResultView.Document != null)
            {
                object oDummy = new object();
                // The browser's Copy command copies the current selection to the clipboard.
                webResultView.Document.ExecCommand("Copy", false, oDummy);
            }
        }

        private void wcmEWDictionary_Click(object sender, EventArgs e)
        {
            fModuleInfo.LookupEWDictionary(GetSelectedTextOnWeb());
        }

        private void wcmLVDictionary_Click(object sender, EventArgs e)
        {
            fModuleInfo.LookupLVDictionary(GetSelectedTextOnWeb());
        }

        private void wcmFontSettings_Click(object sender, EventArgs e)
        {
            fModuleInfo.LoadFontSettings();
        }
        #endregion

        #region <<Character Size Menu>>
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

        /// <summary>
        /// Returns an empty string when no document is loaded, so callers can test Length without a
        /// null check.
        /// </summary>
        private string GetSelectedTextOnWeb()
        {
            string result = "";
            if (webResultView.Document != null)
            {
                result = fDictionaryBrowserHelper.GetSelectedText((HTMLDocument)webResultView.Document.DomDocument);
            }
            return result;
        }

		/// <summary>
		/// A drop carrying text, converted if needed, replaces the query and runs a lookup at once.
		/// </summary>
		private void DictionaryBrowserLightForm_DragDrop(object sender, DragEventArgs e)
		{
			// 着陸先よりドロップデータオブジェクトの取得
			IDataObject objData = e.Data;

			if( objData != null )
			{
				string strText = (string)objData.GetData("Text", true);

				if( strText != null )
				{
					this.txSource.Text = strText;
					GoLookup(txSource.Text);
				}
			}
		}

		/// <summary>
		/// The effect is set to Copy only when a Text format is on offer; otherwise it stays
		/// unchanged and the drop is refused.
		/// </summary>
		private void DictionaryBrowserLightForm_DragEnter(object sender, DragEventArgs e)
		{
			// ドロップデータへの参照取得
			IDataObject objData = e.Data;

			if( objData != null )
			{
				// ドロップデータ形式取得
				string[] strFormats = objData.GetFormats(true);
				foreach( string strFormat in strFormats )
				{
					if( strFormat == "Text" )
					{
						e.Effect = DragDropEffects.Copy;
						return;
					}
				}
			}
		}

		//
		// ヘルプメニューセクション
		//	
		/// <summary>
		/// ツールバーヘルプメニューを押したとき
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void miHelp_Click(object sender, EventArgs e)
		{
			// HTMLヘルプを表示する
			Help.ShowHelp(this, Assembly.GetExecutingAssembly().Location + ".chm" );
		}

		/// <summary>
		/// ツールバーのバージョン情報を押したとき
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
        private void miAbout_Click(object sender, EventArgs e)
        {
            // Opened modally with this form as owner.
            AboutDlgForm f = new AboutDlgForm("KoryaV14", null, System.Reflection.Assembly.GetExecutingAssembly());
            f.ShowDialog(this);
        }

        //
        // ナビ
        //
        #region ナビに関するイベント処理
        private void btNavi_Click(object sender, EventArgs e)
        {
            // Scenarios are built on first use only, then the guidance starts over this form.
            LoadGuidanceScenario();
            this.guidanceExecutor.StartGuidance(this);
        }

        private void LoadGuidanceScenario()
        {
            if (!bLoadedScenario)
            {
                // The third Scene argument matches this form's control names, such as
                // btSelectDictionary and btLookup, and the last argument matches event names such
                // as Click and TextChanged; keep these strings in step when renaming controls.
                Scene[] dictTypeChangeScenes = new Scene[] {
                    new Scene(
                        "1. 辞書の種類を変更",
                        "ツールバー上の辞書の選択ボタンをクリックして表示されるメニューから辞書を選択します。",
                        "btSelectDictionary",
                        null,
                        "Text",
                        true,
                        "TextChanged"
                    ),
                    new Scene(
                        "2. 翻訳方向の選択（翻訳辞書の場合）",
                        "ツールバー上の翻訳方向の選択ボタンをクリックして表示されるメニューから翻訳方向を選択します。",
                        "btLanguagePair",
                        null,
                        "ToolTipText",
                        true,
                        "DropDownItemClicked"
                    ),
                    new Scene(
                        "3. 翻訳スタイルの選択（翻訳辞書の場合）",
                        "ツールバー上の翻訳スタイルの選択ボタンをクリックして表示されるメニューから翻訳スタイルを選択します。",
                        "btTranslateStyle",
                        null,
                        "Text",
                        true,
                        "TextChanged"
                    ),
                    new Scene(
                        "4. 辞書引きの実行",
                        "ツールバー上の検索ボタンをクリックします。",
                        "btLookup",
                        null,
                        null,
                        true,
                        "Click"
                    ),
                    new Scene(
                        "5. 辞書引きされましたか？",
                        "説明は以上です。\n閉じるボタンをクリックしてください。",
                        null,
                        null,
                        null,
                        false,
                        null
                    )
                };
                Scene[] dictLookupScenes = new Scene[] {
                    new Scene(
                        "1. 検索する文字の入力",
                        "ツールバー上の入力フィールドに辞書引きする文字を入力します。",
                        "txSource",
                        null,
                        null,
                        true,
                        null
                    ),
                    new Scene(
                        "2. 辞書引きの実行",
                        "検索文字が入力されたらツールバー上の検索ボタンをクリックします。",
                        "btLookup",
                        null,
                        null,
                        true,
                        "Click"
                    ),
                    new Scene(
                        "3. 辞書引きされましたか？",
                        "説明は以上です。\n閉じるボタンをクリックしてください。",
                        null,
                        null,
                        null,
                        false,
                        null
                    )
                };
                Scene[] dictPodCastScenes = new Scene[] {
                    new Scene(
                        "1. iPodが接続されてますか？",
                        "iPodが接続されてディスクとして認識されているか確認してください。",
                        null,
                        null,
                        null,
                        false,
                        null
                    ),
                    new Scene(
                        "2. 辞書引きの実行",
                        "辞書引きを実行して辞書引き結果を表示します。",
                        "txSource",
                        null,
                        null,
                        true,
                        null
                    ),
                    new Scene(
                        "3. iPodへの転送",
                        "ツールバー上のiPodへの転送ボタンをクリックします。",
                        "tsiPod",
                        null,
                        null,
                        true,
                        "Click"
                    ),
                    new Scene(
                        "4. 転送されましたか？",
                        "説明は以上です。\n閉じるボタンをクリックしてください。",
                        null,
                        null,
                        null,
                        false,
                        null
                    )
                };

                // The three scenario groups are added in this order.
                Scenario dictTypeChangeScenario = new Scenario("辞書を変更するには", "", dictTypeChangeScenes);
                Scenario dictLookupScenario = new Scenario("別の語句を辞書引きするには", "", dictLookupScenes);
                Scenario dictPodCastScenario = new Scenario("結果をiPodに転送するには", "", dictPodCastScenes);
                ScenarioCollection scenarios = new ScenarioCollection();
                scenarios.Add(dictTypeChangeScenario);
                scenarios.Add(dictLookupScenario);
                scenarios.Add(dictPodCastScenario);

                // Assigned once; bLoadedScenario stops later clicks from rebuilding the
                // collection.
                this.guidanceExecutor.GuidanceData = scenarios;

                bLoadedScenario = true;
            }
        }
        #endregion

	}
}
