/*
 * Starts companion programs and reports whether they are present. ModuleInfo wraps a helper object
 * passed to its constructor and turns most public commands into one launch call. Each launch call
 * carries a fixed ProgID, a numeric command, an optional text argument, a language pair and, in
 * the Ex form, a style name. Presence checks either resolve a ProgID through ProgIdLookup and
 * treat a non-null result as installed, or read an install path from HKEY_LOCAL_MACHINE. A few
 * commands skip the helper and start a process, drive a COM object late-bound, or load a shell
 * band in-process. DictionaryBrowserLightHelper keeps a lookup mode as a per-user registry
 * integer.
 */
using System;
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.Threading;
using Microsoft.Win32;

namespace DalleTia.Interfaces
{
    /// <summary>
    /// Holds no state besides the helper, so instances can be created freely as long as a helper is
    /// supplied; every method picks its target only from the constants below.
    /// </summary>
    public class ModuleInfo
    {
        /// <summary>
        /// ProgIDs passed to the helper or to ProgIdLookup; a command reaches a given program only
        /// through the constant its method names.
        /// </summary>
        private const string kProgID_TranslationStyleManagerApplication = "K19TranslationStyleManager.Application";
        private const string kProgID_LVToolsCallCOM = "K19ToolsCallCOM.LPToolsCOM";
        private const string kProgID_RSSTranslator = "K19RSSTranslator.Application";
        private const string kProgID_TamaOEEmlTransApplication = "K19TamaOEEmlTrans.Application";
        private const string kProgID_TranslationAssistantApplication = "K19TranslationAssistant.Application";
        private const string kProgID_GrinderApplication = "K19Grinder.Application";
        private const string kProgID_SearchTranslator = "K19SearchTranslator.Application";
        private const string kProgID_TranslationAssistantLight = "K19TranslatorAssistantLight.Application";
        private const string kProgID_SmartBrowser = "K19SmartBrowser.Application";
        private const string kProgID_DictionaryBrowserLight = "K19DictionaryBrowserLight.Application";
        /// <summary>
        /// kEWDictionryProgID and kProgID_KenDicBrowser hold the same string; LookupEWDictionary
        /// and IsInstalledKenDic both read kEWDictionryProgID.
        /// </summary>
        private const string kEWDictionryProgID = "K19EWDictionaryBrowserExe.Application";
        private const string kFontSettingsProgID = "K19CommonPreferencesEditor.Application";
        private const string kProgID_EasyToEntry = "K19EasyToEntry.Application";
        private const string kProgID_DictionaryBrowser = "K19DictionaryBrowser.Application";
        private const string kProgID_DesktopBand_BandObject = "K19DesktopBand.BandObject";
        private const string kProgID_DesktopBand_BandObjectLoader = "K19DesktopBand.BandObjectLoader";
        private const string kProgID_DesktopBand_BandObjectUnloader = "K19DesktopBand.BandObjectUnloader";
        private const string kProgID_EnglishGrammerEnglishGrammer = "K19EnglishGrammer.EnglishGrammer";
        private const string kProgID_AddinManagerApplication = "K19AddinManagerExe.Application";
        private const string kProgID_LVAgent = "K19Agent.LVSpeech";
        private const string kProgID_DalleTiaUpdaterApplication = "K19DalleTiaUpdater.Application";
        private const string kProgID_MultiDictionaryBrowser = "K19MultiDictionaryBrowser.Application";
        private const string kProgID_CxJDictionaryBrowser = "K19JxCDictionaryBrowser.Application";
        private const string kProgID_LVDictionary = "TamaLVDictionaryViewerExe.Application";
        private const string kProgID_UniversalAssistant = "K19UniversalAssistant.Application";
        private const string kProgID_KenDicBrowser = "K19EWDictionaryBrowserExe.Application";
        private const string kProgID_HotTrans = "K19HotTrans.Application";

        private const string MUTEX_DESKBAR = "K19DeskBar";

