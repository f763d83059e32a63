/*
 * Builds and maintains a language-pair picker inside a ToolStrip drop-down button, where each pair
 * is a string of the form "Source to Target". The constructor loads the pair list, either from a
 * filter object or from the helper. SetupPairMenu turns the list into menu items: a flat sorted
 * list, or a two-level menu of source languages with target subitems, headed by current and
 * reverse pair slots. Every selectable item shares the caller's click handler, which is expected
 * to call ClickedLanguagePair; that method rebuilds the full pair from the item's tag and stores
 * it. Storing a pair refreshes the check marks, button image and tooltip, but only once
 * SetupPairMenu has created items, so SetupPairMenu must run before selections become visible.
 */
using System;
using System.Windows.Forms;
using System.Resources;
using System.Reflection;
using System.Drawing;

namespace DalleTia.TSLanguagePairMenu
{
    public class TSLanguagePairMenuClass
    {
        /// <summary>
        /// Splitting, reversing and rebuilding pairs from cascade tags all depend on this exact
        /// separator, e.g. "English to French" splits into "English" and "French".
        /// </summary>
        const string c_languagePairSeparator = " to ";

        /// <summary>
        /// Created on the first image update and then reused.
        /// </summary>
        private ResourceManager m_resMgr = null;

        LVXHELPERLib.XlateHelperClass m_helper;
        /// <summary>
        /// Starts as an empty array so that SetupPairMenu builds no pair items if the constructor
        /// fails to load pairs.
        /// </summary>
        Array m_pairs = new string[0];

        ToolStripDropDownButton m_pairButton;
        /// <summary>
        /// Held so that adds, inserts and check updates all work on the button's own drop-down
        /// list.
        /// </summary>
        ToolStripItemCollection m_pairItems;

        /// <summary>
        /// Attached to every selectable item; each attach is preceded by a detach, so an item never
        /// holds more than one subscription.
        /// </summary>
        EventHandler m_pairEH;
        bool m_pairShortcut;

        /// <summary>
        /// The setter replaces the list without rebuilding the menu, so SetupPairMenu must be
        /// called again for the change to show.
        /// </summary>
        public Array Pairs
        {
            set
            {
                m_pairs = value;
            }
            get
            {
                return m_pairs;
            }
        }

        /// <summary>
        /// Null or empty means no translation is selected.
        /// </summary>
        string m_curPair;
        bool m_addNoTrans = false;
        /// <summary>
        /// Stays -1 until SetupPairMenu runs; the cascade layout is used only when 0 &lt; this &lt;
        /// m_pairs.Length, e.g. 2 with 5 pairs gives a cascade, while 2 with 2 pairs gives a flat
        /// list.
        /// </summary>
        int m_cascadeCount = -1;

        /// <summary>
        /// Position of the no-translation item in m_pairItems, or -1 when it was not added.
        /// </summary>
        int m_noTransCommandIndex = -1;
        /// <summary>
        /// The setter does not force a refresh, so assigning the pair already stored changes
        /// nothing on screen.
        /// </summary>
        public string CurrentLanguagePair
        {
            set
            {
                SetCurrentLanguagePair(value, false);
            }
            get
            {
                return m_curPair;
            }
        }

        /// <summary>
        /// Uses AlsoCrossEngineTrans and keeps filtering on.
        /// </summary>
        public TSLanguagePairMenuClass(LVXHELPERLib.XlateHelperClass helper)
            : this(helper, LVXHELPERLib.ALLOWCROSSENGINE.AlsoCrossEngineTrans)
        {
        }

        public TSLanguagePairMenuClass(LVXHELPERLib.XlateHelperClass helper, LVXHELPERLib.ALLOWCROSSENGINE cross)
            : this(helper, cross, false)
        {
        }

