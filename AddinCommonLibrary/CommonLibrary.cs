/*
 * Wraps the translation COM helpers for the Office add-ins. It keeps the current engine pair,
 * source language, target language and style. It fills the lists that UI combo boxes read by
 * index, and saves and restores the selection under a per-caller registry subkey. It also starts
 * the translation and dictionary applets. For the touch feature, a 500 ms timer polls the pointer
 * and reads the word or sentence under it, either through the touch library or, on failure or on
 * Windows 10, through UI Automation or the Excel helper. The text is then passed to a lookup or
 * translation form. The usual order is LoadEngineStatus, then InitializeEngines, then
 * InitializeStyles, because each reads what the one before it set.
 */
using System.Windows.Automation;
using System.Windows.Automation.Text;
using ExcelHelper;
using System;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Windows.Threading;
using System.Runtime.CompilerServices;
using Microsoft.CSharp.RuntimeBinder;

namespace AddinCommonLibrary
{
	public class CommonLibrary
	{
		private const string c_execTranslatorAssistantLight
			= "\\K19TranslatorAssistantLightApp.exe";

		/// <summary>
		/// Central COM helper used for availability checks, UI names, translation, touch-word
		/// lookup and applet launches; created in the constructor and released by SaveEngineStatus.
		/// </summary>
		private LVXHELPERLib.XlateHelper fXlateHelper = null;
		private FILTERLANGUAGESLib.FilterLanguagePair fFilterLang = null;
		private LVXHELPERLib.VBAHelper fVBAHelper = null;
		private TAROHELPERLib.HelperCom fTaroHelper = null;

		// Korya2のMicrosoft Office Addin用起動関数実行時のProgID
		private const string fProgID_TranslationAssistantLight
			= "K19TranslatorAssistantLight.Application";
		private const string fProgID_DictionaryBrowserLight
			= "K19DictionaryBrowserLight.Application";
		private const string fProgID_SearchTranslator
			= "K19SearchTranslator.Application";
		private const string fProgID_TranslationStyleManager
			= "K19TranslationStyleManager.Application";
		private const string fProgID_Agent = "K19Agent.LVSpeech";
		private const string fProgID_TranslationAssistant
			= "K19TranslationAssistant.Application";

		// Korya2の翻訳エンジン設定状態がレジストリに書き込まれているサブキー
		private const string fStatusRegistryKey
			= "Software\\DalleTia_Corp\\KoryaV19\\Addin2007";
		// 各キーの名称
		private const string fEnginePairName = "EnginePair";
		private const string fEngineSourceName = "EngineSource";
		private const string fEngineTargetName = "EngineTarget";
		private const string fEngineStyleName = "EngineStyle";

		private const string fHelpInfoKey = "SOFTWARE\\DalleTia_Corp\\KoryaV19";
		private const string fHelpInfoName = "InstallFolder";

		[StructLayout(LayoutKind.Sequential)]
		private struct POINT
		{
			public int x;
			public int y;
		}
		private static string result = "";
		/// <summary>
		/// Becomes false when SyncTranslate starts, and true again when that call throws or when
		/// IsCancel returns true; IsTranslationOK reports it.
		/// </summary>
		private bool g_TranslationOK;

		/// <summary>
		/// Current selection as engine strings such as "English to Japanese"; the pair must contain
		/// spaces so EnginePairToSourceTarget can split it.
		/// </summary>
		private string fEnginePair = null;
		private string fSourceLanguage = null;
		private string fTargetLanguage = null;
		private string fEngineStyle = null;

		/// <summary>
		/// Engine strings from the filter helper (or the fixed English/Japanese lists); the
		/// Selected* properties and Set*Index methods index into these.
		/// </summary>
		private Array fEnginePairs = null;
		private Array fSourceLanguages = null;
		private Array fTargetLanguages = null;
		private Array fEngineStyles = null;

		/// <summary>
		/// Display names built from the matching raw arrays in the same order, so index i here
		/// names element i of the raw array.
		/// </summary>
		private Array fEnginePairsUI = null;
		private Array fSourceLanguagesUI = null;
		private Array fTargetLanguagesUI = null;
		private Array fEngineStylesUI = null;

		/// <summary>
		/// Polls the pointer every 500 ms while touch is on; each tick calls WatchByTouch unless
		/// the pointer is over a touch form.
		/// </summary>
		private DispatcherTimer touchTimer;

		private LOGICALTECHTOUCHLIBLib.LogicalTechTouchLib m_TouchLib;
		/// <summary>
		/// A 10x10 box around the last polled point; while the pointer stays inside it, the
		/// touch-library path does nothing.
		/// </summary>
		private Rectangle m_LastTouchRect;
		private String m_lastTouchSentence;
		private String m_lastTouchWord;
		private String m_lastTouchLangPair;
		private String m_lastTouchTranStyle;
		private WATCHCOMMAND m_watchCommand;
		private bool m_watch = false;
		/// <summary>
		/// Set by the forms' mouse enter and leave events, so the timer skips polling while the
		/// pointer is over a touch form.
		/// </summary>
		private bool fMouseOnTouchForm = false;
		private Panel.DictionaryBrowserLight.DictionaryBrowserLightForm
			fTouchLookupForm = null;
		private Panel.TranslatorAssistantLight.TranslationAssistantLightForm
			fTouchTranslationForm = null;

		private AddinExcelHelper fexcelhelper;