        /// <summary>
        /// Probed newest first by GetReadirisPaht, so when several of these keys exist the
        /// highest-numbered one supplies the path.
        /// </summary>
        private const string c_strKey15 = @"SOFTWARE\I.R.I.S.\Readiris\15.0";
        private const string c_strKey14 = @"SOFTWARE\I.R.I.S.\Readiris\14.0";
        private const string c_strKey13 = @"SOFTWARE\I.R.I.S.\Readiris\13.0";
        private const string c_strKey12 = @"SOFTWARE\I.R.I.S.\Readiris\12.0";
        private const string c_strKey11 = @"SOFTWARE\I.R.I.S.\Readiris\11.0";
        private const string c_strKey10 = @"SOFTWARE\I.R.I.S.\Readiris\10.0";
        private const string c_strKey9 = @"SOFTWARE\I.R.I.S.\Readiris\9.0";
        private const string c_strEntPath = @"path";
        /// <summary>
        /// Read by IsInstalledQuickDic together with installFolderPath as the value name.
        /// </summary>
        private const string ProductInfoKey = @"SOFTWARE\DalleTia_Corp\KoryaV19\ProductInfo";
        private const string installFolderPath = @"InstallFolder";
        private const string installCxJFolder = @"SOFTWARE\DalleTia_Corp\KoryaV19\ProductInfo_JxC";

        /// <summary>
        /// Target of every LaunchKoryaApplet and LaunchKoryaAppletEx call; nothing checks it for
        /// null, so the launch methods need a helper passed to the constructor.
        /// </summary>
        LVXHELPERLib.XlateHelperClass fXlateHelper;

        [DllImport("user32")]
        private static extern int SetForegroundWindow(IntPtr hWnd);

        /// <summary>
        /// With PreserveSig = false a failing HRESULT comes back as a thrown exception, which
        /// ShowDeskBar does not catch.
        /// </summary>
        [DllImport("shell32.dll", PreserveSig = false)]
        private static extern void SHLoadInProc([MarshalAs(UnmanagedType.LPStruct)] Guid rclsid);

        public ModuleInfo(LVXHELPERLib.XlateHelperClass xlator)
        {
            fXlateHelper = xlator;
        }

        /// <summary>
        /// Uses the four-argument form, so the style name travels in the text slot and there is no
        /// separate style argument.
        /// </summary>
        public void StyleManagerCommand(string languagePair, string styleName)
        {
            fXlateHelper.LaunchKoryaApplet(kProgID_TranslationStyleManagerApplication, /*command*/0, /*text*/styleName, /*pairName*/languagePair);
        }


        /// <summary>
        /// Forwards the caller's command number unchanged with no text, so the meaning of each
        /// number is decided by the launched program.
        /// </summary>
        public void ExecLVToolsCOM(int command, string languagePair, string styleName)
        {
            fXlateHelper.LaunchKoryaApplet(kProgID_LVToolsCallCOM, command, null, languagePair);
        }
        /// <summary>
        /// The URL goes in the text slot; the language pair and style name follow in their own
        /// slots.
        /// </summary>
        public void RSSCommand(string strUrl, string languagePair, string styleName)
        {
            fXlateHelper.LaunchKoryaAppletEx(kProgID_RSSTranslator, /*command*/0, strUrl, /*pairName*/languagePair, /*styleName*/styleName);
        }
        public void OETranslatorCommand(string languagePair, string styleName)
        {
            fXlateHelper.LaunchKoryaAppletEx(kProgID_TamaOEEmlTransApplication, /*command*/0, /*text*/null, /*pairName*/languagePair, /*styleName*/styleName);
        }
        public void LoadTranslationAssistant(string strText, string languagePair, string styleName)
        {
            fXlateHelper.LaunchKoryaAppletEx(kProgID_TranslationAssistantApplication, /*command*/0, strText, /*pairName*/languagePair, /*styleName*/styleName);
        }

        /// <summary>
        /// Returns the same ProgID that LoadTranslationAssistant launches, so callers can match it
        /// without copying the string.
        /// </summary>
        public string GetTranslationAssistantProgID()
        {
            return kProgID_TranslationAssistantApplication;
        }