        /// <summary>
        /// Used when fExJFullSpec is 1; a language's index in this array is its sort key, so
        /// English comes first, then Japanese.
        /// </summary>
        string[] c_LangOrderExJ = new string[] {
            "English",
            "Japanese",
            "Arabic", 
            "Chinese",
            "ChineseS", 
            "ChineseT",
            "French",
            "German",
            "Italian",
            "Korean",
            "PigLatin",            
            "Portuguese",
            "Russian",
            "Spanish",
        };
        
        /// <summary>
        /// Used when fExJFullSpec is not 1, with English sorted last. Names in neither list get -1
        /// from GetLangOrder and therefore sort before every listed language.
        /// </summary>
        string[] c_LangOrder = new string[]{
            "Japanese",
            "Arabic",
            "Chinese",
            "ChineseS",
            "ChineseT",
            "French",
            "German",
            "Italian",
            "Korean",
            "PigLatin",            
            "Portuguese",
            "Russian",
            "Spanish",
            "English",
        };


        /// <summary>
        /// Selects which order array GetLangOrder searches; 1 means c_LangOrderExJ.
        /// </summary>
        int fExJFullSpec = 1;
        /// <summary>
        /// With noneFilter set, the filter is skipped and the helper's full list is used.
        /// fExJFullSpec stays 1 unless IsExJFullSpec returns normally.
        /// </summary>
        public TSLanguagePairMenuClass(LVXHELPERLib.XlateHelperClass helper, LVXHELPERLib.ALLOWCROSSENGINE cross, bool noneFilter)
        {
            m_helper = helper;

            object pairs = null;

            fExJFullSpec = 1;

            try
            {
                FILTERLANGUAGESLib.FilterLanguagePairClass filterLanguagePair = new FILTERLANGUAGESLib.FilterLanguagePairClass();

                if (noneFilter)
                {
                    pairs = m_helper.GetAllLanguagePairs(cross);
                }
                else
                {
                    pairs = filterLanguagePair.GetFilteringLanguagePairs();
                    // A null filter result falls back to every pair the helper reports.
                    if (pairs == null)
                    {
                        pairs = m_helper.GetAllLanguagePairs(cross);
                    }
                }

                // If anything in the try block throws before this, m_pairs stays empty and the
                // menu gets no pairs.
                m_pairs = (Array)pairs;
                // Read after the pairs are stored, so if this call throws, the loaded pairs are
                // kept and the flag stays 1.
                fExJFullSpec = filterLanguagePair.IsExJFullSpec();
            }
            catch
            {
            }
        }

        public void SetupPairMenu(ToolStripDropDownButton bt, EventHandler eh, bool shortcut, string curPair)
        {
            // A cascade count of 2 gives the cascade layout whenever there are more than two
            // pairs.
            SetupPairMenu(bt, eh, shortcut, curPair, 2);
        }

        public void SetupPairMenu(ToolStripDropDownButton bt, EventHandler eh, bool shortcut, string curPair, int cascadeCount)
        {
            SetupPairMenu(bt, eh, shortcut, curPair, cascadeCount, false, null); 
        }