		private string currentProgramName;

		/// <summary>
		/// Last text handed to a form; identical text is not sent again. SetTouch does not clear
		/// it.
		/// </summary>
		private String m_lastSentText = "";
		private bool IsWIN10;

		/// <summary>
		/// If any COM creation throws, the later steps, including the timer setup, are skipped and
		/// the exception is swallowed.
		/// </summary>
		public CommonLibrary()
		{
			try
			{
				fXlateHelper = new LVXHELPERLib.XlateHelper();
				fFilterLang = new FILTERLANGUAGESLib.FilterLanguagePair();
				fVBAHelper = new LVXHELPERLib.VBAHelper();
				fTaroHelper = new TAROHELPERLib.HelperCom();

				g_TranslationOK = true;
				//タッチ用のタイマー初期化
				touchTimer = new DispatcherTimer();
				touchTimer.Tick += new EventHandler(touchTimer_Tick);
				touchTimer.Interval = new System.TimeSpan(0, 0, 0, 0, 500);

				fexcelhelper = new AddinExcelHelper();
			}
			catch (Exception)
			{
			}
		}

		// Touch check timer
		private void touchTimer_Tick(Object sender, EventArgs e)
		{
			try
			{
				// Stopping before the work and starting again after it makes the next 500 ms count
				// from the end of this tick's work.
				touchTimer.Stop();

				if (!fMouseOnTouchForm)
				{
					if (m_watch)
					{
						WatchByTouch();
					}
				}

				//タイマーを再開
				touchTimer.Start();
			}
			catch (Exception)
			{
			}
		}
		/// <summary>
		/// Turns polling on or off and records whether the Windows 10 path is used. The touch
		/// library is created once, and only when not on Windows 10. Clearing the last box and
		/// strings lets the first poll after enabling read text even if the pointer has not moved.
		/// Errors are shown in a message box.
		/// </summary>
		public void SetTouch(bool watch, bool win10)
		{
			try
			{
				m_watch = watch;
				IsWIN10 = win10;
				//タッチのON/OFFを管理用のグローバル変数にセットする
				if (watch)
				{
					if (m_TouchLib == null && !win10)
					{
						m_TouchLib = new LOGICALTECHTOUCHLIBLib.LogicalTechTouchLib();
						m_TouchLib.Initialize();
					}
					fMouseOnTouchForm = false;

					m_LastTouchRect.X = 0;
					m_LastTouchRect.Y = 0;
					m_LastTouchRect.Width = 0;
					m_LastTouchRect.Height = 0;
					m_lastTouchSentence = String.Empty;
					m_lastTouchWord = String.Empty;
					m_lastTouchLangPair = String.Empty;
					m_lastTouchTranStyle = String.Empty;
					//タッチ用のタイマーを開始
					touchTimer.Start();
				}
				else
				{
					//タッチ用のタイマーを停止
					touchTimer.Stop();
				}
			}
			catch (Exception ex)
			{
				MessageBox.Show(ex.ToString());
			}
		}