        /// <summary>
        /// The file path is sent as the text argument with command 0.
        /// </summary>
        public void TranslateFileCommand(string strPath, string languagePair, string styleName)
        {
            fXlateHelper.LaunchKoryaAppletEx(kProgID_GrinderApplication, /*command*/0, strPath, /*pairName*/languagePair, /*styleName*/styleName);
        }
        public void SearchTextCommand(string strText, string languagePair, string styleName)
        {
            fXlateHelper.LaunchKoryaAppletEx(kProgID_SearchTranslator, /*command*/0, strText, /*pairName*/languagePair, /*styleName*/styleName);
        }
        public void TranslateTextCommand(string strText, string languagePair, string styleName)
        {
            fXlateHelper.LaunchKoryaAppletEx(kProgID_TranslationAssistantLight, /*command*/0, strText, /*pairName*/languagePair, /*styleName*/styleName);
        }
        #region SmartBrowser

        /// <summary>
        /// Delegates to TranslateTextCommand, so the text goes to the light assistant ProgID rather
        /// than to the smart browser.
        /// </summary>
        public void SmartBrowserTranslateTextCommand(string strText, string languagePair, string styleName)
        {
            TranslateTextCommand(strText, languagePair, styleName);
        }
        /// <summary>
        /// The smart browser picks its action from the command number: 0 opens it empty, 1 takes a
        /// file path, 2 takes a mail reference.
        /// </summary>
        public void SmartBrowserTranslateFileCommand(string strPath, string languagePair, string styleName)
        {
            fXlateHelper.LaunchKoryaAppletEx(kProgID_SmartBrowser, /*command*/1, /*text*/strPath, /*pairName*/languagePair, /*styleName*/styleName);
        }
        public void SmartBrowserTranslateMailCommand(uint folderId, uint messageId, string languagePair, string styleName)
        {
            // Both ids are joined with a tab, so folderId 5 and messageId 42 give the text
            // "5\t42".
            fXlateHelper.LaunchKoryaAppletEx(kProgID_SmartBrowser, /*command*/2, /*text*/string.Format("{0}\t{1}", folderId, messageId), /*pairName*/languagePair, /*styleName*/styleName);
        }
        public void SmartBrowserCommand(string languagePair, string styleName)
        {
            fXlateHelper.LaunchKoryaAppletEx(kProgID_SmartBrowser, /*command*/0, /*text*/null, /*pairName*/languagePair, /*styleName*/styleName);
        }

        #endregion


        public void LookupDBLight(string strText, string languagePair, string styleName)
        {
            fXlateHelper.LaunchKoryaAppletEx(kProgID_DictionaryBrowserLight, /*command*/0, strText, /*pairName*/languagePair, /*styleName*/styleName);
        }

        /// <summary>
        /// Sends no language pair, only the text to look up.
        /// </summary>
        public void LookupEWDictionary(string strText)
        {
            fXlateHelper.LaunchKoryaApplet(kEWDictionryProgID, /*command*/0, strText, null);
        }

        public void EasyToEntry(string strText, string languagePair, string styleName)
        {
            fXlateHelper.LaunchKoryaAppletEx(kProgID_EasyToEntry, /*command*/0, strText, /*pairName*/languagePair, /*styleName*/styleName);
        }
        public void ExecEnglishGrammerCOM(int command)
        {
            fXlateHelper.LaunchKoryaApplet(kProgID_EnglishGrammerEnglishGrammer, command, null, null);
        }
        public void LoadFontSettings()
        {
            fXlateHelper.LaunchKoryaApplet(kFontSettingsProgID, 0, null, null);
        }
        /// <summary>
        /// The font commands differ only in the number sent: 0 for LoadFontSettings, -1 here, 1 for
        /// FontSettingsLarge and -2 for FontSettingsReset.
        /// </summary>
        public void FontSettingsSmall()
        {
            fXlateHelper.LaunchKoryaApplet(kFontSettingsProgID, -1, null, null);
        }
        public void FontSettingsLarge()
        {
            fXlateHelper.LaunchKoryaApplet(kFontSettingsProgID, 1, null, null);
        }
        public void FontSettingsReset()
        {
            fXlateHelper.LaunchKoryaApplet(kFontSettingsProgID, -2, null, null);
        }
        public void LoadAddinsSettings()
        {
            fXlateHelper.LaunchKoryaApplet(kProgID_AddinManagerApplication, 0, null, null);
        }
        #region Speech
        /// <summary>
        /// Treats a ProgID that ProgIdLookup can resolve as an installed speech component; nothing
        /// is created.
        /// </summary>
        public bool IsInstalledSpeech()
        {
            Type type = ProgIdLookup.Find(kProgID_LVAgent);
            return type != null;
        }
        public void SpeechTextCommand(string language, string text)
        {
            // The language is passed in the pair slot because this form has no separate language
            // argument.
            fXlateHelper.LaunchKoryaApplet(kProgID_LVAgent, 0x35a8, text, language);
        }
        public void SpeechSettings(string language)
        {
            // Passes an empty string rather than null as the text.
            fXlateHelper.LaunchKoryaApplet(kProgID_LVAgent, 9, "", language);
        }
        #endregion