        /// <summary>
        /// Rebuilds the whole drop-down each time it is called and remembers the button, handler
        /// and layout settings, which later refreshes use.
        /// </summary>
        public void SetupPairMenu(ToolStripDropDownButton bt, EventHandler eh, bool shortcut, string curPair, int cascadeCount, bool addNoTrans, string noTransCommandName)
        {
            m_pairButton = bt;
            m_pairItems = bt.DropDownItems;
            m_pairEH = eh;
            m_pairShortcut = shortcut;
            m_cascadeCount = cascadeCount;

            m_addNoTrans = addNoTrans;

            // Clearing first makes repeated calls rebuild the menu instead of appending to it.
            m_pairItems.Clear();

            if (0 < m_cascadeCount && m_cascadeCount < m_pairs.Length)
            {
                foreach (string pair in m_pairs)
                {
                    AddCascadeLangMenu(pair);
                }

                // Added after the loop so the sorted inserts cannot shift them. The inserts also
                // compare item tags, which these untagged slots would disturb.
                // SetCurRevLanguagePair relies on the slots staying at indexes 0 and 1.
                AddCurRevLanguagePair();
            }
            else
            {
                foreach (string pair in m_pairs)
                {
                    AddLangMenu(pair);
                }
            }


            // Added after all pair items, so the index recorded below stays valid until the next
            // rebuild.
            if (m_addNoTrans)
            {
                ToolStripSeparator sep = new ToolStripSeparator();
                m_pairItems.Add(sep);

                ToolStripMenuItem noTrans = new ToolStripMenuItem();

                noTrans.Text = string.IsNullOrEmpty(noTransCommandName) ? "" : noTransCommandName;
                // An empty tag marks no translation. GetClickedLanguagePair returns it unchanged,
                // and CheckCurrentLanguage checks this item when the current pair is empty.
                noTrans.Tag = "";
                noTrans.Checked = false;
                noTrans.Click -= m_pairEH;
                noTrans.Click += m_pairEH;

                m_noTransCommandIndex = m_pairItems.Add(noTrans);
            }


            // Runs last, so the check marks and button image match the finished item list. Forced,
            // because the rebuilt list needs them even when curPair is the pair already stored.
            SetCurrentLanguagePair(curPair, true);
        }

        /// <summary>
        /// Keeps the flat list sorted by source order, then target order, and returns the index of
        /// the new or matching item. Example with the first order list: items "English to French"
        /// (0,6) and "Japanese to English" (1,0), adding "English to Japanese" (0,1). At i=0 the
        /// source matches and 6 &gt; 1, so the new item is inserted at 0.
        /// </summary>
        int AddLangMenu(string pair)
        {
            string[] langs = SplitLanguagePair(pair);
            string src = langs[0];
            string trg = langs[1];

            int srcOrder = GetLangOrder(src);
            int trgOrder = GetLangOrder(trg);


            bool exist = false;
            int insertIndex = -1;
            for (int i = 0; i < m_pairItems.Count; i++)
            {
                // Every flat item has a full pair tag at this point, because the separator and
                // no-translation item are added only after the loop.
                string tag = (string)(m_pairItems[i].Tag);
                langs = SplitLanguagePair(tag);
                string curSrc = langs[0];
                string curTrg = langs[1];

                int curSrcOrder = GetLangOrder(curSrc);
                int curTrgOrder = GetLangOrder(curTrg);

                // Pairs are compared by order values, so duplicate pairs in m_pairs yield one
                // item. Two different unlisted languages both give -1 and compare as equal here.
                if (curSrcOrder == srcOrder && curTrgOrder == trgOrder)
                {
                    exist = true;
                    insertIndex = i;
                    break;
                }
                else if (curSrcOrder == srcOrder && curTrgOrder > trgOrder)
                {
                    exist = false;
                    insertIndex = i;
                    break;
                }
                else if (curSrcOrder > srcOrder)
                {
                    exist = false;
                    insertIndex = i;
                    break;
                }
            }

            if (!exist)
            {
                ToolStripMenuItem item = new ToolStripMenuItem();
                item.Text = m_helper.GetUILanguagePair(pair, m_pairShortcut ? LVXHELPERLib.UILANGUAGESHORTCUT.UILANGUAGE_SHORTCUT_TRUE : LVXHELPERLib.UILANGUAGESHORTCUT.UILANGUAGE_SHORTCUT_FALSE);
                item.Tag = pair;
                item.Checked = false;

                item.Click -= m_pairEH;
                item.Click += m_pairEH;

                // -1 means no later-sorting item was found, so the item goes at the end.
                if (insertIndex == -1)
                {
                    insertIndex = m_pairItems.Add(item);
                }
                else
                {
                    m_pairItems.Insert(insertIndex, item);
                }
            }

            return insertIndex;
        }


