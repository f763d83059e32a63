/*
 * Drives the dictionary viewer window as its launcher does: each test starts it by ProgID through
 * XlateHelperClass, then reads the form's private controls and history by field name. The tests
 * cover lookups into the history and the word box, the not-found label, back and forward, the
 * dictionary chosen per language pair, settings kept for the next start, which dictionary menus
 * show, and dropped text. Launch expects exactly one viewer form to be open, so every test closes
 * its form in finally. Optional dictionaries are installed by loading a suite assembly, which
 * stays loaded for the rest of the run, and by a registry value and folder that QuickDictionary
 * removes on dispose.
 */
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using DalleTia.Interfaces;
using LVXHELPERLib;
using Microsoft.Win32;
using Panel.DictionaryBrowserLight;
using Tests.Common;
using Xunit;

namespace DictionaryViewer.Tests
{
    public class DictionaryViewerTests
    {
        /// <summary>
        /// LaunchKoryaAppletEx gets this ProgID, and Launch then finds the form it opened in this
        /// process.
        /// </summary>
        const string kProgId = "K19DictionaryBrowserLight.Application";
        const string kEJ = "English to Japanese";

        // A launch by the ProgID opens the window and looks the command's word up.
        [Fact]
        public void LaunchLooksUpWordIntoHistoryAndCombo()
        {
            // "Hello" is held by the default data, and its result HTML carries a LookupRevTerm
            // link.
            DictionaryBrowserLightForm f = Launch("Hello", kEJ);
            try
            {
                Assert.True(f.Visible);
                LookupData data = History(f).Single();
                Assert.Equal("Hello", data.QueryText);
                Assert.Equal(kEJ, data.LanguagePair);
                Assert.Contains("name='LookupRevTerm' href='#'>こんにちは</a>", data.ResultHtml);
                Assert.Equal(new object[] { "Hello" }, Combo(f).Items.Cast<object>());
                // Available is false while the not-found label is hidden.
                Assert.False(Ui.Field<ToolStripStatusLabel>(f, "lblNotFound").Available);
            }
            finally
            {
                f.Close();
            }
        }

        // A word the dictionary does not hold shows the label and adds nothing.
        [Fact]
        public void WordNotHeldShowsNotFoundAndAddsNothing()
        {
            // "zebra" is not in the dictionary data, so the label shows and neither the history
            // nor the word list grows.
            DictionaryBrowserLightForm f = Launch("zebra", kEJ);
            try
            {
                Assert.True(Ui.Field<ToolStripStatusLabel>(f, "lblNotFound").Available);
                Assert.Empty(History(f));
                Assert.Empty(Combo(f).Items);
            }
            finally
            {
                f.Close();
            }
        }

        // An empty query fails without the label.
        [Fact]
        public void EmptyQueryShowsNoLabel()
        {
            // Starts from a failed lookup, so the label is showing; the empty query must hide it
            // again.
            DictionaryBrowserLightForm f = Launch("zebra", kEJ);
            try
            {
                f.SetCommandParam(0, "", kEJ, "General");
                Assert.False(Ui.Field<ToolStripStatusLabel>(f, "lblNotFound").Available);
                Assert.Empty(History(f));
            }
            finally
            {
                f.Close();
            }
        }

        // Back and forward walk the history; a lookup from the middle drops what followed.
        [Fact]
        public void BackAndForwardFollowHistory()
        {
            // Three lookups, hello, world and book; at the newest, back is enabled and forward is
            // not.
            DictionaryBrowserLightForm f = Launch("hello", kEJ);
            try
            {
                f.SetCommandParam(0, "world", kEJ, "General");
                f.SetCommandParam(0, "book", kEJ, "General");
                ToolStripButton back = Ui.Field<ToolStripButton>(f, "btGoBack");
                ToolStripButton forward = Ui.Field<ToolStripButton>(f, "btGoForward");
                Assert.True(back.Enabled);
                Assert.False(forward.Enabled);

                back.PerformClick();
                Assert.Equal("world", Combo(f).Text);
                Assert.True(back.Enabled);
                Assert.True(forward.Enabled);

                back.PerformClick();
                Assert.Equal("hello", Combo(f).Text);
                Assert.False(back.Enabled);

                forward.PerformClick();
                Assert.Equal("world", Combo(f).Text);

                // From world, in the middle, a new lookup drops book from the history, while the
                // word box keeps every word, newest first.
                f.SetCommandParam(0, "pen", kEJ, "General");
                Assert.Equal(new[] { "hello", "world", "pen" }, History(f).Select(d => d.QueryText));
                Assert.False(forward.Enabled);
                Assert.Equal(new object[] { "pen", "book", "world", "hello" }, Combo(f).Items.Cast<object>());
            }
            finally
            {
                f.Close();
            }
        }