        #region Readiris
        /// <summary>
        /// Installed means GetReadirisPaht found a registry key with a non-empty path value.
        /// </summary>
        public bool IsInstalledReadiris()
        {
            string path = GetReadirisPaht();
            return !string.IsNullOrEmpty(path);
        }

        /// <summary>
        /// Starts the executable directly, with the file as its only argument when one is given;
        /// any failure, including a missing executable, is swallowed, so callers get no sign that
        /// nothing started.
        /// </summary>
        public void Readiris(string strFilePath)
        {
            try
            {
                string path = GetReadirisPaht();
                if (!string.IsNullOrEmpty(path))
                {
                    if (!string.IsNullOrEmpty(strFilePath))
                    {
                        Process.Start(path, strFilePath);
                    }
                    else
                    {
                        Process.Start(path);
                    }
                }
            }

            catch 
            {
            }
        }
        /// <summary>
        /// Returns an empty string when no key exists or the path value is empty, and null when the
        /// value is not a string, so callers should test with IsNullOrEmpty.
        /// </summary>
        public string GetReadirisPaht()
        {
            string path = string.Empty;
            RegistryKey key = null;
            // Each && stops at the first key that opens, leaving it in key; the block runs only
            // when all seven keys are missing.
            if ((((((key = Registry.LocalMachine.OpenSubKey(c_strKey15)) == null) &&
                ((key = Registry.LocalMachine.OpenSubKey(c_strKey14)) == null)) &&
                ((key = Registry.LocalMachine.OpenSubKey(c_strKey13)) == null)) &&
                    (((key = Registry.LocalMachine.OpenSubKey(c_strKey12)) == null) &&
                    ((key = Registry.LocalMachine.OpenSubKey(c_strKey11)) == null))) &&
                        (((key = Registry.LocalMachine.OpenSubKey(c_strKey10)) == null) &&
                            ((key = Registry.LocalMachine.OpenSubKey(c_strKey9)) == null)))
            {
                return path;
            }
            // The value may be missing or not a string; both cases leave path empty or null and
            // skip the executable name.
            path = key.GetValue(c_strEntPath, string.Empty) as string;
            key.Close();
            if (!string.IsNullOrEmpty(path))
            {
                // The separator is added only when missing, so "C:\Apps\R" and "C:\Apps\R\" both
                // become "C:\Apps\R\readiris.exe".
                if (!path.EndsWith("\\"))
                {
                    path = path + '\\';
                }
                path = path + "readiris.exe";
            }
            return path;
        }

        #endregion

        #region OtherProduct
        /// <summary>
        /// Despite the name, returns a path rather than a flag: the install folder joined with a
        /// file under BinaryModules, or an empty string when the key or value is missing.
        /// </summary>
        public string IsInstalledQuickDic()
        {
            string path = string.Empty;
            RegistryKey key = null;
            if ((key = Registry.LocalMachine.OpenSubKey(ProductInfoKey)) != null)
            {
                path = key.GetValue(installFolderPath, string.Empty) as string;
                key.Close();
                if (!string.IsNullOrEmpty(path))
                {
                    if (!path.EndsWith("\\"))
                    {
                        path = path + '\\';
                    }
                    // A folder value of "D:\Inst" becomes "D:\Inst\BinaryModules\EJSRCH32.DLL";
                    // whether that file exists is not checked.
                    path = path + @"BinaryModules\EJSRCH32.DLL";
                }
            }
            return path;
        }