        /// <summary>
        /// Each pair becomes a source item plus a target subitem under it. Source items get no
        /// click handler; only targets do.
        /// </summary>
        void AddCascadeLangMenu(string pair)
        {
            string[] langs = SplitLanguagePair(pair);

            int srcIndex = AddCascadeSrcMenu(langs[0]);
            AddCascadeTrgMenu(srcIndex, langs[1]);
        }

        /// <summary>
        /// Finds or inserts the top-level source item in sort order and returns its index, which
        /// AddCascadeTrgMenu uses to find the parent.
        /// </summary>
        int AddCascadeSrcMenu(string src)
        {
            bool exist = false;
            int insertIndex = -1;

            int srcOrder = GetLangOrder(src);

            for (int i = 0; i < m_pairItems.Count; i++)
            {
                string tag = (string)(m_pairItems[i].Tag);

                // In the cascade layout, top-level tags are bare source names rather than full
                // pairs.
                int curSrcOrder = GetLangOrder(tag);

                if (curSrcOrder == srcOrder)
                {
                    exist = true;
                    insertIndex = i;
                    break;
                }
                else if (curSrcOrder > srcOrder)
                {
                    exist = false;
                    insertIndex = i;
                    break;
                }
            }

            if (!exist)
            {
                ToolStripMenuItem item = new ToolStripMenuItem();
                item.Text = m_helper.GetUILanguageName(src, LVXHELPERLib.UILANGUAGETYPE.UILANGUAGE_LANGUAGE_FROM, m_pairShortcut ? LVXHELPERLib.UILANGUAGESHORTCUT.UILANGUAGE_SHORTCUT_TRUE : LVXHELPERLib.UILANGUAGESHORTCUT.UILANGUAGE_SHORTCUT_FALSE);
                item.Checked = false;
                item.Tag = src;

                if (insertIndex == -1)
                {
                    insertIndex = m_pairItems.Add(item);
                }
                else
                {
                    // Insert shifts later items down, so the returned index is exact only until
                    // the next insert.
                    m_pairItems.Insert(insertIndex, item);
                }
            }

            return insertIndex;
        }

        /// <summary>
        /// Applies the same sorted search within the parent's submenu, so targets under each source
        /// are ordered and appear once.
        /// </summary>
        int AddCascadeTrgMenu(int srcIndex, string trg)
        {
            bool exist = false;
            int insertIndex = -1;

            // srcIndex must be the value AddCascadeSrcMenu just returned, with no insert in
            // between.
            ToolStripMenuItem parent = (ToolStripMenuItem)(m_pairItems[srcIndex]);
            int trgOrder = GetLangOrder(trg);

            for (int i = 0; i < parent.DropDownItems.Count; i++)
            {
                string tag = (string)(parent.DropDownItems[i].Tag);

                int curTrgOrder = GetLangOrder(tag);

                if (curTrgOrder == trgOrder)
                {
                    exist = true;
                    insertIndex = i;
                    break;
                }
                else if (curTrgOrder > trgOrder)
                {
                    exist = false;
                    insertIndex = i;
                    break;
                }
            }

            if (!exist)
            {
                ToolStripMenuItem item = new ToolStripMenuItem();
                item.Text = m_helper.GetUILanguageName(trg, LVXHELPERLib.UILANGUAGETYPE.UILANGUAGE_LANGUAGE_TO, m_pairShortcut ? LVXHELPERLib.UILANGUAGESHORTCUT.UILANGUAGE_SHORTCUT_TRUE : LVXHELPERLib.UILANGUAGESHORTCUT.UILANGUAGE_SHORTCUT_FALSE);
                item.Tag = trg;
                item.Checked = false;

                item.Click -= m_pairEH;
                item.Click += m_pairEH;

                if (insertIndex == -1)
                {
                    insertIndex = parent.DropDownItems.Add(item);
                }
                else
                {
                    parent.DropDownItems.Insert(insertIndex, item);
                }
            }

            return insertIndex;
        }