		// カーソル位置をチェックする
		public void WatchByTouch()
		{
			// ViewにPointerが乗っていない場合は何もしない
			try
			{
				bool success = false;
				string touchText = "";

				if (!IsWIN10)
				{
					if (m_TouchLib == null)
					{
						return;
					}
					//コレクションを検索する
					Point pt = Control.MousePosition;
					// マウスの位置が前回調べた単語上なら何もしない
					if (m_LastTouchRect.Contains(pt))
					{
						return;
					}
					m_LastTouchRect.X = pt.X - 5;
					m_LastTouchRect.Y = pt.Y - 5;
					m_LastTouchRect.Width = 10;
					m_LastTouchRect.Height = 10;

					int x = pt.X;
					int y = pt.Y;
					switch (m_watchCommand)
					{
						default:
							break;

						// Translate uses only the touched sentence; the rectangle and the other
						// outputs are ignored.
						case WATCHCOMMAND.TRANSLATE:
							{
								int rectX;
								int rectY;
								int rectWidth;
								int rectHeight;
								string lastSentence;
								string lastChunk;
								string touchSentence;
								m_TouchLib.GetText(fEnginePair, fEngineStyle, x, y,
									out rectX, out rectY, out rectWidth, out rectHeight,
									out lastSentence, out lastChunk, out touchSentence);

								if (touchSentence != null && touchSentence != string.Empty)
								{
									// The sentence is the result even when it is the one last
									// seen, so the fallback below does not replace it; m_lastSentText
									// keeps it from being sent twice.
									m_lastTouchSentence = touchSentence;
									m_lastTouchLangPair = fEnginePair;
									m_lastTouchTranStyle = fEngineStyle;
									touchText = touchSentence;
									success = true;
								}
							}
							break;

						case WATCHCOMMAND.LOOKUP:
							{
								int rectX;
								int rectY;
								int rectWidth;
								int rectHeight;
								string lastSentence;
								string lastChunk;
								string touchSentence;
								m_TouchLib.GetText(fEnginePair, fEngineStyle, x, y,
									out rectX, out rectY, out rectWidth, out rectHeight,
									out lastSentence, out lastChunk, out touchSentence);
								// Lookup needs all three strings; otherwise success stays false
								// and the fallback runs.
								if (lastSentence != null && !string.IsNullOrEmpty(lastSentence)
									&& lastChunk != null && !string.IsNullOrEmpty(lastChunk)
									&& touchSentence != null && !string.IsNullOrEmpty(touchSentence))
								{
									string firstWord = lastSentence;
									string lastWord = lastChunk;
									// One trailing period is removed, so "word." becomes "word"
									// before the lookup.
									if (firstWord.EndsWith("."))
									{
										firstWord = firstWord.Substring(0, firstWord.Length - 1);
									}
									if (lastWord.EndsWith("."))
									{
										lastWord = lastWord.Substring(0, lastWord.Length - 1);
									}

									// The first word is sent unless the helper returns a word
									// below that is new, or the pair or style has changed.
									touchText = firstWord;
									success = true;

									fXlateHelper.SetEnginePairAndPrefs(fEnginePair, fEngineStyle);
									int ret = fXlateHelper.LookupTouchWord(firstWord, lastWord, touchSentence, out String touchWord);

									// 戻り値とtouchWordの両方に値があれば変換後文字列を表示する
									if (ret != 0 && !string.IsNullOrEmpty(touchWord))
									{
										if (touchWord != m_lastTouchWord ||
											m_lastTouchLangPair != fEnginePair ||
											m_lastTouchTranStyle != fEngineStyle)
										{
											m_lastTouchWord = touchWord;
											m_lastTouchLangPair = fEnginePair;
											m_lastTouchTranStyle = fEngineStyle;
											touchText = touchWord;
										}
									}
								}
							}
							break;
					}
				}

				if (!success)
				{
					// Cursor.Position is in screen coordinates, which both RangeFromPoint and the
					// Excel helper receive here.
					Point pt = Cursor.Position;
					AutomationElement element = GetElement(this.currentProgramName);
					if (element != null)
					{
						// Excel and every Windows 10 case go through the Excel helper, whatever
						// the program; other programs use the UIA text pattern.
						if (this.currentProgramName == "EXCEL" | IsWIN10)
						{
							int touchCommand = 0;
							if (this.m_watchCommand == WATCHCOMMAND.LOOKUP)
								touchCommand = 1;
							/* CMD = 0 > SENTENCE, 1 > WORD */
							touchText = fexcelhelper.GetTouchWord(touchCommand, pt.X, pt.Y);
						}
						else
						{
							object patternObject;
							if (element.TryGetCurrentPattern(TextPattern.Pattern, out patternObject))
							{
								TextPattern textpattern = (TextPattern)patternObject;
								// The degenerate range at the point is widened to the paragraph
								// for translation or to the word for lookup; GetText(-1) returns
								// it without a length limit.
								TextPatternRange range = textpattern.RangeFromPoint(new System.Windows.Point(pt.X, pt.Y));
								if (range != null)
								{
									switch (m_watchCommand)
									{
										case WATCHCOMMAND.TRANSLATE:
											range.ExpandToEnclosingUnit(TextUnit.Paragraph);
											break;

										case WATCHCOMMAND.LOOKUP:
											range.ExpandToEnclosingUnit(TextUnit.Word);
											break;
									}

									touchText = range.GetText(-1);
								}
							}
						}
						// An empty result leaves success false, so nothing is sent.
						if (touchText.Length > 0)
							success = true;
					}
				}

				// A trailing vertical-tab character is removed, and then the text is sent only if
				// it differs from the last text sent.
				if (success)
				{
					// Sentence의 마지막 행에 <|>가 있으면 제거한다.
					if (touchText.EndsWith("\u000B"))
							touchText = touchText.Substring(0, touchText.Length - 1);
					// m_lastSentText stops identical text from being sent again, whichever path produced
					// it.
					if (touchText != m_lastSentText)
					{
						m_lastSentText = touchText;
						switch (m_watchCommand)
						{
							case WATCHCOMMAND.TRANSLATE:
								TranslateTouchCommand(touchText);
								break;

							case WATCHCOMMAND.LOOKUP:
								LookupTouchCommand(touchText);
								break;
						}
					}
				}
			}
			catch (Exception)
			{
			}
		}

		// Windows UIA API
		private static AutomationElement GetElement(String programname)
		{
			Process[] processes = Process.GetProcessesByName(programname);
			return AutomationElement.FromHandle(processes[0].MainWindowHandle);
		}

		// タッチで翻訳させる
		private void TranslateTouchCommand(string text)
		{
			try
			{
				fTouchTranslationForm.SetCommandParam
					(
						0, text, fEnginePair, fEngineStyle
					);
			}
			catch
			{
			}
		}

		// タッチで辞書を引かせる
		private void LookupTouchCommand(string text)
		{
			try
			{
				fTouchLookupForm.SetCommandParam
					(
						0, text, fEnginePair, fEngineStyle
					);
			}
			catch
			{
			}
		}

		/// <summary>
		/// Command 1 selects translation; any other value selects lookup. The program name recorded
		/// here decides the fallback path in WatchByTouch.
		/// </summary>
		public void ShowWatchForm(int command, string currentprogram)
		{
			currentProgramName = currentprogram;
			if (command == 1)
			{
				m_watchCommand = WATCHCOMMAND.TRANSLATE;
				ShowTouchTranslationForm();
			}
			else
			{
				m_watchCommand = WATCHCOMMAND.LOOKUP;
				ShowTouchLookupForm();
			}
		}
		public void HideWatchForm()
		{
			HideTouchTranslationForm();
			HideTouchLookupForm();
		}

