/*
 * Records speech in the chosen source language into the Source box and, when dictation stops,
 * hands the text to a translation assistant through fXlateHelper. Load maps installed recognizers
 * by language name, builds the pair menu, then calls SetPair and SetStyle. SetPair derives the
 * source language from the pair string, rebuilds the style menu and recreates the single static
 * engine for that language. Checking Mic clears Source and starts continuous dictation, recognized
 * phrases are appended, and unchecking stops and disposes the engine before launching the
 * assistant. SetCommandParam lets the host switch pair and style while dictation is paused and
 * resumed around the change.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Speech.Recognition;
using System.Windows.Forms;
using Microsoft.Win32;
using System.Collections;
using System.Resources;

using LVXHELPERLib;
using DalleTia.TSLanguagePairMenu;
using DalleTia.StringUtils;

namespace VoiceInputLib
{
    public partial class VoiceInputForm : Form, DalleTia.Interfaces.IKoryaAppletInterface
    {
        private string ResultSTR = "";
        /// <summary>
        /// Registry key and value name that LaunchHtmlHelp reads to find the install folder, plus
        /// the help file name it appends.
        /// </summary>
        private const string fHelpInfoKey = @"SOFTWARE\DalleTia_Corp\KoryaV19";
        private const string fHelpInfoName = "InstallFolder";
        private const string fHelpFileName = @"K19Interpreter.chm";
        /// <summary>
        /// Maps a language name such as "Japanese" to an installed recognizer; keys must equal the
        /// first word of a pair string for SetPair and Mic_CheckedChanged to find them.
        /// </summary>
        private Dictionary<string, System.Speech.Recognition.RecognizerInfo> fRecInfo = new Dictionary<string, System.Speech.Recognition.RecognizerInfo>();
        private bool fRecognizerStatus = true;

        private const string PRODUCTID = "KoryaV19";
        private const string PRODUCTKEY = "K19";
        private const string fProgID_TranslationAssistant = "K19TranslationAssistant.Application";
        /// <summary>
        /// Pair strings have the form "Source to Target"; EnginePairToSourceTarget takes the first
        /// and last space-separated words.
        /// </summary>
        private string fCurrentLanguagePair = "Japanese to English";
        private string fCurrentStyleName = "";
        private XlateHelperClass fXlateHelper;
        /// <summary>
        /// Source and target are rewritten by EnginePairToSourceTarget each time SetPair runs.
        /// </summary>
        private string fSourceLanguage = "Japanese";
        private string fTargetLanguage = "English";
        DalleTia.TSLanguagePairMenu.TSLanguagePairMenuClass fLanguagePairMenu;
        /// <summary>
        /// m_styles holds style keys and m_uiStyles their display names at the same index;
        /// GetUIStyle and SetupStyleMenu depend on that alignment.
        /// </summary>
        System.Array m_styles;
        System.Array m_uiStyles;
        /// <summary>
        /// Holds the result of the last InitializeSpeech call made from SetPair; SetCommandParam
        /// rechecks Mic only when it is true.
        /// </summary>
        private bool VoiceInputEnable = false;
        
        private const string MENU_STYLEMANAGER = "翻訳スタイルの編集";
        /// <summary>
        /// Width handed to StrUtil.MakeUIString when fitting the style name onto the toolbar
        /// button.
        /// </summary>
        private const int constStyleMenuWidth = 100;

        /// <summary>
        /// The helper is created first because the pair menu object is constructed around it.
        /// </summary>
        public VoiceInputForm()
        {
            InitializeComponent();
            fXlateHelper = new XlateHelperClass();
            fLanguagePairMenu = new DalleTia.TSLanguagePairMenu.TSLanguagePairMenuClass(fXlateHelper);
        }

        /// 音声認識
        private static SpeechRecognitionEngine engine;
        /// <summary>
        /// Static like engine, so shared by every instance of the form; reset by
        /// EnginePairToSourceTarget and prefixed to status and dialog texts.
        /// </summary>
        private static string fUISourceLanguage = "日本語";
        /// <summary>
        /// lvxMSG1_5, lvxMSG3 and lvxMSG5 are shown after fUISourceLanguage, so they start
        /// mid-sentence.
        /// </summary>
        private const string lvxMSG1 = "音声認識に対応した言語が見つかりません。\r\nコントロールパネルまたはPCの設定からご確認ください。";
        private const string lvxMSG1_5 = " は音声認識で使用できる言語の一覧にありません。\r\nコントロールパネルまたはPCの設定から言語を追加してください。";
        private const string lvxMSG2 = "音声認識のセットアップが済んでいないか、マイクが接続されていない可能性があります。\r\nコントロールパネルまたはPCの設定からご確認ください。";
        private const string lvxMSG3 = "を聞き取っています・・・\r\n話し終わったらマイクボタンを押してください。";
        private const string lvxMSG4 = "マイクボタンを押してから話してください。";
        private const string lvxMSG5 = "は音声認識で使用できる言語の一覧にありません。";
        private const string lvxMSG1_url = "";
        private const string lvxMSG2_url = "";

        /// <summary>
        /// Unchecking Mic first runs Mic_CheckedChanged, which stops dictation and sends any text
        /// with the old pair and style; both setters are forced so menus and engine prefs refresh
        /// even for unchanged values.
        /// </summary>
        public void SetCommandParam(int lCommand, string strCommand, string strLanguagePair, string strStyleName)
        {
            if (Mic.Checked)
            {
                Mic.Checked = false;
            }
            SetPair(strLanguagePair, true);
            SetStyle(strStyleName, true);
            if (VoiceInputEnable)
            {
                Mic.Checked = true;
            }
        }
        /// <summary>
        /// LoadでMenuSet(PairMenuとStyleMenu)
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void VoiceInputForm_Load(object sender, EventArgs e)
        {
            // Replaces the designer text of the style-manager item at runtime.
            toolMenuStyleManager.Text = MENU_STYLEMANAGER;
            if (System.Speech.Recognition.SpeechRecognitionEngine.InstalledRecognizers().Count > 0)
            {
                string cultureName, languageName;
                // Every installed recognizer is visited, but only the first one per language name
                // is kept.
                foreach (System.Speech.Recognition.RecognizerInfo ri in System.Speech.Recognition.SpeechRecognitionEngine.InstalledRecognizers())
                {
                    cultureName = ri.Culture.EnglishName;
                    // For a culture English name of "Japanese (Japan)" the text before the
                    // parenthesis is "Japanese", which becomes the key.
                    languageName = cultureName.Substring(0, cultureName.IndexOf("(")).Trim();
                    if (!fRecInfo.ContainsKey(languageName))
                    {
                        fRecInfo.Add(languageName, ri);
                    }
                }
            }
            // The pair menu is built before SetPair so it can mark fCurrentLanguagePair;
            // forceUpdate is true because the fields already hold these values and nothing would
            // be populated otherwise.
            SetupPairMenu();
            SetPair(fCurrentLanguagePair, true);
            SetStyle(fCurrentStyleName, true);
        }
        /// <summary>
        /// マイクボタンが押された時
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Mic_CheckedChanged(object sender, EventArgs e)
        {
            // Any exception in either branch is caught and ignored.
            try
            {
                if (Mic.Checked)
                {
                    // Cleared so only this session's speech is sent when Mic is unchecked.
                    Source.Text = "";
                    SetStateText(fUISourceLanguage + VoiceInputForm.lvxMSG3);
                    // Recreates the engine for the current source language; with no matching
                    // recognizer the existing static engine is used as it is.
                    if (fRecInfo.ContainsKey(fSourceLanguage))
                    {
                        InitializeSpeech(fRecInfo[fSourceLanguage]);
                    }
                    // A new dictation grammar is loaded each time; Multiple keeps recognizing
                    // phrases until RecognizeAsyncStop.
                    DictationGrammar grammar = new DictationGrammar();
                    engine.LoadGrammar(grammar);
                    engine.RecognizeAsync(RecognizeMode.Multiple);
                }
                else
                {
                    // The engine is stopped, then disposed; the next check recreates it through
                    // InitializeSpeech.
                    engine.RecognizeAsyncStop();
                    engine.Dispose();
                    // 解析
                    if (Source.Text.Length > 0)
                    {
                        // Empty text is not sent; the assistant receives the text with the current
                        // pair and style.
                        fXlateHelper.LaunchKoryaAppletEx(fProgID_TranslationAssistant, 0, Source.Text, fCurrentLanguagePair, fCurrentStyleName);
                    }
                    SetStateText(VoiceInputForm.lvxMSG4);
                }
            }
            catch (Exception ex)
            {
            }
        }
        /// <summary>
        /// 閉じるボタンが押された時
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void FormClose_Click(object sender, EventArgs e)
        {
            this.Close();
        }
        /// <summary>
        /// Formが閉じる時、オブジェクトの破棄
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void VoiceInputForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Disposes the shared engine and releases fXlateHelper through
            // Marshal.ReleaseComObject when it is a COM object.
            if (engine != null)
            {
                engine.Dispose();
            }
            if (fXlateHelper != null)
            {
                if (System.Runtime.InteropServices.Marshal.IsComObject(fXlateHelper)) System.Runtime.InteropServices.Marshal.ReleaseComObject(fXlateHelper);
            }
        }

        /// <summary>
        /// 音声認識の初期化
        /// </summary>
        /// <param name="ri"></param>
        /// <returns></returns>
        private bool InitializeSpeech(RecognizerInfo ri)
        {
            // Returns true on success and false on any failure; SetPair stores the result in
            // VoiceInputEnable.
            try
            {
                // The field is static and holds one engine, so the previous one is disposed before
                // being replaced.
                if (engine != null)
                {
                    engine.Dispose();
                }
                engine = new SpeechRecognitionEngine(ri);
                engine.SetInputToDefaultAudioDevice();
                // Handlers are attached to each new engine because the old one, with its
                // subscriptions, has been disposed.
                engine.SpeechRecognized += new EventHandler<SpeechRecognizedEventArgs>(engine_SpeechRecognized);
                engine.SpeechRecognitionRejected += new EventHandler<SpeechRecognitionRejectedEventArgs>(engine_SpeechRecognitionRejected);
                // A new Bitmap is built from the resource image for the button in both branches.
                this.Mic.Image = new System.Drawing.Bitmap(Properties.Resources.microphone);
                this.Mic.Enabled = true;
                return true;
            }
            catch (Exception ex)
            {
                // On failure the mic button shows the disabled image, cannot be pressed, and a
                // modal dialog opens.
                this.Mic.Image = new System.Drawing.Bitmap(Properties.Resources.microphone_no);
                this.Mic.Enabled = false;
                SetStateText(VoiceInputForm.lvxMSG2);
                ShowMessage("", VoiceInputForm.lvxMSG2);
                return false;
            }
        }
        /// <summary>
        /// 音声認識された時
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void engine_SpeechRecognized(object sender, SpeechRecognizedEventArgs e)
        {
            // For Japanese, ASCII punctuation is swapped, e.g. "はい,そう." becomes "はい、そう。"; phrases
            // are appended with no separator.
            if (e.Result == null)
                return;
            string text = e.Result.Text;
            if (fSourceLanguage == "Japanese")
            {
                text = text.Replace(",", "、").Replace(".", "。");
            }
            Source.Text += text;
        }
        /// <summary>
        /// 音声認識できなかった時
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void engine_SpeechRecognitionRejected(object sender, SpeechRecognitionRejectedEventArgs e)
        {
        }
        /// <summary>
        /// 説明文書き込み
        /// </summary>
        /// <param name="text"></param>
        private void SetStateText(string text)
        {
            this.State.Text = text;
        }

        /// <summary>
        /// PairMenu を作成する
        /// </summary>
        private void SetupPairMenu()
        {
            // Pairs is read as strings and assigned back as the object array produced by
            // list.ToArray().
            System.Collections.ArrayList list = new ArrayList();
            foreach (string pair in fLanguagePairMenu.Pairs)
            {
                list.Add(pair);
            }
            fLanguagePairMenu.Pairs = list.ToArray();

            // Builds the drop-down under toolButtonLanguagePair, wiring each item to
            // toolButtonLanguagePairMenu_Click and marking fCurrentLanguagePair.
            fLanguagePairMenu.SetupPairMenu(toolButtonLanguagePair, new System.EventHandler(this.toolButtonLanguagePairMenu_Click), false, fCurrentLanguagePair);
        }

        /// <summary>
        /// Pair選択
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void toolButtonLanguagePairMenu_Click(object sender, EventArgs e)
        {
            // The mic is unchecked before SetPair, so any text already collected goes to the
            // translation assistant with the pair and style it was spoken in.
            if (Mic.Checked)
            {
                Mic.Checked = false;
            }
            // Maps the clicked menu item back to its pair string.
            string clickedPair = fLanguagePairMenu.ClickedLanguagePair(sender);
            // forceUpdate is false, so choosing the current pair skips the menu rebuild, but
            // speech is still reinitialized below.
            SetPair(clickedPair, false);
        }
        /// <summary>
        /// Pairの中から一つ選択
        /// </summary>
        /// <param name="pair"></param>
        /// <param name="forceUpdate"></param>
        /// <returns></returns>
        private bool SetPair(string pair, bool forceUpdate)
        {
            // The style lists and style menu are rebuilt only when the pair changes or an update
            // is forced.
            if (fCurrentLanguagePair != pair || forceUpdate)
            {
                fCurrentLanguagePair = pair;
                fLanguagePairMenu.CurrentLanguagePair = pair;
                // このPairで使用できるスタイルを取得する
                object styles = fXlateHelper.GetPrefsNames(fCurrentLanguagePair);
                // With no styles for the pair, a single entry with an empty key and the display
                // name 一般 is used.
                if (styles != null)
                {
                    this.m_styles = (System.Array)styles;
                    this.m_uiStyles = (System.Array)fXlateHelper.GetUIPrefsNames2(fCurrentLanguagePair, styles);
                }
                else
                {
                    this.m_styles = new string[] { "" };
                    this.m_uiStyles = new string[] { "一般" };
                }

                // スタイルメニューを初期化する
                SetupStyleMenu(fCurrentLanguagePair);
                // If the current style key is not offered for the new pair, the first style in
                // m_styles is chosen.
                if (Array.IndexOf(this.m_styles, fCurrentStyleName) < 0)
                {
                    fCurrentStyleName = (string)m_styles.GetValue(0);
                }
                // Forced so engine prefs, button text and checkmarks follow the rebuilt menu.
                SetStyle(fCurrentStyleName, true);
            }
            // Runs whether or not the pair changed, so the recognizer always follows the current
            // source language.
            this.EnginePairToSourceTarget();
            //音声認識のため、日本語か英語かで聞き取る言語を分ける
            if (fRecInfo.Count > 0 && fRecInfo.ContainsKey(fSourceLanguage))
            {
                // On success the status line tells the user to press the mic button.
                VoiceInputEnable = InitializeSpeech(fRecInfo[fSourceLanguage]);
                if (VoiceInputEnable)
                {
                    //マイクボタンを押してください
                    SetStateText(VoiceInputForm.lvxMSG4);
                }
            }
            else
            {
                // With no recognizer for the source language, a dialog and status message report
                // it and the mic button is disabled.
                ShowMessage("", fUISourceLanguage + lvxMSG1_5);
                //英語は音声認識で使用できる言語の一覧にありません。
                SetStateText(fUISourceLanguage + lvxMSG5);

                this.Mic.Image = new System.Drawing.Bitmap(Properties.Resources.microphone_no);
                this.Mic.Enabled = false;
                VoiceInputEnable = false;
            }

            // Always returns true; failures show only through VoiceInputEnable and the mic state.
            return true;
        }
        /// <summary>
        /// Pairの文字から日本語、英語を分ける
        /// </summary>
        private void EnginePairToSourceTarget()
        {
            // For "English to Japanese" the first space is at 7, giving "English"; the last space
            // is at 10, giving "Japanese".
            int index;
            index = fCurrentLanguagePair.IndexOf(' ');
            fSourceLanguage = fCurrentLanguagePair.Substring(0, index);

            index = fCurrentLanguagePair.LastIndexOf(' ');
            fTargetLanguage = fCurrentLanguagePair.Substring(index + 1);

            // Asks the helper for the display name of the source language, which later prefixes
            // status texts.
            fUISourceLanguage = fXlateHelper.GetUILanguageName(fSourceLanguage, UILANGUAGETYPE.UILANGUAGE_LANGUAGE_ONLY, UILANGUAGESHORTCUT.UILANGUAGE_SHORTCUT_FALSE);
        }

        /// <summary>
        /// スタイルメニューを作成する
        /// </summary>
        /// <param name="pair"></param>
        private void SetupStyleMenu(string pair)
        {
            //Buttonの一覧削除
            int i;
            // Style items sit before the first separator; i counts them, or equals Count when
            // there is no separator.
            for (i = 0; i < toolButtonStyle.DropDownItems.Count; i++)
            {
                ToolStripItem item = toolButtonStyle.DropDownItems[i];
                if (item is ToolStripSeparator)
                {
                    break;
                }
            }
            // Removing index 0 i times deletes only the style items, leaving the separator and
            // style-manager item.
            for (int j = 0; j < i; j++)
            {
                toolButtonStyle.DropDownItems.RemoveAt(0);
            }
            
            //Buttonの一覧設置
            for (int j = 0; j < m_styles.Length; j++)
            {
                ToolStripMenuItem menuItem = new ToolStripMenuItem();
                menuItem.Text = (string)m_uiStyles.GetValue(j);
                menuItem.Tag = m_styles.GetValue(j);
                menuItem.Click += new System.EventHandler(this.TranslateStyle_Click);
                toolButtonStyle.DropDownItems.Insert(j, menuItem);
            }
        }
        /// <summary>
        /// 大辞林とか入力感じとかmedicalの種類選択
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void TranslateStyle_Click(object sender, EventArgs e)
        {
            ToolStripItem menu = (ToolStripItem)sender;
            // The key comes from Tag; forceUpdate is false, so clicking the current style does
            // nothing.
            string style = (string)menu.Tag;
            // SetStyle
            SetStyle(style, false);
        }
        /// <summary>
        /// 選択したStyleを表示
        /// </summary>
        /// <param name="style"></param>
        /// <param name="forceUpdate"></param>
        /// <returns></returns>
        private bool SetStyle(string style, bool forceUpdate)
        {
            // The engine prefs, button text and checkmarks are updated only when the style changes
            // or an update is forced.
            if (fCurrentStyleName != style || forceUpdate)
            {
                fCurrentStyleName = style;
                try
                {
                    // A failure here is ignored, and the button text and checkmarks are still
                    // updated.
                    fXlateHelper.SetEnginePairAndPrefs(fCurrentLanguagePair, fCurrentStyleName);
                }
                catch (Exception exception)
                {
                }
                // Falls back to the raw key when it has no display name in m_uiStyles.
                string UIStyle = GetUIStyle(fCurrentStyleName);
                if (UIStyle == string.Empty)
                {
                    UIStyle = fCurrentStyleName;
                }

                toolButtonStyle.Text = StrUtil.MakeUIString(this, UIStyle, toolButtonStyle.Font,
                                                        constStyleMenuWidth);
                // Only items before the separator are style entries; the one whose Tag equals the
                // current key is checked.
                foreach (ToolStripItem item in toolButtonStyle.DropDownItems)
                {
                    if (item is System.Windows.Forms.ToolStripSeparator)
                    {
                        break;
                    }
                    ToolStripMenuItem menu = (ToolStripMenuItem)item;
                    if ((string)menu.Tag == fCurrentStyleName)
                    {
                        menu.Checked = true;
                    }
                    else
                    {
                        menu.Checked = false;
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Linear search of m_styles; returns the display name at the same index, or string.Empty
        /// if the key is absent.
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
        /// <summary>
        /// StyleManagerClick
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void toolMenuStyleManager_Click(object sender, EventArgs e)
        {
            if (fXlateHelper != null)
            {
                // Passes the window handle as an Int32 with the current pair and style.
                fXlateHelper.ShowTranslationStyleManager(this.Handle.ToInt32(), 0, fCurrentLanguagePair, fCurrentStyleName);
            }
        }

        /// <summary>
        /// Opens a modal MessageForm; pressing its button returns OK, which opens help with url.
        /// </summary>
        public void ShowMessage(string url, string message)
        {
            using (MessageForm messageform = new MessageForm(message))
            {
                if (messageform.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                {
                    LaunchHtmlHelp(url);
                }
            }
        }
        /// <summary>
        /// Reads the install folder from HKLM, then opens folder + "\DotNetModules\" +
        /// fHelpFileName; a missing key, value or file raises an exception, which returns false.
        /// </summary>
        public bool LaunchHtmlHelp(string contents)
        {
            try
            {
                RegistryKey regKey = Registry.LocalMachine.OpenSubKey(fHelpInfoKey);
                object installFolder = regKey.GetValue(fHelpInfoName);
                regKey.Close();
                string folderPath = (string)installFolder;

                string fileFullPath = folderPath + @"\DotNetModules\" + fHelpFileName;
                Help.ShowHelp(null, fileFullPath, "");
            }
            catch
            {
                return false;
            }
            return true;
        }
    }
}