        // English/Japanese keeps the chosen dictionary; another pair forces the translation dictionary.
        [Fact]
        public void OtherPairForcesTranslationDictionary()
        {
            // The five-pair data includes Japanese to Korean; the quick dictionary is installed
            // only inside this block.
            using (new EngineDataFile(EngineDataFile.Multi))
            using (new QuickDictionary())
            {
                DictionaryBrowserLightForm f = Launch(null, null);
                try
                {
                    // The quick choice holds for English to Japanese, and the dictionary button
                    // shows its name.
                    Ui.Field<ToolStripMenuItem>(f, "menuQuick").PerformClick();
                    f.SetCommandParam(0, "hello", kEJ, "General");
                    Assert.Equal(LOOKUPMODETYPE.LOOKUP_QUICK, History(f).Last().LookupType);
                    Assert.Equal("クイック辞書", Ui.Field<ToolStripDropDownButton>(f, "btSelectDictionary").Text);

                    // Japanese to Korean forces translation mode and checks its menu item, while
                    // the helper's LookupType reads GENERAL_RECORD_SEARCH.
                    f.SetCommandParam(0, "こんにちは", "Japanese to Korean", "General");
                    LookupData data = History(f).Last();
                    Assert.Equal(LOOKUPMODETYPE.LOOKUP_TRANSLATION, data.LookupType);
                    Assert.Equal("Japanese to Korean", data.LanguagePair);
                    Assert.Contains("안녕하세요", data.ResultHtml);
                    Assert.True(Ui.Field<ToolStripMenuItem>(f, "menuTranslate").Checked);
                    Assert.Equal(LOOKUPMODETYPE.GENERAL_RECORD_SEARCH, DictionaryBrowserLightHelper.LookupType);
                }
                finally
                {
                    f.Close();
                }
            }
        }

        // The lookup mode and the window's place and size are there at the next start.
        [Fact]
        public void LookupModeAndWindowKeptForNextStart()
        {
            // The dictionary program stays loaded for the rest of the run, so later tests in this
            // application domain see it too.
            InstallKenkyusha();
            using (new QuickDictionary())
            {
                DictionaryBrowserLightForm f = Launch(null, null);
                // The mode, place and size set here must be there after Close at the next Launch.
                Ui.Field<ToolStripMenuItem>(f, "menuQuick").PerformClick();
                f.Location = new Point(30, 40);
                f.Size = new Size(320, 250);
                f.Close();

                f = Launch(null, null);
                try
                {
                    Assert.True(Ui.Field<ToolStripMenuItem>(f, "menuQuick").Checked);
                    Assert.Equal(LOOKUPMODETYPE.LOOKUP_QUICK, DictionaryBrowserLightHelper.LookupType);
                    Assert.Equal(new Point(30, 40), f.Location);
                    Assert.Equal(new Size(320, 250), f.Size);
                    // Chooses the menuKenkyusha dictionary before closing.
                    Ui.Field<ToolStripMenuItem>(f, "menuKenkyusha").PerformClick();
                }
                finally
                {
                    f.Close();
                }
            }

            // Kenkyusha stays chosen without the quick dictionary.
            DictionaryBrowserLightForm k = Launch(null, null);
            // With the quick dictionary removed, the next start keeps the menuKenkyusha choice.
            k.Close();
            Assert.Equal(LOOKUPMODETYPE.LOOKUP_KENKYUSHA, DictionaryBrowserLightHelper.LookupType);
        }

        // The Kenkyusha and quick dictionaries are offered only when installed.
        [Fact]
        public void DictionaryMenusShowOnlyWhenInstalled()
        {
            // A fresh program (application domain) has neither dictionary installed.
            AppDomain fresh = AppDomain.CreateDomain("fresh", null, AppDomain.CurrentDomain.SetupInformation);
            try
            {
                // A new application domain has not loaded the suite assembly, so neither
                // dictionary is there. The probe runs the viewer inside that domain and returns
                // only a string, which can cross back because MarshalByRefObject passes the probe
                // by reference.
                MenuProbe probe = (MenuProbe)fresh.CreateInstanceAndUnwrap(typeof(MenuProbe).Assembly.FullName, typeof(MenuProbe).FullName);
                Assert.Equal("Kenkyusha False, Quick False", probe.Menus());
            }
            finally
            {
                // Unloading the domain drops its viewer and every assembly it loaded.
                AppDomain.Unload(fresh);
            }

            InstallKenkyusha();
            using (new QuickDictionary())
            {
                // In this domain both dictionaries are now present.
                Assert.Equal("Kenkyusha True, Quick True", new MenuProbe().Menus());
                DictionaryBrowserLightForm f = Launch(null, null);
                try
                {
                    Ui.Field<ToolStripMenuItem>(f, "menuKenkyusha").PerformClick();
                    // With this dictionary chosen, a Japanese word sent as English to Japanese is
                    // looked up as Japanese to English.
                    f.SetCommandParam(0, "本", kEJ, "General");
                    Assert.Equal("Japanese to English", History(f).Single().LanguagePair);
                }
                finally
                {
                    f.Close();
                }
            }
        }