		// タッチフォルダの表示
		private void ShowTouchTranslationForm()
		{
			try
			{
				// 訳文表示用のフォームがなければ新規に作成する
				if (fTouchTranslationForm == null)
				{
					fTouchTranslationForm
						= new Panel.TranslatorAssistantLight
							.TranslationAssistantLightForm();
					if (fTouchTranslationForm == null)
					{
						return;
					}
					fTouchTranslationForm.FormClosed += fTouchTranslationForm_FormClosed;
					fTouchTranslationForm.TouchMouseEnter += fTouchTranslationForm_TouchMouseEnter;
					fTouchTranslationForm.TouchMouseLeave += fTouchTranslationForm_TouchMouseLeave;
				}

				// アイコンを登録
				fTouchTranslationForm.Icon = Properties.Resources.TouchIcon;
				// タイトルを設定
				fTouchTranslationForm.Text = "タッチ翻訳";
				fTouchTranslationForm.Show();
			}
			catch (Exception ex)
			{
				MessageBox.Show(ex.ToString());
			}
		}

		// マウスが表示用フォームに乗ったとき
		private void fTouchTranslationForm_TouchMouseEnter(object sender, EventArgs e)
		{
			fMouseOnTouchForm = true;
		}

		// マウスが表示フォームから離れたとき
		private void fTouchTranslationForm_TouchMouseLeave(object sender, EventArgs e)
		{
			fMouseOnTouchForm = false;
		}

		// 表示用フォームがクローズされたとときの処理
		private void fTouchTranslationForm_FormClosed(object sender, FormClosedEventArgs e)
		{
			fTouchTranslationForm = null;
			SetTouch(false, false);
			HideWatchForm();
		}

		// タッチ翻訳表示用フォームを隠す
		public void HideTouchTranslationForm()
		{
			if (fTouchTranslationForm != null)
			{
				fTouchTranslationForm.Hide();
			}
		}

		// タッチ辞書引きフォームの生成と表示
		private void ShowTouchLookupForm()
		{
			// フォームがなければ生成する
			if (fTouchLookupForm == null)
			{
				fTouchLookupForm
					= new Panel.DictionaryBrowserLight.DictionaryBrowserLightForm();
				if (fTouchLookupForm == null)
				{
					return;
				}
				fTouchLookupForm.FormClosed += TouchLookupForm_FormClosed;
				fTouchLookupForm.TouchMouseEnter += TouchForm_MouseEnter;
				fTouchLookupForm.TouchMouseLeave += TouchForm_MouseLeave;
			}

			// アイコンを登録
			fTouchLookupForm.Icon = Properties.Resources.TouchIcon;
			// タイトルを設定
			fTouchLookupForm.Text = "タッチ辞書引き";
			fTouchLookupForm.Show();
		}

		// マウスが表示用フォームの上にきたとき
		private void TouchForm_MouseEnter(object sender, EventArgs e)
		{
			fMouseOnTouchForm = true;
		}

		// マウスが表示用フォームから離れたとき
		private void TouchForm_MouseLeave(object sender, EventArgs e)
		{
			fMouseOnTouchForm = false;
		}

		// フォームがクローズされたとき
		private void TouchLookupForm_FormClosed(object sender, FormClosedEventArgs e)
		{
			fTouchLookupForm = null;
			// タッチ辞書引きのタイマーを止める
			SetTouch(false, false);
			HideWatchForm();
		}

		// タッチ辞書引きを隠す
		public bool HideTouchLookupForm()
		{
			try
			{
				if (fTouchLookupForm != null)
				{
					fTouchLookupForm.Hide();
				}
			}
			catch (Exception)
			{
			}
			return true;
		}

		// タッチフォームがあるか
		public bool ExistWatchForm(int command)
		{
			bool success = false;
			// クリックで処理
			switch (command)
			{
				case (int)WATCHCOMMAND.TRANSLATE:		// タッチ訳読み
					if (fTouchTranslationForm != null && fTouchTranslationForm.Visible)
					{
						success = true;
						fTouchTranslationForm.Hide();
					}
					break;

				case (int)WATCHCOMMAND.LOOKUP:		// タッチ辞書引き
					{
						if (fTouchLookupForm != null && fTouchLookupForm.Visible)
						{
							success = true;
							// タッチ辞書を隠す
							fTouchLookupForm.Hide();
						}
					}
					break;
			}

			return success;
		}

		/// <summary>
		/// Splits at the first and last space: "English to Japanese" gives "English" (up to index
		/// 7) and "Japanese" (after index 10). A pair with no space throws here.
		/// </summary>
		private void EnginePairToSourceTarget()
		{
			int space = fEnginePair.IndexOf(' ');
			fSourceLanguage = fEnginePair.Substring(0, space);
			space = fEnginePair.LastIndexOf(' ');
			fTargetLanguage = fEnginePair.Substring(space + 1);
		}