        /// <summary>
        /// Returns the language's position in the active order list, or -1 when it is not listed.
        /// </summary>
        public int GetLangOrder(string lang)
        {
            if (fExJFullSpec == 1)
            {
                for (int i = 0; i < c_LangOrderExJ.Length; i++)
                {
                    if (c_LangOrderExJ[i] == lang)
                    {
                        return i;
                    }
                }
            }
            else
            {
                for (int i = 0; i < c_LangOrder.Length; i++)
                {
                    if (c_LangOrder[i] == lang)
                    {
                        return i;
                    }
                }
            }

            return -1;            
        }

        /// <summary>
        /// for cascade box
        /// between source-target list and cascade language list
        /// </summary>
        void AddCurRevLanguagePair()
        {
            // Placeholders with empty text and no tag; SetCurRevLanguagePair fills them in when a
            // pair is set.
            ToolStripMenuItem currentItem = new ToolStripMenuItem();
            currentItem.Text = string.Empty;
            m_pairItems.Insert(0, currentItem);


            ToolStripMenuItem reverseItem = new ToolStripMenuItem();
            reverseItem.Text = string.Empty;
            m_pairItems.Insert(1, reverseItem);


            ToolStripSeparator separator = new ToolStripSeparator();
            m_pairItems.Insert(2, separator);
        }

        /// <summary>
        /// Fills slot 0 with the current pair and slot 1 with its reverse, e.g. "English to French"
        /// and "French to English". The reverse is offered even if it is not in m_pairs.
        /// </summary>
        void SetCurRevLanguagePair()
        {
            // With no current pair, both slots are blanked and lose their handler, so clicking
            // them does nothing.
            if (string.IsNullOrEmpty(m_curPair))
            {
                ToolStripMenuItem cur = (ToolStripMenuItem)(m_pairItems[0]);
                cur.Text = string.Empty;
                cur.Tag = string.Empty;
                cur.Click -= m_pairEH;

                ToolStripMenuItem rev = (ToolStripMenuItem)(m_pairItems[1]);
                rev.Text = string.Empty;
                rev.Tag = string.Empty;
                rev.Click -= m_pairEH;
                return;
            }

            ToolStripMenuItem currentItem = (ToolStripMenuItem)(m_pairItems[0]);
            
            currentItem.Text = m_helper.GetUILanguagePair(m_curPair, LVXHELPERLib.UILANGUAGESHORTCUT.UILANGUAGE_SHORTCUT_FALSE);
            currentItem.Tag = m_curPair;
            // Detaching before attaching keeps repeated refreshes from stacking handlers.
            currentItem.Click -= m_pairEH;
            currentItem.Click += m_pairEH;
            
            string reversePair = ReverseLanguagePair(m_curPair);
            ToolStripMenuItem reverseItem = (ToolStripMenuItem)(m_pairItems[1]);
            reverseItem.Text = m_helper.GetUILanguagePair(reversePair, LVXHELPERLib.UILANGUAGESHORTCUT.UILANGUAGE_SHORTCUT_FALSE);
            reverseItem.Tag = reversePair;
            reverseItem.Click -= m_pairEH;
            reverseItem.Click += m_pairEH;
            
        }

        /// <summary>
        /// Swaps the two halves, e.g. "English to French" becomes "French to English". A string
        /// without the separator gives an empty result.
        /// </summary>
        public string ReverseLanguagePair(string pair)
        {
            string[] langs = SplitLanguagePair(pair);
            string trgsrc;
            if (langs.Length >= 2) trgsrc = langs[1] + c_languagePairSeparator + langs[0];
            else trgsrc = string.Empty;
            return trgsrc;
        }