        /// <summary>
        /// Like the other IsInstalled checks, this only resolves a ProgID and never creates the
        /// object.
        /// </summary>
        public bool IsInstalledCxJ()
        {
            Type type = ProgIdLookup.Find(kProgID_CxJDictionaryBrowser);
            return type != null;
        }
        #endregion

        #region DictionaryBrowser
        public bool IsInstalledMultiDB()
        {
            Type type = ProgIdLookup.Find(kProgID_MultiDictionaryBrowser);
            return type != null;
        }

        public bool IsInstalledDB()
        {
            Type type = ProgIdLookup.Find(kProgID_DictionaryBrowser);
            return type != null;
        }

        public bool IsInstalledKenDic()
        {
            Type type = ProgIdLookup.Find(kEWDictionryProgID);
            return type != null;
        }
        #endregion

        #region LVDictionary
        public bool IsInstalledLVDictionary()
        {
            Type type = ProgIdLookup.Find(kProgID_LVDictionary);
            return type != null;
        }
        /// <summary>
        /// Drives the viewer through late-bound calls, so a missing ProgID, a missing member or a
        /// wrong return type throws and is silently swallowed by the catch.
        /// </summary>
        public void LookupLVDictionary(string strText)
        {
            try
            {
                // A null type makes Activator.CreateInstance throw, which lands in the catch
                // below.
                Type lvDicType = ProgIdLookup.Find(kProgID_LVDictionary);
                object objLVDic = Activator.CreateInstance(lvDicType);
                object[] oArgs = new object[2];
                oArgs[0] = 0;
                oArgs[1] = strText;
                // Command is called with 0 and the text, the same argument order the launch
                // helpers use.
                objLVDic.GetType().InvokeMember("Command", System.Reflection.BindingFlags.InvokeMethod, null, objLVDic, oArgs);

                // GetHwnd must return a boxed int; the handle is then raised so the viewer shows
                // above the caller.
                int handle = (int)objLVDic.GetType().InvokeMember("GetHwnd", System.Reflection.BindingFlags.InvokeMethod, null, objLVDic, null);
                SetForegroundWindow(new IntPtr(handle));
            }
            catch
            {
            }
        }
        #endregion

        #region DeskBar
        /// <summary>
        /// Toggles the desk bar and returns true when it asked the bar to load, false when it asked
        /// the bar to unload.
        /// </summary>
        public bool ShowDeskBar()
        {
            bool deskBarShown;
            try
            {
                // The desk bar holds this named mutex while it is loaded. If OpenExisting
                // succeeds, the bar is treated as shown. Any exception, including a missing mutex,
                // is treated as hidden. The handle is closed at once, so it does not keep the
                // mutex alive after the bar lets it go.
                Mutex.OpenExisting(MUTEX_DESKBAR).Close();
                deskBarShown = true;
            }
            catch 
            {
                deskBarShown = false;
            }
            // The loader or unloader ProgID is picked from the mutex check, so the same call opens
            // a hidden bar and closes a shown one.
            Type type = deskBarShown ? 
                ProgIdLookup.Find(kProgID_DesktopBand_BandObjectUnloader) : 
                ProgIdLookup.Find(kProgID_DesktopBand_BandObjectLoader);
            // Loads the class whose GUID belongs to the chosen ProgID into the shell process.
            SHLoadInProc(type.GUID);
            // Reports the new state, the opposite of what the mutex showed before the call.
            return !deskBarShown;
        }

        #endregion

        #region DalleTiaUpdater

        public void ExecDalleTiaUpdater()
        {
            fXlateHelper.LaunchKoryaApplet(kProgID_DalleTiaUpdaterApplication, 0, null, null);
        }
        #endregion
        /// <summary>
        /// Sends null text, so the assistant starts with only the language pair and style name.
        /// </summary>
        public void LoadUniversalAssistant(string languagePair, string styleName)
        {
            fXlateHelper.LaunchKoryaAppletEx(kProgID_UniversalAssistant, 0, null, languagePair, styleName);
        }
        public bool IsInstalledHotTrans()
        {
            Type type  = ProgIdLookup.Find(kProgID_HotTrans);
            return type != null;
        }
        /// <summary>
        /// Checks the same ProgID that SearchTextCommand launches.
        /// </summary>
        public bool IsInstalledSearchTrans()
        {
            Type type  = ProgIdLookup.Find(kProgID_SearchTranslator);
            return type != null;
        }
    }