		/// <summary>
		/// Loads the pair and language lists and their display names, then makes the current pair
		/// usable if it is not. Three or more pairs try every source and target combination; two
		/// pairs take the first available pair; one pair is taken as is; zero pairs clear the
		/// selection. Any exception returns false.
		/// </summary>
		public bool InitializeEngines(bool isExJonly)
		{
			try
			{
				if (isExJonly)
				{
					// 日英・英日のみ強制的に
					fEnginePairs = Array.CreateInstance(typeof(string), 2);
					fSourceLanguages = Array.CreateInstance(typeof(string), 2);
					fTargetLanguages = Array.CreateInstance(typeof(string), 2);

					fEnginePairs.SetValue("English to Japanese", 0);
					fEnginePairs.SetValue("Japanese to English", 1);

					fSourceLanguages.SetValue("English", 0);
					fSourceLanguages.SetValue("Japanese", 1);
					fTargetLanguages.SetValue("English", 0);
					fTargetLanguages.SetValue("Japanese", 1);
				}
				else
				{
					fEnginePairs = (Array)fFilterLang.GetFilteringLanguagePairs();
					fSourceLanguages = (Array)fFilterLang.GetFilteringLanguages();
					fTargetLanguages = (Array)fFilterLang.GetFilteringLanguages();
				}

				// 翻訳エンジン組み合わせの数が3以上の時
				if (fEnginePairs.Length > 2)
				{
					// 日本語名への変換
					int i = 0;
					int j = 0;
					int k = 0;
					fSourceLanguagesUI = Array.CreateInstance(typeof(string),
						fSourceLanguages.Length);
					foreach (string strLang in fSourceLanguages)
					{
						fSourceLanguagesUI.SetValue
							(
								fXlateHelper.GetUILanguageName
									(
										strLang, LVXHELPERLib.UILANGUAGETYPE
											.UILANGUAGE_LANGUAGE_ONLY,
										LVXHELPERLib.UILANGUAGESHORTCUT
											.UILANGUAGE_SHORTCUT_FALSE
									), i
							);
						i++;
					}
					fTargetLanguagesUI = Array.CreateInstance(typeof(string),
						fTargetLanguages.Length);
					foreach (string strLang in fTargetLanguages)
					{
						fTargetLanguagesUI.SetValue
							(
								fXlateHelper.GetUILanguageName
									(
										strLang, LVXHELPERLib.UILANGUAGETYPE
											.UILANGUAGE_LANGUAGE_ONLY,
										LVXHELPERLib.UILANGUAGESHORTCUT
											.UILANGUAGE_SHORTCUT_FALSE
									), j
							);
						j++;
					}
					fEnginePairsUI = Array.CreateInstance(typeof(string),
						fEnginePairs.Length);
					foreach (string strPair in fEnginePairs)
					{
						fEnginePairsUI.SetValue
							(
								fXlateHelper.GetUILanguagePair
									(
										strPair, LVXHELPERLib.UILANGUAGESHORTCUT
											.UILANGUAGE_SHORTCUT_FALSE),
										k
							);
						k++;
					}

					// 利用可能の翻訳エンジン組み合わせでない場合
					if (fXlateHelper.IsEngineAvailable(fEnginePair) == 0)
					{
						// 原言語のすべての翻訳エンジンで
						foreach (string srclang in fSourceLanguages)
						{
							// 目標言語のすべての翻訳エンジンで
							foreach (string targetlang in fTargetLanguages)
							{
								fEnginePair = srclang + " to " + targetlang;
								// 目標言語で利用可能の翻訳エンジン組み合わせのとき
								if (fXlateHelper.IsEngineAvailable(fEnginePair) != 0)
								{
									fSourceLanguage = srclang;
									fTargetLanguage = targetlang;
									return true;
								}
							}
						}
					}
				}
				else if (fEnginePairs.Length == 2)
				{
					// 日本語名への変換
					int i = 0;
					int j = 0;

					fSourceLanguagesUI = Array.CreateInstance(typeof(string),
						fSourceLanguages.Length);
					foreach (string strLang in fSourceLanguages)
					{
						fSourceLanguagesUI.SetValue
							(
								fXlateHelper.GetUILanguageName
									(
										strLang, LVXHELPERLib.UILANGUAGETYPE
											.UILANGUAGE_LANGUAGE_ONLY,
										LVXHELPERLib.UILANGUAGESHORTCUT
											.UILANGUAGE_SHORTCUT_FALSE
									), i
							);
						i++;
					}

					fTargetLanguagesUI = Array.CreateInstance(typeof(string),
						fTargetLanguages.Length);
					foreach (string strLang in fTargetLanguages)
					{
						fTargetLanguagesUI.SetValue
							(
								fXlateHelper.GetUILanguageName
									(
										strLang, LVXHELPERLib.UILANGUAGETYPE
											.UILANGUAGE_LANGUAGE_ONLY,
										LVXHELPERLib.UILANGUAGESHORTCUT
											.UILANGUAGE_SHORTCUT_FALSE
									), j
							);
						j++;
					}

					// The two display names are built by explicit index instead of a loop.
					fEnginePairsUI = Array.CreateInstance(typeof(string), 2);
					fEnginePairsUI.SetValue
						(
							fXlateHelper.GetUILanguagePair
								(
									(string)fEnginePairs.GetValue(0), LVXHELPERLib
										.UILANGUAGESHORTCUT
										.UILANGUAGE_SHORTCUT_FALSE
								), 0
						);
					fEnginePairsUI.SetValue
						(
							fXlateHelper.GetUILanguagePair
								(
									(string)fEnginePairs.GetValue(1), LVXHELPERLib
										.UILANGUAGESHORTCUT
										.UILANGUAGE_SHORTCUT_FALSE
								), 1
						);

					// 利用可能の翻訳エンジン組み合わせでない場合
					if (fXlateHelper.IsEngineAvailable(fEnginePair) == 0)
					{
						// 翻訳エンジン組み合わせでループ
						foreach (string strPair in fEnginePairs)
						{
							// 利用可能な組み合わせであれば
							if (fXlateHelper.IsEngineAvailable(strPair) != 0)
							{
								fEnginePair = strPair;
								EnginePairToSourceTarget();
								break;
							}
						}
					}
				}
				else if (fEnginePairs.Length == 1)
				{
					// 日本語名への変換
					fEnginePairsUI = Array.CreateInstance(typeof(string), 1);
					fEnginePairsUI.SetValue
						(
							fXlateHelper.GetUILanguagePair
								(
									(string)fEnginePairs.GetValue(0), LVXHELPERLib
										.UILANGUAGESHORTCUT.
											UILANGUAGE_SHORTCUT_FALSE
								), 0
						);

					fEnginePair = (string)fEnginePairs.GetValue(0);

					EnginePairToSourceTarget();
				}
				else
				{
					fEnginePairsUI = Array.CreateInstance(typeof(string), 0);

					fEnginePair = "";

					fSourceLanguage = "";
					fTargetLanguage = "";
				}
			}
			catch
			{
				return false;
			}
			return true;
		}

