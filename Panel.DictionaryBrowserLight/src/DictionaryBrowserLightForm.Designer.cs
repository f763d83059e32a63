namespace Panel.DictionaryBrowserLight
{
    partial class DictionaryBrowserLightForm
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DictionaryBrowserLightForm));
            this.tsDictionaryBar = new System.Windows.Forms.ToolStrip();
            this.btSelectDictionary = new System.Windows.Forms.ToolStripDropDownButton();
            this.menuKenkyusha = new System.Windows.Forms.ToolStripMenuItem();
            this.menuQuick = new System.Windows.Forms.ToolStripMenuItem();
            this.menuTranslate = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.btLanguagePair = new System.Windows.Forms.ToolStripDropDownButton();
            this.btTranslateStyle = new System.Windows.Forms.ToolStripDropDownButton();
            this.toolStripSeparator13 = new System.Windows.Forms.ToolStripSeparator();
            this.miStyle_StyleManager = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.btMenuCharacterSize = new System.Windows.Forms.ToolStripDropDownButton();
            this.btFontSettingLarge = new System.Windows.Forms.ToolStripMenuItem();
            this.btFontSettingSmall = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator4 = new System.Windows.Forms.ToolStripSeparator();
            this.btFontSettingReset = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator7 = new System.Windows.Forms.ToolStripSeparator();
            this.btFontSettings = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator8 = new System.Windows.Forms.ToolStripSeparator();
            this.toolStripContainer = new System.Windows.Forms.ToolStripContainer();
            this.statusStrip = new System.Windows.Forms.StatusStrip();
            this.lblNotFound = new System.Windows.Forms.ToolStripStatusLabel();
            this.webResultView = new System.Windows.Forms.WebBrowser();
            this.webContextMenu = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.wcmCopy = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator5 = new System.Windows.Forms.ToolStripSeparator();
            this.wcmEWDictionary = new System.Windows.Forms.ToolStripMenuItem();
            this.wcmLVDictionary = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator6 = new System.Windows.Forms.ToolStripSeparator();
            this.wcmFontSettings = new System.Windows.Forms.ToolStripMenuItem();
            this.tsLookupBar = new System.Windows.Forms.ToolStrip();
            this.btGoBack = new System.Windows.Forms.ToolStripButton();
            this.btGoForward = new System.Windows.Forms.ToolStripButton();
            this.txSource = new System.Windows.Forms.ToolStripComboBox();
            this.btLookup = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
            this.btHelp = new System.Windows.Forms.ToolStripDropDownButton();
            this.miHelp = new System.Windows.Forms.ToolStripMenuItem();
            this.miAbout = new System.Windows.Forms.ToolStripMenuItem();
            this.btNavi = new System.Windows.Forms.ToolStripButton();
            this.bindingSourceLookupData = new System.Windows.Forms.BindingSource(this.components);
            this.guidanceExecutor = new DalleTia.Guidance.GuidanceExecutor(this.components);
            this.tsDictionaryBar.SuspendLayout();
            this.toolStripContainer.BottomToolStripPanel.SuspendLayout();
            this.toolStripContainer.ContentPanel.SuspendLayout();
            this.toolStripContainer.TopToolStripPanel.SuspendLayout();
            this.toolStripContainer.SuspendLayout();
            this.statusStrip.SuspendLayout();
            this.webContextMenu.SuspendLayout();
            this.tsLookupBar.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceLookupData)).BeginInit();
            this.SuspendLayout();
            // 
            // tsDictionaryBar
            // 
            this.tsDictionaryBar.Dock = System.Windows.Forms.DockStyle.None;
            this.tsDictionaryBar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsDictionaryBar.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btSelectDictionary,
            this.toolStripSeparator2,
            this.btLanguagePair,
            this.btTranslateStyle,
            this.toolStripSeparator1,
            this.btMenuCharacterSize,
            this.toolStripSeparator8});
            this.tsDictionaryBar.Location = new System.Drawing.Point(0, 0);
            this.tsDictionaryBar.Name = "tsDictionaryBar";
            this.tsDictionaryBar.Size = new System.Drawing.Size(280, 25);
            this.tsDictionaryBar.Stretch = true;
            this.tsDictionaryBar.TabIndex = 0;
            // 
            // btSelectDictionary
            // 
            this.btSelectDictionary.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.btSelectDictionary.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuKenkyusha,
            this.menuQuick,
            this.menuTranslate});
            this.btSelectDictionary.Image = ((System.Drawing.Image)(resources.GetObject("btSelectDictionary.Image")));
            this.btSelectDictionary.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btSelectDictionary.Name = "btSelectDictionary";
            this.btSelectDictionary.Size = new System.Drawing.Size(81, 22);
            this.btSelectDictionary.Tag = ((uint)(0u));
            this.btSelectDictionary.Text = "研究社辞書";
            this.btSelectDictionary.ToolTipText = "辞書の選択";
            this.btSelectDictionary.MouseEnter += new System.EventHandler(this.Control_MouseEnter);
            this.btSelectDictionary.MouseLeave += new System.EventHandler(this.Control_MouseLeave);
            // 
            // menuKenkyusha
            // 
            this.menuKenkyusha.Name = "menuKenkyusha";
            this.menuKenkyusha.Size = new System.Drawing.Size(148, 22);
            this.menuKenkyusha.Text = "研究社辞書";
            // 
            // menuQuick
            // 
            this.menuQuick.Name = "menuQuick";
            this.menuQuick.Size = new System.Drawing.Size(148, 22);
            this.menuQuick.Text = "クイック辞書";
            // 
            // menuTranslate
            // 
            this.menuTranslate.Name = "menuTranslate";
            this.menuTranslate.Size = new System.Drawing.Size(148, 22);
            this.menuTranslate.Text = "翻訳辞書";
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new System.Drawing.Size(6, 25);
            // 
            // btLanguagePair
            // 
            this.btLanguagePair.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btLanguagePair.Image = ((System.Drawing.Image)(resources.GetObject("btLanguagePair.Image")));
            this.btLanguagePair.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btLanguagePair.Name = "btLanguagePair";
            this.btLanguagePair.Size = new System.Drawing.Size(29, 22);
            this.btLanguagePair.Tag = "English to Japanese";
            // 
            // btTranslateStyle
            // 
            this.btTranslateStyle.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.btTranslateStyle.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripSeparator13,
            this.miStyle_StyleManager});
            this.btTranslateStyle.Image = ((System.Drawing.Image)(resources.GetObject("btTranslateStyle.Image")));
            this.btTranslateStyle.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.btTranslateStyle.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btTranslateStyle.Name = "btTranslateStyle";
            this.btTranslateStyle.Size = new System.Drawing.Size(45, 22);
            this.btTranslateStyle.Tag = "";
            this.btTranslateStyle.Text = "一般";
            this.btTranslateStyle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btTranslateStyle.ToolTipText = "翻訳スタイルの選択";
            this.btTranslateStyle.MouseEnter += new System.EventHandler(this.Control_MouseEnter);
            this.btTranslateStyle.MouseLeave += new System.EventHandler(this.Control_MouseLeave);
            // 
            // toolStripSeparator13
            // 
            this.toolStripSeparator13.Name = "toolStripSeparator13";
            this.toolStripSeparator13.Size = new System.Drawing.Size(211, 6);
            // 
            // miStyle_StyleManager
            // 
            this.miStyle_StyleManager.Name = "miStyle_StyleManager";
            this.miStyle_StyleManager.Size = new System.Drawing.Size(214, 22);
            this.miStyle_StyleManager.Text = "翻訳スタイルの編集(&S)...";
            this.miStyle_StyleManager.Click += new System.EventHandler(this.Style_StyleManager_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(6, 25);
            // 
            // btMenuCharacterSize
            // 
            this.btMenuCharacterSize.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btMenuCharacterSize.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btFontSettingLarge,
            this.btFontSettingSmall,
            this.toolStripSeparator4,
            this.btFontSettingReset,
            this.toolStripSeparator7,
            this.btFontSettings});
            this.btMenuCharacterSize.Image = ((System.Drawing.Image)(resources.GetObject("btMenuCharacterSize.Image")));
            this.btMenuCharacterSize.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btMenuCharacterSize.Name = "btMenuCharacterSize";
            this.btMenuCharacterSize.Size = new System.Drawing.Size(29, 22);
            this.btMenuCharacterSize.Text = "文字サイズの設定";
            // 
            // btFontSettingLarge
            // 
            this.btFontSettingLarge.Name = "btFontSettingLarge";
            this.btFontSettingLarge.Size = new System.Drawing.Size(196, 22);
            this.btFontSettingLarge.Text = "文字サイズを大きく";
            this.btFontSettingLarge.Click += new System.EventHandler(this.btFontSettingLarge_Click);
            // 
            // btFontSettingSmall
            // 
            this.btFontSettingSmall.Name = "btFontSettingSmall";
            this.btFontSettingSmall.Size = new System.Drawing.Size(196, 22);
            this.btFontSettingSmall.Text = "文字サイズを小さく";
            this.btFontSettingSmall.Click += new System.EventHandler(this.btFontSettingSmall_Click);
            // 
            // toolStripSeparator4
            // 
            this.toolStripSeparator4.Name = "toolStripSeparator4";
            this.toolStripSeparator4.Size = new System.Drawing.Size(193, 6);
            // 
            // btFontSettingReset
            // 
            this.btFontSettingReset.Name = "btFontSettingReset";
            this.btFontSettingReset.Size = new System.Drawing.Size(196, 22);
            this.btFontSettingReset.Text = "文字サイズのリセット";
            this.btFontSettingReset.Click += new System.EventHandler(this.btFontSettingReset_Click);
            // 
            // toolStripSeparator7
            // 
            this.toolStripSeparator7.Name = "toolStripSeparator7";
            this.toolStripSeparator7.Size = new System.Drawing.Size(193, 6);
            // 
            // btFontSettings
            // 
            this.btFontSettings.Name = "btFontSettings";
            this.btFontSettings.Size = new System.Drawing.Size(196, 22);
            this.btFontSettings.Text = "フォントの設定...";
            this.btFontSettings.Click += new System.EventHandler(this.wcmFontSettings_Click);
            // 
            // toolStripSeparator8
            // 
            this.toolStripSeparator8.Name = "toolStripSeparator8";
            this.toolStripSeparator8.Size = new System.Drawing.Size(6, 25);
            // 
            // toolStripContainer
            // 
            // 
            // toolStripContainer.BottomToolStripPanel
            // 
            this.toolStripContainer.BottomToolStripPanel.Controls.Add(this.statusStrip);
            // 
            // toolStripContainer.ContentPanel
            // 
            this.toolStripContainer.ContentPanel.BackColor = System.Drawing.SystemColors.Window;
            this.toolStripContainer.ContentPanel.Controls.Add(this.webResultView);
            this.toolStripContainer.ContentPanel.Size = new System.Drawing.Size(280, 227);
            this.toolStripContainer.Dock = System.Windows.Forms.DockStyle.Fill;
            this.toolStripContainer.LeftToolStripPanelVisible = false;
            this.toolStripContainer.Location = new System.Drawing.Point(0, 0);
            this.toolStripContainer.Name = "toolStripContainer";
            this.toolStripContainer.RightToolStripPanelVisible = false;
            this.toolStripContainer.Size = new System.Drawing.Size(280, 300);
            this.toolStripContainer.TabIndex = 1;
            this.toolStripContainer.Text = "toolStripContainer1";
            // 
            // toolStripContainer.TopToolStripPanel
            // 
            this.toolStripContainer.TopToolStripPanel.Controls.Add(this.tsDictionaryBar);
            this.toolStripContainer.TopToolStripPanel.Controls.Add(this.tsLookupBar);
            this.toolStripContainer.MouseEnter += new System.EventHandler(this.Control_MouseEnter);
            this.toolStripContainer.MouseLeave += new System.EventHandler(this.Control_MouseLeave);
            // 
            // statusStrip
            // 
            this.statusStrip.Dock = System.Windows.Forms.DockStyle.None;
            this.statusStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.lblNotFound});
            this.statusStrip.Location = new System.Drawing.Point(0, 0);
            this.statusStrip.Name = "statusStrip";
            this.statusStrip.Size = new System.Drawing.Size(280, 22);
            this.statusStrip.TabIndex = 0;
            // 
            // lblNotFound
            // 
            this.lblNotFound.Image = ((System.Drawing.Image)(resources.GetObject("lblNotFound.Image")));
            this.lblNotFound.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.lblNotFound.Name = "lblNotFound";
            this.lblNotFound.Size = new System.Drawing.Size(172, 18);
            this.lblNotFound.Text = "辞書に登録されていません。";
            this.lblNotFound.Visible = false;
            // 
            // webResultView
            // 
            this.webResultView.AllowWebBrowserDrop = false;
            this.webResultView.ContextMenuStrip = this.webContextMenu;
            this.webResultView.Dock = System.Windows.Forms.DockStyle.Fill;
            this.webResultView.IsWebBrowserContextMenuEnabled = false;
            this.webResultView.Location = new System.Drawing.Point(0, 0);
            this.webResultView.MinimumSize = new System.Drawing.Size(20, 20);
            this.webResultView.Name = "webResultView";
            this.webResultView.Size = new System.Drawing.Size(280, 227);
            this.webResultView.TabIndex = 0;
            this.webResultView.WebBrowserShortcutsEnabled = false;
            this.webResultView.PreviewKeyDown += new System.Windows.Forms.PreviewKeyDownEventHandler(this.webResultView_PreviewKeyDown);
            this.webResultView.DocumentCompleted += new System.Windows.Forms.WebBrowserDocumentCompletedEventHandler(this.webResultView_DocumentCompleted);
            // 
            // webContextMenu
            // 
            this.webContextMenu.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.wcmCopy,
            this.toolStripSeparator5,
            this.wcmEWDictionary,
            this.wcmLVDictionary,
            this.toolStripSeparator6,
            this.wcmFontSettings});
            this.webContextMenu.Name = "webContextMenu";
            this.webContextMenu.Size = new System.Drawing.Size(314, 104);
            this.webContextMenu.Opening += new System.ComponentModel.CancelEventHandler(this.webContextMenu_Opening);
            // 
            // wcmCopy
            // 
            this.wcmCopy.Name = "wcmCopy";
            this.wcmCopy.Size = new System.Drawing.Size(313, 22);
            this.wcmCopy.Text = "コピー(&C)";
            this.wcmCopy.Click += new System.EventHandler(this.wcmCopy_Click);
            // 
            // toolStripSeparator5
            // 
            this.toolStripSeparator5.Name = "toolStripSeparator5";
            this.toolStripSeparator5.Size = new System.Drawing.Size(310, 6);
            // 
            // wcmEWDictionary
            // 
            this.wcmEWDictionary.Name = "wcmEWDictionary";
            this.wcmEWDictionary.Size = new System.Drawing.Size(313, 22);
            this.wcmEWDictionary.Text = "電子辞書（研究社 新英和・和英中辞典）(&E)";
            this.wcmEWDictionary.Click += new System.EventHandler(this.wcmEWDictionary_Click);
            // 
            // wcmLVDictionary
            // 
            this.wcmLVDictionary.Name = "wcmLVDictionary";
            this.wcmLVDictionary.Size = new System.Drawing.Size(313, 22);
            this.wcmLVDictionary.Text = "DalleTia電子辞典(&L)";
            this.wcmLVDictionary.Click += new System.EventHandler(this.wcmLVDictionary_Click);
            // 
            // toolStripSeparator6
            // 
            this.toolStripSeparator6.Name = "toolStripSeparator6";
            this.toolStripSeparator6.Size = new System.Drawing.Size(310, 6);
            // 
            // wcmFontSettings
            // 
            this.wcmFontSettings.Name = "wcmFontSettings";
            this.wcmFontSettings.Size = new System.Drawing.Size(313, 22);
            this.wcmFontSettings.Text = "フォントの設定(&F)";
            this.wcmFontSettings.Click += new System.EventHandler(this.wcmFontSettings_Click);
            // 
            // tsLookupBar
            // 
            this.tsLookupBar.CanOverflow = false;
            this.tsLookupBar.Dock = System.Windows.Forms.DockStyle.None;
            this.tsLookupBar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsLookupBar.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btGoBack,
            this.btGoForward,
            this.txSource,
            this.btLookup,
            this.toolStripSeparator3,
            this.btHelp,
            this.btNavi});
            this.tsLookupBar.Location = new System.Drawing.Point(0, 25);
            this.tsLookupBar.Name = "tsLookupBar";
            this.tsLookupBar.Size = new System.Drawing.Size(280, 26);
            this.tsLookupBar.Stretch = true;
            this.tsLookupBar.TabIndex = 4;
            // 
            // btGoBack
            // 
            this.btGoBack.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btGoBack.Enabled = false;
            this.btGoBack.Image = ((System.Drawing.Image)(resources.GetObject("btGoBack.Image")));
            this.btGoBack.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btGoBack.Name = "btGoBack";
            this.btGoBack.Size = new System.Drawing.Size(23, 23);
            this.btGoBack.Text = "戻る";
            this.btGoBack.Click += new System.EventHandler(this.btGoBack_Click);
            // 
            // btGoForward
            // 
            this.btGoForward.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btGoForward.Enabled = false;
            this.btGoForward.Image = ((System.Drawing.Image)(resources.GetObject("btGoForward.Image")));
            this.btGoForward.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btGoForward.Name = "btGoForward";
            this.btGoForward.Size = new System.Drawing.Size(23, 23);
            this.btGoForward.Text = "進む";
            this.btGoForward.Click += new System.EventHandler(this.btGoForward_Click);
            // 
            // txSource
            // 
            this.txSource.AutoSize = false;
            this.txSource.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.txSource.Name = "txSource";
            this.txSource.Size = new System.Drawing.Size(120, 26);
            this.txSource.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txSource_KeyDown);
            this.txSource.KeyUp += new System.Windows.Forms.KeyEventHandler(this.txSource_KeyUp);
            this.txSource.TextChanged += new System.EventHandler(this.txSource_TextChange);
            // 
            // btLookup
            // 
            this.btLookup.Enabled = false;
            this.btLookup.Image = ((System.Drawing.Image)(resources.GetObject("btLookup.Image")));
            this.btLookup.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btLookup.Name = "btLookup";
            this.btLookup.Size = new System.Drawing.Size(52, 23);
            this.btLookup.Text = "検索";
            this.btLookup.Click += new System.EventHandler(this.btLookup_Click);
            this.btLookup.MouseEnter += new System.EventHandler(this.Control_MouseEnter);
            this.btLookup.MouseLeave += new System.EventHandler(this.Control_MouseLeave);
            // 
            // toolStripSeparator3
            // 
            this.toolStripSeparator3.Name = "toolStripSeparator3";
            this.toolStripSeparator3.Size = new System.Drawing.Size(6, 26);
            // 
            // btHelp
            // 
            this.btHelp.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
            this.btHelp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btHelp.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.miHelp,
            this.miAbout});
            this.btHelp.Image = ((System.Drawing.Image)(resources.GetObject("btHelp.Image")));
            this.btHelp.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btHelp.Name = "btHelp";
            this.btHelp.Size = new System.Drawing.Size(29, 23);
            this.btHelp.Text = "ヘルプ";
            this.btHelp.Visible = false;
            // 
            // miHelp
            // 
            this.miHelp.Image = ((System.Drawing.Image)(resources.GetObject("miHelp.Image")));
            this.miHelp.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.miHelp.Name = "miHelp";
            this.miHelp.ShortcutKeys = System.Windows.Forms.Keys.F1;
            this.miHelp.Size = new System.Drawing.Size(190, 22);
            this.miHelp.Text = "ヘルプ(&H)...";
            this.miHelp.Click += new System.EventHandler(this.miHelp_Click);
            // 
            // miAbout
            // 
            this.miAbout.Name = "miAbout";
            this.miAbout.Size = new System.Drawing.Size(190, 22);
            this.miAbout.Text = "バージョン情報(&A)...";
            this.miAbout.Click += new System.EventHandler(this.miAbout_Click);
            // 
            // btNavi
            // 
            this.btNavi.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
            this.btNavi.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btNavi.Image = ((System.Drawing.Image)(resources.GetObject("btNavi.Image")));
            this.btNavi.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btNavi.Name = "btNavi";
            this.btNavi.Size = new System.Drawing.Size(23, 23);
            this.btNavi.Text = "ナビ";
            this.btNavi.ToolTipText = "コリャ英和！ナビ";
            this.btNavi.Visible = false;
            this.btNavi.Click += new System.EventHandler(this.btNavi_Click);
            // 
            // bindingSourceLookupData
            // 
            this.bindingSourceLookupData.AllowNew = true;
            this.bindingSourceLookupData.CurrentItemChanged += new System.EventHandler(this.bindingSourceLookupData_CurrentItemChanged);
            // 
            // guidanceExecutor
            // 
            this.guidanceExecutor.GuidanceData = null;
            // 
            // DictionaryBrowserLightForm
            // 
            this.AllowDrop = true;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(280, 300);
            this.ControlBox = false;
            this.Controls.Add(this.toolStripContainer);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MinimumSize = new System.Drawing.Size(280, 200);
            this.Name = "DictionaryBrowserLightForm";
            this.Text = "辞書ビューワ";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.DictionaryBrowserLightForm_FormClosing);
            this.Load += new System.EventHandler(this.DictionaryBrowserLightForm_Load);
            this.DragDrop += new System.Windows.Forms.DragEventHandler(this.DictionaryBrowserLightForm_DragDrop);
            this.DragEnter += new System.Windows.Forms.DragEventHandler(this.DictionaryBrowserLightForm_DragEnter);
            this.Resize += new System.EventHandler(this.DictionaryBrowserLightForm_Resize);
            this.tsDictionaryBar.ResumeLayout(false);
            this.tsDictionaryBar.PerformLayout();
            this.toolStripContainer.BottomToolStripPanel.ResumeLayout(false);
            this.toolStripContainer.BottomToolStripPanel.PerformLayout();
            this.toolStripContainer.ContentPanel.ResumeLayout(false);
            this.toolStripContainer.TopToolStripPanel.ResumeLayout(false);
            this.toolStripContainer.TopToolStripPanel.PerformLayout();
            this.toolStripContainer.ResumeLayout(false);
            this.toolStripContainer.PerformLayout();
            this.statusStrip.ResumeLayout(false);
            this.statusStrip.PerformLayout();
            this.webContextMenu.ResumeLayout(false);
            this.tsLookupBar.ResumeLayout(false);
            this.tsLookupBar.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceLookupData)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.ToolStrip tsDictionaryBar;
        private System.Windows.Forms.ToolStripDropDownButton btLanguagePair;
        private System.Windows.Forms.ToolStripContainer toolStripContainer;
        private System.Windows.Forms.ToolStripDropDownButton btSelectDictionary;
        private System.Windows.Forms.ToolStripDropDownButton btTranslateStyle;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator13;
        private System.Windows.Forms.ToolStripMenuItem miStyle_StyleManager;
        private System.Windows.Forms.WebBrowser webResultView;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.ToolStripMenuItem menuKenkyusha;
        private System.Windows.Forms.ToolStripMenuItem menuQuick;
        private System.Windows.Forms.ToolStripMenuItem menuTranslate;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
        private System.Windows.Forms.ToolStrip tsLookupBar;
        private System.Windows.Forms.ToolStripButton btLookup;
        private System.Windows.Forms.ToolStripButton btGoBack;
        private System.Windows.Forms.ToolStripButton btGoForward;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator3;
        private System.Windows.Forms.ToolStripButton btNavi;
        private System.Windows.Forms.ToolStripComboBox txSource;
        private System.Windows.Forms.BindingSource bindingSourceLookupData;
        private System.Windows.Forms.ContextMenuStrip webContextMenu;
        private System.Windows.Forms.ToolStripMenuItem wcmCopy;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator5;
        private System.Windows.Forms.ToolStripMenuItem wcmEWDictionary;
        private System.Windows.Forms.ToolStripMenuItem wcmLVDictionary;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator6;
        private System.Windows.Forms.ToolStripMenuItem wcmFontSettings;
        private System.Windows.Forms.StatusStrip statusStrip;
        private System.Windows.Forms.ToolStripStatusLabel lblNotFound;
        private System.Windows.Forms.ToolStripDropDownButton btHelp;
        private System.Windows.Forms.ToolStripMenuItem miHelp;
        private System.Windows.Forms.ToolStripMenuItem miAbout;
        private DalleTia.Guidance.GuidanceExecutor guidanceExecutor;
        private System.Windows.Forms.ToolStripDropDownButton btMenuCharacterSize;
        private System.Windows.Forms.ToolStripMenuItem btFontSettingLarge;
        private System.Windows.Forms.ToolStripMenuItem btFontSettingSmall;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator4;
        private System.Windows.Forms.ToolStripMenuItem btFontSettingReset;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator7;
        private System.Windows.Forms.ToolStripMenuItem btFontSettings;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator8;
    }
}