        /// <summary>
        /// Builds the image resource suffix, e.g. "English to French" gives "EF" and "ChineseS to
        /// English" gives "CsE". The two Chinese variants get two letters so they differ from each
        /// other and from plain "Chinese".
        /// </summary>
        string GetLanguagePairInitial(string pair)
        {
            string initials = "";
            string[] langs = SplitLanguagePair(pair);

            if (langs.Length >= 2)
            {
                initials += GetLanguageInitial(langs[0]);
                initials += GetLanguageInitial(langs[1]);
            }

            return initials;
        }

        string GetLanguageInitial(string lang)
        {
            string initial = "";
            switch (lang)
            {
                case "ChineseS":
                    initial = "Cs";
                    break;
                case "ChineseT":
                    initial = "Ct";
                    break;

                default:
                    initial += lang[0];
                    break;
            }

            return initial;

        }

        /// <summary>
        /// StringSplitOptions.None keeps empty parts, and a string without the separator comes back
        /// as a single element, which callers check through Length.
        /// </summary>
        public string[] SplitLanguagePair(string pair)
        {
            string[] separators = new String[] { c_languagePairSeparator };
            return pair.Split(separators, StringSplitOptions.None);
        }

        /// <summary>
        /// Intended for the shared click handler; it stores the clicked pair and returns the stored
        /// value.
        /// </summary>
        public string ClickedLanguagePair(object sender)
        {
            string pair = GetClickedLanguagePair(sender);

            SetCurrentLanguagePair(pair, false);

            return m_curPair;
        }

        /// <summary>
        /// Cascade target items carry only the target name, so the parent's source tag is prefixed,
        /// e.g. "French" under "English" gives "English to French". Full-pair tags and the empty
        /// no-translation tag are returned unchanged.
        /// </summary>
        public string GetClickedLanguagePair(object sender)
        {
            ToolStripMenuItem tsi = (ToolStripMenuItem)sender;

            string tag = (string)(tsi.Tag);

            if (tag != null && tag != string.Empty && tag.IndexOf(c_languagePairSeparator) == -1)
            {
                ToolStripMenuItem parent = (ToolStripMenuItem)(tsi.OwnerItem);
                tag = (string)(parent.Tag) + c_languagePairSeparator + tag;
            }

            return tag;
        }


        void SetCurrentLanguagePair(string pair, bool forceUpdate)
        {
            // Setting the same pair again does nothing unless forced, as by SetupPairMenu.
            if (pair != m_curPair || forceUpdate)
            {
                m_curPair = pair;

                // Before SetupPairMenu has built items, only the pair is stored; the visuals come
                // from SetupPairMenu's forced refresh.
                if (m_pairItems != null && m_pairItems.Count > 0)
                {
                    if (0 < m_cascadeCount && m_cascadeCount < m_pairs.Length)
                    {
                        SetCurRevLanguagePair();
                    }
                    CheckCurrentLanguage();

                    SetPairButtonProperty();
                    SetCurrentLanguageImage();
                }
            }
        }

        /// <summary>
        /// Clears every check, then checks the items matching m_curPair, or the no-translation item
        /// when no pair is set.
        /// </summary>
        public void CheckCurrentLanguage()
        {
            ClearLanguageCheck();

            if (string.IsNullOrEmpty(m_curPair))
            {
                // The no-translation item is checked only if it was added and still has its empty
                // tag.
                if (m_addNoTrans && m_noTransCommandIndex >= 0)
                {
                    ToolStripMenuItem langItem = (ToolStripMenuItem)(m_pairItems[m_noTransCommandIndex]);
                    string tag = (string)(langItem.Tag);

                    if (tag == "")
                    {
                        langItem.Checked = true;
                        return;
                    }
                }
            }
            else
            {
                string[] langs = SplitLanguagePair(m_curPair);

                // A value without the separator leaves every item unchecked.
                if (langs.Length < 2)
                {
                    return;
                }

                foreach (ToolStripItem item in m_pairItems)
                {
                    if (item is ToolStripMenuItem)
                    {
                        ToolStripMenuItem langItem = (ToolStripMenuItem)item;
                        
                        string tag = (string)(langItem.Tag);
                        
                        // In flat mode the whole tag matches. In cascade mode the source item
                        // matches langs[0] and its target subitem matches langs[1]. The current
                        // and reverse slots at the top hold full pairs, so the current slot is
                        // checked as well.
                        if (tag == m_curPair)
                        {
                            langItem.Checked = true;
                        }
                        else if (tag == langs[0])
                        {
                            langItem.Checked = true;

                            foreach (ToolStripItem subItem in langItem.DropDownItems)
                            {
                                if (subItem is ToolStripMenuItem)
                                {
                                    ToolStripMenuItem subLangItem = (ToolStripMenuItem)subItem;

                                    string subTag = (string)(subLangItem.Tag);

                                    if (subTag == langs[1])
                                    {
                                        subLangItem.Checked = true;
                                        break;
                                    }

                                }
                            }
                        }
                    }

                }

            }
        }