		// 翻訳スタイル名を初期化する関数
		public bool InitializeStyles()
		{
			// Fills the style lists for the current pair, or empties them when the pair is
			// unavailable. An empty current style takes the first style. If the style list is
			// empty, that GetValue(0) throws and the method returns false.
			try
			{
				if (fXlateHelper.IsEngineAvailable(fEnginePair) == 0)
				{
					fEngineStyles = Array.CreateInstance(typeof(string), 0);
					fEngineStylesUI = Array.CreateInstance(typeof(string), 0);
				}
				else
				{
					fEngineStyles
						= (Array)fXlateHelper.GetPrefsNames(fEnginePair);
					fEngineStylesUI
						= (Array)fXlateHelper.GetUIPrefsNames2(fEnginePair, fEngineStyles);

					if (fEngineStyle == "")
					{
						fEngineStyle = (string)fEngineStyles.GetValue(0);
					}
				}
			}
			catch
			{
				return false;
			}

			return true;
		}

		// タグのサブキー名から登録
		public void LoadEngineStatus(string subkey)
		{
			fEnginePair = "English to Japanese";
			fSourceLanguage = "English";
			fTargetLanguage = "Japanese";
			fEngineStyle = "";
			try
			{
				// 指定のサブキーが無ければその下にキーを作る。そこから読む。
				string key = fStatusRegistryKey + "\\" + subkey;
				Microsoft.Win32.RegistryKey reg = Microsoft.Win32.Registry.CurrentUser
					.CreateSubKey
						(
							key, Microsoft.Win32.RegistryKeyPermissionCheck
								.ReadWriteSubTree
						);
				fEnginePair = (string)reg.GetValue(fEnginePairName, fEnginePair);
				fSourceLanguage = (string)reg.GetValue(fEngineSourceName, fSourceLanguage);
				fTargetLanguage = (string)reg.GetValue(fEngineTargetName, fTargetLanguage);
				fEngineStyle = (string)reg.GetValue(fEngineStyleName, fEngineStyle);
				reg.Close();
			}
			catch
			{
			}
		}

		// COMオブジェクトを解放し、現在の状態をレジストリに保存する
		public void SaveEngineStatus(string subkey)
		{
			try
			{
				if (fXlateHelper != null && Marshal.IsComObject(fXlateHelper))
				{
					Marshal.ReleaseComObject(fXlateHelper);
				}
				if (m_TouchLib != null && Marshal.IsComObject(m_TouchLib))
				{
					Marshal.ReleaseComObject(m_TouchLib);
				}
				// レジストリを開く
				string key = fStatusRegistryKey + "\\" + subkey;
				Microsoft.Win32.RegistryKey reg = Microsoft.Win32.Registry.CurrentUser
					.CreateSubKey
						(
							key, Microsoft.Win32.RegistryKeyPermissionCheck
								.ReadWriteSubTree
						);
				// 現在の状態をレジストリに書き込む
				reg.SetValue(fEnginePairName, fEnginePair);
				reg.SetValue(fEngineSourceName, fSourceLanguage);
				reg.SetValue(fEngineTargetName, fTargetLanguage);
				reg.SetValue(fEngineStyleName, fEngineStyle);
				reg.Close();
			}
			catch
			{
			}
		}

		// Korya2 TranslationAssistantのProgIDアクセスメソッド
		public string TranslationAssistantProgID
		{
			get { return fProgID_TranslationAssistant; }
		}

		// Korya2 LVXhelperで 使用できる翻訳エンジンかを確認するメソッド
		public bool EngineAvailable
		{
			get { return fXlateHelper.IsEngineAvailable(fEnginePair) != 0; }
		}

		// Korya2 Speech6が登録されているかのアクセスメソッド
		public bool AgentSpeechEnabled
		{
			get
			{
				// 普通登録されている
				return DalleTia.Interfaces.ProgIdLookup.Find(fProgID_Agent) != null;
			}
		}

		// 2バイト言語かどうかのチェック
		public bool IsDoubleBytesLanguage(string strLang)
		{
			if (strLang == "Japanese" || strLang == "Chinese" || strLang == "ChineseS"
				|| strLang == "ChineseT" || strLang == "Korean")
			{
				return true;
			}
			return false;
		}
		public bool IsTranslationOK()
		{
			return g_TranslationOK;
		}