        /// <summary>Opens the viewer and tells which dictionaries its menu offers.</summary>
        public class MenuProbe : MarshalByRefObject
        {
            /// <summary>
            /// Available reports whether the item would show even while its menu is closed, so the
            /// answer does not depend on the menu being open.
            /// </summary>
            public string Menus()
            {
                DictionaryBrowserLightForm f = Launch(null, null);
                try
                {
                    return string.Format("Kenkyusha {0}, Quick {1}", Ui.Field<ToolStripMenuItem>(f, "menuKenkyusha").Available,
                        Ui.Field<ToolStripMenuItem>(f, "menuQuick").Available);
                }
                finally
                {
                    f.Close();
                }
            }
        }

        // Text dropped on the window is taken and looked up.
        [Fact]
        public void DroppedTextIsLookedUp()
        {
            DictionaryBrowserLightForm f = Launch(null, null);
            try
            {
                // DragEnter with text data must offer Copy, and DragDrop then looks the text up.
                DataObject text = new DataObject(DataFormats.Text, "book");
                DragEventArgs enter = new DragEventArgs(text, 0, 0, 0, DragDropEffects.All, DragDropEffects.None);
                // Ui.Raise calls the protected On methods, as a real drag would.
                Ui.Raise(f, "OnDragEnter", enter);
                Assert.Equal(DragDropEffects.Copy, enter.Effect);

                Ui.Raise(f, "OnDragDrop", new DragEventArgs(text, 0, 0, 0, DragDropEffects.All, DragDropEffects.Copy));
                Assert.Equal("book", History(f).Single().QueryText);
            }
            finally
            {
                f.Close();
            }
        }

        static DictionaryBrowserLightForm Launch(string text, string pair)
        {
            // Opens the viewer through the helper by ProgID with 0 and the style General. Single
            // fails if a form from another test is still open.
            new XlateHelperClass().LaunchKoryaAppletEx(kProgId, 0, text, pair, "General");
            return Application.OpenForms.OfType<DictionaryBrowserLightForm>().Single();
        }

        /// <summary>Installs the suite's English-Japanese dictionary program (its ProgID) for the rest of this run.</summary>
        static void InstallKenkyusha()
        {
            // Loading this assembly installs the dictionary's ProgID, and an assembly stays loaded
            // for its domain's life.
            Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "suite", "SuitePrograms.dll"));
        }

        static LookupDatas History(Form f)
        {
            // The form's history list, read by its private field name.
            return Ui.Field<LookupDatas>(f, "fLookupDatas");
        }

        static ToolStripComboBox Combo(Form f)
        {
            // The word box, whose items list past queries newest first.
            return Ui.Field<ToolStripComboBox>(f, "txSource");
        }

        /// <summary>Installs the quick dictionary (the product key's install folder with its search module) while in use.</summary>
        sealed class QuickDictionary : IDisposable
        {
            /// <summary>
            /// The InstallFolder value under this HKLM key points the viewer at the quick
            /// dictionary's folder.
            /// </summary>
            const string kKey = @"SOFTWARE\DalleTia_Corp\KoryaV19\ProductInfo";
            readonly string fFolder = Path.Combine(Path.GetTempPath(), "quickdic-" + Guid.NewGuid().ToString("N"));

            public QuickDictionary()
            {
                // An empty file is enough, because the search module only has to be present under
                // BinaryModules.
                Directory.CreateDirectory(Path.Combine(fFolder, "BinaryModules"));
                File.WriteAllText(Path.Combine(fFolder, "BinaryModules", "EJSRCH32.DLL"), "");
                using (RegistryKey key = Registry.LocalMachine.CreateSubKey(kKey))
                {
                    key.SetValue("InstallFolder", fFolder);
                }
            }

            public void Dispose()
            {
                using (RegistryKey key = Registry.LocalMachine.CreateSubKey(kKey))
                {
                    // False for throwOnMissingValue; the folder and its file are removed next.
                    key.DeleteValue("InstallFolder", false);
                }
                Directory.Delete(fFolder, true);
            }
        }
    }
}