        /// <summary>
        /// Clears the top level and one level of subitems, which covers both the flat and cascade
        /// layouts.
        /// </summary>
        public void ClearLanguageCheck()
        {
            foreach (ToolStripItem item in m_pairItems)
            {
                if (item is ToolStripMenuItem)
                {
                    ToolStripMenuItem langItem = (ToolStripMenuItem)item;

                    langItem.Checked = false;

                    foreach (ToolStripItem subItem in langItem.DropDownItems)
                    {
                        if (subItem is ToolStripMenuItem)
                        {
                            ToolStripMenuItem subLangItem = (ToolStripMenuItem)subItem;

                            subLangItem.Checked = false;
                        }
                    }
                }

            }
        }

        /// <summary>
        /// Loads the button image from a resource named after the pair's initials and falls back to
        /// the no-translation image. The tooltip shows the display name of the current pair, or
        /// stays empty when no pair is set.
        /// </summary>
        private void SetCurrentLanguageImage()
        {
            if (m_resMgr == null)
            {
                Assembly myAssembly = Assembly.GetExecutingAssembly();
                // The resource base name is the executing assembly's name followed by
                // ".LanguagePair".
                m_resMgr = new ResourceManager(myAssembly.GetName().Name + ".LanguagePair", myAssembly);
            }

            if (m_resMgr != null)
            {
                string ttip = string.Empty;
                Bitmap img = null;

                if (!string.IsNullOrEmpty(m_curPair))
                {
                    img = (Bitmap)m_resMgr.GetObject("LanguagePicker_" + GetLanguagePairInitial(m_curPair));
                    ttip = m_helper.GetUILanguagePair(m_curPair, LVXHELPERLib.UILANGUAGESHORTCUT.UILANGUAGE_SHORTCUT_FALSE);
                }
                
                if (img == null)
                {
                    img = (Bitmap)m_resMgr.GetObject("LanguagePicker_NotTrans");
                }

                // If neither resource is found, the button keeps whatever image it had.
                if (img != null)
                {
                    m_pairButton.Image = img;
                }

                m_pairButton.ToolTipText = ttip;
                
            }
        }

        /// <summary>
        /// Makes sure the image is shown: None becomes Image and Text becomes ImageAndText, while
        /// other styles are kept. Images are drawn unscaled, with magenta pixels treated as
        /// transparent.
        /// </summary>
        private void SetPairButtonProperty()
        {
            switch (m_pairButton.DisplayStyle)
            {
                case ToolStripItemDisplayStyle.None:
                    m_pairButton.DisplayStyle = ToolStripItemDisplayStyle.Image;
                    break;

                case ToolStripItemDisplayStyle.Text:
                    m_pairButton.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText;
                    break;

            }

            m_pairButton.ImageScaling = ToolStripItemImageScaling.None;

            m_pairButton.ImageTransparentColor = Color.Magenta;
        }

    }
}