		// 共通フォント名の取得
		public bool GetSharedFontName(out string SrcFont, out string DstFont)
		{
			// The outs are set first, so a failed call returns false with empty names.
			SrcFont = "";
			DstFont = "";

			try
			{
				// フォント名を取得する
				fXlateHelper.GetDefaultFontName(fEnginePair, out SrcFont, out DstFont);
			}
			catch
			{
				return false;
			}
			return true;
		}

		// Korya2 翻訳エンジン組み合わせの文字列配列の数
		public int EnginePairCount
		{
			get { return fEnginePairs.Length; }
		}
		// 選択されている翻訳エンジン組み合わせ文字列配列のインデックス
		public int SelectedEnginePair
		{
			// Returns 0 when the current pair is not in the list, so a combo box selects its first
			// item.
			get
			{
				int i = Array.IndexOf(fEnginePairs, fEnginePair);

				return (i == -1) ? 0 : i;
			}
		}
		// 現在選択されている翻訳エンジン組み合わせ文字列（詳しくはヘルプ参照）
		public string CurrentEnginePair
		{
			get { return fEnginePair; }
			set { fEnginePair = value; }
		}
		// 原言語を格納した文字列配列の数
		public int EngineSourceCount
		{
			get { return fSourceLanguages.Length; }
		}
		// 選択されている翻訳エンジンの原言語文字列配列のインデックス
		public int SelectedEngineSource
		{
			get
			{
				int i = Array.IndexOf(fSourceLanguages, fSourceLanguage);
				return (i == -1) ? 0 : i;
			}
		}
		// 選択されている翻訳エンジンの原言語文字列
		public string CurrentEngineSource
		{
			get { return fSourceLanguage; }
			set { fSourceLanguage = value; }
		}
		// 目標言語を格納した文字列配列の数
		public int EngineTargetCount
		{
			get { return fTargetLanguages.Length; }
		}
		// 選択されている翻訳エンジンの目標言語文字列配列のインデックス
		public int SelectedEngineTarget
		{
			get
			{
				int i = Array.IndexOf(fTargetLanguages, fTargetLanguage);
				return (i == -1) ? 0 : i;
			}
		}
		// 現在選択されている翻訳エンジン目標言語文字列
		public string CurrentEngineTarget
		{
			get { return fTargetLanguage; }
			set { fTargetLanguage = value; }
		}
		// 指定番号の翻訳エンジン組み合わせの名前
		public string GetEnginePairName(int index)
		{
			return (string)(fEnginePairsUI.GetValue(index));
		}
		// 指定番号の翻訳エンジン組み合わせの名前を翻訳エンジン組み合わせ文字列に
		// 設定する
		public void SetEnginePairIndex(int selectedIndex)
		{
			fEnginePair = (string)fEnginePairs.GetValue(selectedIndex);
			fEngineStyle = "";
			EnginePairToSourceTarget();
		}

		// Outlookからのアクセス用
		public void SetEnginePairIndexOutlook(int selectedIndex)
		{
			//Exchangeが落ちることがあるので、PutLanguagePairを呼ばない
			fEnginePair = (string)fEnginePairs.GetValue(selectedIndex);
			EnginePairToSourceTarget();
		}

		// 指定番号の原言語名を得る
		public string GetEngineSourceName(int index)
		{
			return (string)(fSourceLanguagesUI.GetValue(index));
		}
		// 指定番号の原言語名を原言語文字列に設定する
		public void SetEngineSourceIndex(int selectedIndex)
		{
			fSourceLanguage = (string)fSourceLanguages.GetValue(selectedIndex);
			fEnginePair = fSourceLanguage + " to " + fTargetLanguage;
			fEngineStyle = "";
		}
		// 指定番号の目標言語名を得る
		public string GetEngineTargetName(int index)
		{
			return (string)(fTargetLanguagesUI.GetValue(index));
		}
		// 指定番号の目標言語名を現在目標言語文字列に設定する
		public void SetEngineTargetIndex(int selectedIndex)
		{
			fTargetLanguage = (string)fTargetLanguages.GetValue(selectedIndex);
			fEnginePair = fSourceLanguage + " to " + fTargetLanguage;
			fEngineStyle = "";
		}
		// 翻訳スタイルコンボボックスの数を得る
		public int EngineStyleCount
		{
			get { return fEngineStyles.Length; }
		}
		// 現在の翻訳スタイルのインデックス
		public int SelectedEngineStyle
		{
			get
			{
				int i = Array.IndexOf(fEngineStyles, fEngineStyle);
				return (i == -1) ? 0 : i;
			}
		}
		// 現在翻訳スタイルの名前
		public string CurrentEngineStyle
		{
			get { return fEngineStyle; }
			set { fEngineStyle = value; }
		}
		// 指定番号の翻訳スタイル名を得る
		public string GetEngineStyleName(int index)
		{
			return (string)(fEngineStylesUI.GetValue(index));
		}
		// 指定番号の翻訳スタイルの名前を翻訳スタイル名の文字列に設定する
		public void SetEngineStyleIndex(int selectedIndex)
		{
			fEngineStyle = (string)fEngineStyles.GetValue(selectedIndex);
		}