    /// <summary>
    /// Static wrapper over one per-user registry value.
    /// </summary>
    public class DictionaryBrowserLightHelper
    {
        const string kRegKeyDBL = @"HKEY_CURRENT_USER\Software\DalleTia_Corp\KoryaV19\DictionaryBrowserLight";
        const string kRegNameDBL = "LookupType";

        /// <summary>
        /// Every get reads the registry and every set writes it; nothing is cached.
        /// </summary>
        public static LVXHELPERLib.LOOKUPMODETYPE LookupType
        {
            get { return DictionaryBrowserLightHelper.GetRegLookupType(); }
            set { DictionaryBrowserLightHelper.SetRegLookupType(value); }
        }

        /// <summary>
        /// Any problem reading the value, such as a non-integer value making the cast throw, falls
        /// back to GENERAL_RECORD_SEARCH.
        /// </summary>
        static LVXHELPERLib.LOOKUPMODETYPE GetRegLookupType()
        {
            LVXHELPERLib.LOOKUPMODETYPE lookupType = LVXHELPERLib.LOOKUPMODETYPE.GENERAL_RECORD_SEARCH;

            try
            {
                // Passing null as the default makes a missing key or value come back as null,
                // which the switch below maps to -1.
                int? lookupTypeI = (int?)Microsoft.Win32.Registry.GetValue(
                    DictionaryBrowserLightHelper.kRegKeyDBL,
                    DictionaryBrowserLightHelper.kRegNameDBL,
                    null);

                // Only 0 and 1 select a direction; 2, any other number and a missing value all
                // give GENERAL_RECORD_SEARCH.
                switch (lookupTypeI ?? -1)
                {
                    case 0: lookupType = LVXHELPERLib.LOOKUPMODETYPE.FROM_TARGET_TO_SOURCE_RECORD_SEARCH; break;
                    case 1: lookupType = LVXHELPERLib.LOOKUPMODETYPE.FROM_SOURCE_TO_TARGET_RECORD_SEARCH; break;
                    default: lookupType = LVXHELPERLib.LOOKUPMODETYPE.GENERAL_RECORD_SEARCH; break;
                }
            }
            catch
            {
                lookupType = LVXHELPERLib.LOOKUPMODETYPE.GENERAL_RECORD_SEARCH;
            }

            return lookupType;
        }

        /// <summary>
        /// Inverse of GetRegLookupType: 0 and 1 round-trip to the two directions and 2 to the
        /// general search.
        /// </summary>
        static void SetRegLookupType(LVXHELPERLib.LOOKUPMODETYPE type)
        {
            int? regValueToSave = null;
            // An enum value outside these three cases leaves regValueToSave null, so nothing is
            // written.
            switch (type)
            {
                case LVXHELPERLib.LOOKUPMODETYPE.FROM_TARGET_TO_SOURCE_RECORD_SEARCH: regValueToSave = 0; break;
                case LVXHELPERLib.LOOKUPMODETYPE.FROM_SOURCE_TO_TARGET_RECORD_SEARCH: regValueToSave = 1; break;
                case LVXHELPERLib.LOOKUPMODETYPE.GENERAL_RECORD_SEARCH: regValueToSave = 2; break;
            }
            if (regValueToSave != null)
            {
                // The boxed int? holds a plain int, so Registry.SetValue stores a DWORD, creating
                // the key if it does not exist.
                Microsoft.Win32.Registry.SetValue(
                    DictionaryBrowserLightHelper.kRegKeyDBL,
                    DictionaryBrowserLightHelper.kRegNameDBL,
                    regValueToSave);
            }
        }
    }

    /// <summary>
    /// The four parameters follow the same order, command, text, language pair and style name, that
    /// ModuleInfo passes to LaunchKoryaAppletEx.
    /// </summary>
    public interface IKoryaAppletInterface
    {
        void SetCommandParam(int lCommand, string strCommand, string strLanguagePair, string strStyleName);
    }
}