		// Korya2の LVXhelperを使って翻訳する
		public string SyncTranslate(string strSrc)
		{
			// Returns an empty string when the helper throws; on success g_TranslationOK stays
			// false.
			String result = "";

			try
			{
				g_TranslationOK = false;

				fXlateHelper.SetEnginePairAndPrefs(fEnginePair, fEngineStyle);
				result = fXlateHelper.SyncTranslate(strSrc);

				return result;
			}
			catch (Exception)
			{
				g_TranslationOK = true;
				return result;
			}
		}
		// Korya2の LVXhelperを使って翻訳キャンセルダイアログを表示する
		public bool ShowCancelDialog()
		{
			try
			{
				// A pair not in the list gives index -1, GetValue throws, and the method returns
				// false.
				int index = Array.IndexOf(fEnginePairs, fEnginePair);
				string strCaption = (string)fEnginePairsUI.GetValue(index);
				fVBAHelper.ShowCancelDialog(strCaption);
			}
			catch
			{
				return false;
			}
			return true;
		}
		// Korya2の LVXhelperを使って翻訳キャンセルダイアログ消す
		public bool HideCancelDialog()
		{
			try
			{
				fVBAHelper.HideCancelDialog();
			}
			catch
			{
				return false;
			}
			return true;
		}
		// Korya2の LVXhelperを使って翻訳キャンセルチェックする
		public bool IsCancel()
		{
			// キャンセルチェック
			bool bRet;
			try
			{
				bRet = fVBAHelper.bCancel == 0;
			}
			catch
			{
				bRet = true;
			}
			// 翻訳の中止が押されたので翻訳エラーとする
			if (bRet)
			{
				g_TranslationOK = true;
			}

			return bRet;
		}

		// 翻訳支援の起動
		public bool LaunchTranslationAssistant(string s)
		{
			try
			{
				// Vertical tabs become carriage returns before the text is handed to the applet;
				// the search and speech launchers do not do this.
				s = s.Replace("\u000B", "\r");
				fXlateHelper.LaunchKoryaAppletEx(fProgID_TranslationAssistant, 0, s,
					fEnginePair, fEngineStyle);
			}
			catch
			{
				return false;
			}
			return true;
		}
		// Korya2の翻訳Viewerを起動する
		public bool LaunchTranslationViewer(string s)
		{
			try
			{
				s = s.Replace("\u000B", "\r");
				fXlateHelper.LaunchKoryaAppletEx(fProgID_TranslationAssistantLight, 0, s,
					fEnginePair, fEngineStyle);
			}
			catch
			{
				return false;
			}
			return true;
		}
		// Korya2の翻訳Viewerを起動する（訳文のみ or 訳文と原文）
		public bool LaunchTranslationViewer2(string s, int both)
		{
			try
			{
				s = s.Replace("\u000B", "\r");
				// The caller's both value goes where the other launchers pass 0.
				fXlateHelper.LaunchKoryaAppletEx(fProgID_TranslationAssistantLight,
					both, s, fEnginePair, fEngineStyle);
			}
			catch
			{
				return false;
			}
			return true;
		}
		// Korya2の辞書を起動する
		public bool LaunchDictionaryViewer(string s)
		{
			try
			{
				s = s.Replace("\u000B", "\r");
				fXlateHelper.LaunchKoryaAppletEx(fProgID_DictionaryBrowserLight, 0, s,
					fEnginePair, fEngineStyle);
			}
			catch
			{
				return false;
			}
			return true;
		}
		// Korya2の検索文型起動する
		public bool LaunchSearchTranslation(string s)
		{
			try
			{
				fXlateHelper.LaunchKoryaAppletEx(fProgID_SearchTranslator, 0, s,
					fEnginePair, fEngineStyle);
			}
			catch
			{
				return false;
			}
			return true;
		}
		// Korya2の音声を聞く
		public bool LaunchAddinSpeech(string s)
		{
			try
			{
				// Null or empty text is skipped and still returns true.
				if (s != null && s.Length > 0)
				{
					fTaroHelper.LVSpeechWithSelectLanguage(s);
				}
			}
			catch
			{
				return false;
			}
			return true;
		}
		// スタイルマネージャーを起動する
		public bool LaunchStyleManager(string s)
		{
			try
			{
				// The text argument is not used; the current pair and style are passed.
				fXlateHelper.ShowTranslationStyleManager(0, 0, fEnginePair, fEngineStyle);
			}
			catch
			{
				return false;
			}
			return true;
		}
		// フォント設定エディタを起動する
		public bool LaunchFontPrefsEditor()
		{
			try
			{
				fXlateHelper.EditProductPreferences();
			}
			catch
			{
				return false;
			}
			return true;
		}
		// Addin Korya2 HTMLヘルプを起動します
		public bool LaunchHtmlHelp(string file, string contents)
		{
			// Reads the install folder from HKLM and appends "\AddinFiles" and file, so file must
			// start with a backslash. For example "\help.chm" gives
			// "<folder>\AddinFiles\help.chm". A missing key throws on the null key and returns
			// false.
			string strFile;
			string strPath;

			try
			{
				// レジストリからコリャIIのライブラリのインストールフォルダを取得
				Microsoft.Win32.RegistryKey
					reg = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(fHelpInfoKey);
				strPath = (string)reg.GetValue(fHelpInfoName);
				reg.Close();
				// 起動するファイルを作成
				strFile = strPath + "\\AddinFiles" + file;
				Help.ShowHelp(null, strFile, contents);
			}
			catch
			{
				return false;
			}
			return true;
		}
	}
}
