namespace Panel.TranslatorAssistantLight
{
	partial class TranslationAssistantLightForm
	{
		/// <summary>
		/// 必要なデザイナ変数です。
		/// </summary>
		private System.ComponentModel.IContainer components;

		/// <summary>
		/// 使用されているリソースに後処理を実行します。
		/// </summary>
		/// <param name="disposing">マネージ リソースが破棄される場合 true、破棄されない場合は false です。</param>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Windows フォーム デザイナで生成されたコード

		/// <summary>
		/// デザイナ サポートに必要なメソッドです。このメソッドの内容を
		/// コード エディタで変更しないでください。
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(TranslationAssistantLightForm));
			this.toolStrip = new System.Windows.Forms.ToolStrip();
			this.btLanguagePair = new System.Windows.Forms.ToolStripDropDownButton();
			this.btTranslateStyle = new System.Windows.Forms.ToolStripDropDownButton();
			this.toolStripSeparator13 = new System.Windows.Forms.ToolStripSeparator();
			this.miStyle_StyleManager = new System.Windows.Forms.ToolStripMenuItem();
			this.btHelp = new System.Windows.Forms.ToolStripDropDownButton();
			this.miHelp = new System.Windows.Forms.ToolStripMenuItem();
			this.miAbout = new System.Windows.Forms.ToolStripMenuItem();
			this.btNavi = new System.Windows.Forms.ToolStripButton();
			this.toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
			this.btTranslate = new System.Windows.Forms.ToolStripButton();
			this.btStopTranslation = new System.Windows.Forms.ToolStripButton();
			this.btPrintEtc = new System.Windows.Forms.ToolStripDropDownButton();
			this.miPrint = new System.Windows.Forms.ToolStripMenuItem();
			this.miPreview = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
			this.miPrinterSettings = new System.Windows.Forms.ToolStripMenuItem();
			this.btLoadEditor = new System.Windows.Forms.ToolStripButton();
			this.toolStripSeparator4 = new System.Windows.Forms.ToolStripSeparator();
			this.btLookup = new System.Windows.Forms.ToolStripButton();
			this.toolStripSeparator9 = new System.Windows.Forms.ToolStripSeparator();
			this.btMenuCharacterSize = new System.Windows.Forms.ToolStripDropDownButton();
			this.btFontSettingLarge = new System.Windows.Forms.ToolStripMenuItem();
			this.btFontSettingSmall = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStripSeparator7 = new System.Windows.Forms.ToolStripSeparator();
			this.btFontSettingReset = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStripSeparator8 = new System.Windows.Forms.ToolStripSeparator();
			this.btFontSettings = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStripContainer = new System.Windows.Forms.ToolStripContainer();
			this.statusStrip = new System.Windows.Forms.StatusStrip();
			this.progressTranslation = new System.Windows.Forms.ToolStripProgressBar();
			this.txSource = new System.Windows.Forms.TextBox();
			this.txTarget = new System.Windows.Forms.TextBox();
			this.contextMenu = new System.Windows.Forms.ContextMenuStrip(this.components);
			this.cmUndo = new System.Windows.Forms.ToolStripMenuItem();
			this.cmSeparator = new System.Windows.Forms.ToolStripSeparator();
			this.cmCut = new System.Windows.Forms.ToolStripMenuItem();
			this.cmCopy = new System.Windows.Forms.ToolStripMenuItem();
			this.cmPaste = new System.Windows.Forms.ToolStripMenuItem();
			this.cmSelectAll = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStripSeparator5 = new System.Windows.Forms.ToolStripSeparator();
			this.cmEasyToEntry = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
			this.cmDictionaryBrowserLight = new System.Windows.Forms.ToolStripMenuItem();
			this.cmLVDictionary = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStripSeparator6 = new System.Windows.Forms.ToolStripSeparator();
			this.cmFontSettings = new System.Windows.Forms.ToolStripMenuItem();
			this.tabViewer = new System.Windows.Forms.TabControl();
			this.tabPageTarget = new System.Windows.Forms.TabPage();
			this.txTarget_ = new System.Windows.Forms.TextBox();
			this.tabPageSideBySide = new System.Windows.Forms.TabPage();
			this.webViewSideBySide = new System.Windows.Forms.WebBrowser();
			this.tabPageInterlinear = new System.Windows.Forms.TabPage();
			this.webViewInterlinear = new System.Windows.Forms.WebBrowser();
			this.imageTabs = new System.Windows.Forms.ImageList(this.components);
			this.styleNameWatcher = new DalleTia.Controls.StyleNameWatcher(this.components);
			this.fontWatcher = new DalleTia.Controls.FontWatcher(this.components);
			this.guidanceExecutor = new DalleTia.Guidance.GuidanceExecutor(this.components);
			this.bindingSentences = new System.Windows.Forms.BindingSource(this.components);
			this.toolStrip.SuspendLayout();
			this.toolStripContainer.BottomToolStripPanel.SuspendLayout();
			this.toolStripContainer.ContentPanel.SuspendLayout();
			this.toolStripContainer.TopToolStripPanel.SuspendLayout();
			this.toolStripContainer.SuspendLayout();
			this.statusStrip.SuspendLayout();
			this.contextMenu.SuspendLayout();
			this.tabViewer.SuspendLayout();
			this.tabPageTarget.SuspendLayout();
			this.tabPageSideBySide.SuspendLayout();
			this.tabPageInterlinear.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.bindingSentences)).BeginInit();
			this.SuspendLayout();
			// 
			// toolStrip
			// 
			this.toolStrip.Dock = System.Windows.Forms.DockStyle.None;
			this.toolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
			this.toolStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btLanguagePair,
            this.btTranslateStyle,
            this.btHelp,
            this.btNavi,
            this.toolStripSeparator3,
            this.btTranslate,
            this.btStopTranslation,
            this.btPrintEtc,
            this.btLoadEditor,
            this.toolStripSeparator4,
            this.btLookup,
            this.toolStripSeparator9,
            this.btMenuCharacterSize});
			this.toolStrip.Location = new System.Drawing.Point(0, 0);
			this.toolStrip.Name = "toolStrip";
			this.toolStrip.Size = new System.Drawing.Size(492, 25);
			this.toolStrip.Stretch = true;
			this.toolStrip.TabIndex = 0;
			// 
			// btLanguagePair
			// 
			this.btLanguagePair.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.btLanguagePair.Image = ((System.Drawing.Image)(resources.GetObject("btLanguagePair.Image")));
			this.btLanguagePair.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.btLanguagePair.Name = "btLanguagePair";
			this.btLanguagePair.Size = new System.Drawing.Size(29, 22);
			this.btLanguagePair.MouseLeave += new System.EventHandler(this.Control_MouseLeave);
			this.btLanguagePair.MouseEnter += new System.EventHandler(this.Control_MouseEnter);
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
			this.btTranslateStyle.Size = new System.Drawing.Size(42, 22);
			this.btTranslateStyle.Text = "一般";
			this.btTranslateStyle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.btTranslateStyle.ToolTipText = "翻訳スタイルの選択";
			this.btTranslateStyle.MouseLeave += new System.EventHandler(this.Control_MouseLeave);
			this.btTranslateStyle.MouseEnter += new System.EventHandler(this.Control_MouseEnter);
			// 
			// toolStripSeparator13
			// 
			this.toolStripSeparator13.Name = "toolStripSeparator13";
			this.toolStripSeparator13.Size = new System.Drawing.Size(182, 6);
			// 
			// miStyle_StyleManager
			// 
			this.miStyle_StyleManager.Name = "miStyle_StyleManager";
			this.miStyle_StyleManager.Size = new System.Drawing.Size(185, 22);
			this.miStyle_StyleManager.Text = "翻訳スタイルの編集(&S)...";
			this.miStyle_StyleManager.Click += new System.EventHandler(this.Style_StyleManager_Click);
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
			this.btHelp.Size = new System.Drawing.Size(29, 22);
			this.btHelp.Text = "ヘルプ";
			this.btHelp.Visible = false;
			// 
			// miHelp
			// 
			this.miHelp.Image = ((System.Drawing.Image)(resources.GetObject("miHelp.Image")));
			this.miHelp.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.miHelp.Name = "miHelp";
			this.miHelp.ShortcutKeys = System.Windows.Forms.Keys.F1;
			this.miHelp.Size = new System.Drawing.Size(161, 22);
			this.miHelp.Text = "ヘルプ(&H)...";
			this.miHelp.Click += new System.EventHandler(this.miHelp_Click);
			// 
			// miAbout
			// 
			this.miAbout.Name = "miAbout";
			this.miAbout.Size = new System.Drawing.Size(161, 22);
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
			this.btNavi.Size = new System.Drawing.Size(23, 22);
			this.btNavi.Text = "コリャ英和！ナビ";
			this.btNavi.ToolTipText = "コリャ英和！ナビ";
			this.btNavi.Visible = false;
			this.btNavi.Click += new System.EventHandler(this.btNavi_Click);
			// 
			// toolStripSeparator3
			// 
			this.toolStripSeparator3.Name = "toolStripSeparator3";
			this.toolStripSeparator3.Size = new System.Drawing.Size(6, 25);
			// 
			// btTranslate
			// 
			this.btTranslate.Image = ((System.Drawing.Image)(resources.GetObject("btTranslate.Image")));
			this.btTranslate.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.btTranslate.Name = "btTranslate";
			this.btTranslate.Size = new System.Drawing.Size(49, 22);
			this.btTranslate.Text = "翻訳";
			this.btTranslate.MouseLeave += new System.EventHandler(this.Control_MouseLeave);
			this.btTranslate.MouseEnter += new System.EventHandler(this.Control_MouseEnter);
			this.btTranslate.Click += new System.EventHandler(this.btTranslate_Click);
			// 
			// btStopTranslation
			// 
			this.btStopTranslation.Image = ((System.Drawing.Image)(resources.GetObject("btStopTranslation.Image")));
			this.btStopTranslation.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.btStopTranslation.Name = "btStopTranslation";
			this.btStopTranslation.Size = new System.Drawing.Size(49, 22);
			this.btStopTranslation.Text = "中止";
			this.btStopTranslation.Visible = false;
			this.btStopTranslation.Click += new System.EventHandler(this.btStopTranslation_Click);
			// 
			// btPrintEtc
			// 
			this.btPrintEtc.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
			this.btPrintEtc.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.btPrintEtc.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.miPrint,
            this.miPreview,
            this.toolStripSeparator1,
            this.miPrinterSettings});
			this.btPrintEtc.Image = ((System.Drawing.Image)(resources.GetObject("btPrintEtc.Image")));
			this.btPrintEtc.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.btPrintEtc.Name = "btPrintEtc";
			this.btPrintEtc.Size = new System.Drawing.Size(29, 22);
			this.btPrintEtc.Text = "印刷関連";
			this.btPrintEtc.Visible = false;
			this.btPrintEtc.DropDownOpening += new System.EventHandler(this.btPrintEtc_DropDownOpening);
			// 
			// miPrint
			// 
			this.miPrint.Image = ((System.Drawing.Image)(resources.GetObject("miPrint.Image")));
			this.miPrint.Name = "miPrint";
			this.miPrint.Size = new System.Drawing.Size(160, 22);
			this.miPrint.Text = "印刷(&P)...";
			this.miPrint.Click += new System.EventHandler(this.miPrint_Click);
			// 
			// miPreview
			// 
			this.miPreview.Image = ((System.Drawing.Image)(resources.GetObject("miPreview.Image")));
			this.miPreview.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.miPreview.Name = "miPreview";
			this.miPreview.Size = new System.Drawing.Size(160, 22);
			this.miPreview.Text = "印刷プレビュー(&V)...";
			this.miPreview.Click += new System.EventHandler(this.miPreview_Click);
			// 
			// toolStripSeparator1
			// 
			this.toolStripSeparator1.Name = "toolStripSeparator1";
			this.toolStripSeparator1.Size = new System.Drawing.Size(157, 6);
			// 
			// miPrinterSettings
			// 
			this.miPrinterSettings.Name = "miPrinterSettings";
			this.miPrinterSettings.Size = new System.Drawing.Size(160, 22);
			this.miPrinterSettings.Text = "ページ設定(&T)...";
			this.miPrinterSettings.Click += new System.EventHandler(this.miPrinterSettings_Click);
			// 
			// btLoadEditor
			// 
			this.btLoadEditor.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
			this.btLoadEditor.Image = ((System.Drawing.Image)(resources.GetObject("btLoadEditor.Image")));
			this.btLoadEditor.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.btLoadEditor.Name = "btLoadEditor";
			this.btLoadEditor.Size = new System.Drawing.Size(117, 22);
			this.btLoadEditor.Text = "翻訳エディタへ転送";
			this.btLoadEditor.Click += new System.EventHandler(this.btLoadEditor_Click);
			// 
			// toolStripSeparator4
			// 
			this.toolStripSeparator4.Name = "toolStripSeparator4";
			this.toolStripSeparator4.Size = new System.Drawing.Size(6, 25);
			// 
			// btLookup
			// 
			this.btLookup.Image = ((System.Drawing.Image)(resources.GetObject("btLookup.Image")));
			this.btLookup.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.btLookup.Name = "btLookup";
			this.btLookup.Size = new System.Drawing.Size(49, 22);
			this.btLookup.Text = "辞書";
			this.btLookup.ToolTipText = "辞書引き";
			this.btLookup.Visible = false;
			this.btLookup.Click += new System.EventHandler(this.cmDictionaryBrowserLight_Click);
			// 
			// toolStripSeparator9
			// 
			this.toolStripSeparator9.Name = "toolStripSeparator9";
			this.toolStripSeparator9.Size = new System.Drawing.Size(6, 25);
			this.toolStripSeparator9.Visible = false;
			// 
			// btMenuCharacterSize
			// 
			this.btMenuCharacterSize.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.btMenuCharacterSize.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btFontSettingLarge,
            this.btFontSettingSmall,
            this.toolStripSeparator7,
            this.btFontSettingReset,
            this.toolStripSeparator8,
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
			this.btFontSettingLarge.Size = new System.Drawing.Size(165, 22);
			this.btFontSettingLarge.Text = "文字サイズを大きく";
			this.btFontSettingLarge.Click += new System.EventHandler(this.btFontSettingLarge_Click);
			// 
			// btFontSettingSmall
			// 
			this.btFontSettingSmall.Name = "btFontSettingSmall";
			this.btFontSettingSmall.Size = new System.Drawing.Size(165, 22);
			this.btFontSettingSmall.Text = "文字サイズを小さく";
			this.btFontSettingSmall.Click += new System.EventHandler(this.btFontSettingSmall_Click);
			// 
			// toolStripSeparator7
			// 
			this.toolStripSeparator7.Name = "toolStripSeparator7";
			this.toolStripSeparator7.Size = new System.Drawing.Size(162, 6);
			// 
			// btFontSettingReset
			// 
			this.btFontSettingReset.Name = "btFontSettingReset";
			this.btFontSettingReset.Size = new System.Drawing.Size(165, 22);
			this.btFontSettingReset.Text = "文字サイズのリセット";
			this.btFontSettingReset.Click += new System.EventHandler(this.btFontSettingReset_Click);
			// 
			// toolStripSeparator8
			// 
			this.toolStripSeparator8.Name = "toolStripSeparator8";
			this.toolStripSeparator8.Size = new System.Drawing.Size(162, 6);
			// 
			// btFontSettings
			// 
			this.btFontSettings.Name = "btFontSettings";
			this.btFontSettings.Size = new System.Drawing.Size(165, 22);
			this.btFontSettings.Text = "フォントの設定...";
			this.btFontSettings.Click += new System.EventHandler(this.cmFontSettings_Click);
			// 
			// toolStripContainer.BottomToolStripPanel
			// 
			this.toolStripContainer.BottomToolStripPanel.Controls.Add(this.statusStrip);
			// 
			// toolStripContainer.ContentPanel
			// 
			this.toolStripContainer.ContentPanel.Controls.Add(this.txSource);
			this.toolStripContainer.ContentPanel.Controls.Add(this.txTarget);
			this.toolStripContainer.ContentPanel.Controls.Add(this.tabViewer);
			this.toolStripContainer.ContentPanel.Padding = new System.Windows.Forms.Padding(2, 2, 0, 0);
			this.toolStripContainer.ContentPanel.Size = new System.Drawing.Size(492, 319);
			this.toolStripContainer.Dock = System.Windows.Forms.DockStyle.Fill;
			this.toolStripContainer.LeftToolStripPanelVisible = false;
			this.toolStripContainer.Location = new System.Drawing.Point(0, 0);
			this.toolStripContainer.Name = "toolStripContainer";
			this.toolStripContainer.RightToolStripPanelVisible = false;
			this.toolStripContainer.Size = new System.Drawing.Size(492, 366);
			this.toolStripContainer.TabIndex = 1;
			// 
			// toolStripContainer.TopToolStripPanel
			// 
			this.toolStripContainer.TopToolStripPanel.Controls.Add(this.toolStrip);
			// 
			// statusStrip
			// 
			this.statusStrip.Dock = System.Windows.Forms.DockStyle.None;
			this.statusStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.progressTranslation});
			this.statusStrip.Location = new System.Drawing.Point(0, 0);
			this.statusStrip.Name = "statusStrip";
			this.statusStrip.Size = new System.Drawing.Size(492, 22);
			this.statusStrip.TabIndex = 0;
			// 
			// progressTranslation
			// 
			this.progressTranslation.AutoSize = false;
			this.progressTranslation.Name = "progressTranslation";
			this.progressTranslation.Size = new System.Drawing.Size(100, 16);
			this.progressTranslation.Step = 1;
			this.progressTranslation.Visible = false;
			// 
			// txSource
			// 
			this.txSource.Location = new System.Drawing.Point(12, 14);
			this.txSource.Name = "txSource";
			this.txSource.Size = new System.Drawing.Size(100, 19);
			this.txSource.TabIndex = 1;
			this.txSource.Visible = false;
			// 
			// txTarget
			// 
			this.txTarget.BackColor = System.Drawing.SystemColors.Window;
			this.txTarget.ContextMenuStrip = this.contextMenu;
			this.txTarget.Dock = System.Windows.Forms.DockStyle.Fill;
			this.txTarget.Location = new System.Drawing.Point(2, 2);
			this.txTarget.Multiline = true;
			this.txTarget.Name = "txTarget";
			this.txTarget.ReadOnly = true;
			this.txTarget.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
			this.txTarget.Size = new System.Drawing.Size(490, 317);
			this.txTarget.TabIndex = 2;
			this.txTarget.MouseLeave += new System.EventHandler(this.Control_MouseLeave);
			this.txTarget.KeyDown += new System.Windows.Forms.KeyEventHandler(this.TextBox_KeyDown);
			this.txTarget.MouseEnter += new System.EventHandler(this.Control_MouseEnter);
			// 
			// contextMenu
			// 
			this.contextMenu.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.cmUndo,
            this.cmSeparator,
            this.cmCut,
            this.cmCopy,
            this.cmPaste,
            this.cmSelectAll,
            this.toolStripSeparator5,
            this.cmEasyToEntry,
            this.toolStripSeparator2,
            this.cmDictionaryBrowserLight,
            this.cmLVDictionary,
            this.toolStripSeparator6,
            this.cmFontSettings});
			this.contextMenu.Name = "contextMenu";
			this.contextMenu.Size = new System.Drawing.Size(188, 226);
			this.contextMenu.Opening += new System.ComponentModel.CancelEventHandler(this.contextMenu_Opening);
			// 
			// cmUndo
			// 
			this.cmUndo.Name = "cmUndo";
			this.cmUndo.Size = new System.Drawing.Size(187, 22);
			this.cmUndo.Text = "元に戻す(&U)";
			this.cmUndo.Click += new System.EventHandler(this.cmUndo_Click);
			// 
			// cmSeparator
			// 
			this.cmSeparator.Name = "cmSeparator";
			this.cmSeparator.Size = new System.Drawing.Size(184, 6);
			// 
			// cmCut
			// 
			this.cmCut.Name = "cmCut";
			this.cmCut.Size = new System.Drawing.Size(187, 22);
			this.cmCut.Text = "切り取り(&T)";
			this.cmCut.Click += new System.EventHandler(this.cmCut_Click);
			// 
			// cmCopy
			// 
			this.cmCopy.Name = "cmCopy";
			this.cmCopy.Size = new System.Drawing.Size(187, 22);
			this.cmCopy.Text = "コピー(&C)";
			this.cmCopy.Click += new System.EventHandler(this.cmCopy_Click);
			// 
			// cmPaste
			// 
			this.cmPaste.Name = "cmPaste";
			this.cmPaste.Size = new System.Drawing.Size(187, 22);
			this.cmPaste.Text = "貼り付け(&P)";
			this.cmPaste.Click += new System.EventHandler(this.cmPaste_Click);
			// 
			// cmSelectAll
			// 
			this.cmSelectAll.Name = "cmSelectAll";
			this.cmSelectAll.Size = new System.Drawing.Size(187, 22);
			this.cmSelectAll.Text = "すべて選択(&A)";
			this.cmSelectAll.Click += new System.EventHandler(this.cmSelectAll_Click);
			// 
			// toolStripSeparator5
			// 
			this.toolStripSeparator5.Name = "toolStripSeparator5";
			this.toolStripSeparator5.Size = new System.Drawing.Size(184, 6);
			this.toolStripSeparator5.Visible = false;
			// 
			// cmEasyToEntry
			// 
			this.cmEasyToEntry.Name = "cmEasyToEntry";
			this.cmEasyToEntry.Size = new System.Drawing.Size(187, 22);
			this.cmEasyToEntry.Text = "簡単ユーザ辞書登録(&E)";
			this.cmEasyToEntry.Visible = false;
			this.cmEasyToEntry.Click += new System.EventHandler(this.cmEasyToEntry_Click);
			// 
			// toolStripSeparator2
			// 
			this.toolStripSeparator2.Name = "toolStripSeparator2";
			this.toolStripSeparator2.Size = new System.Drawing.Size(184, 6);
			this.toolStripSeparator2.Visible = false;
			// 
			// cmDictionaryBrowserLight
			// 
			this.cmDictionaryBrowserLight.Name = "cmDictionaryBrowserLight";
			this.cmDictionaryBrowserLight.Size = new System.Drawing.Size(187, 22);
			this.cmDictionaryBrowserLight.Text = "辞書ビューワ(&D)";
			this.cmDictionaryBrowserLight.Visible = false;
			this.cmDictionaryBrowserLight.Click += new System.EventHandler(this.cmDictionaryBrowserLight_Click);
			// 
			// cmLVDictionary
			// 
			this.cmLVDictionary.Name = "cmLVDictionary";
			this.cmLVDictionary.Size = new System.Drawing.Size(187, 22);
			this.cmLVDictionary.Text = "DalleTia電子辞典(&L)";
			this.cmLVDictionary.Visible = false;
			this.cmLVDictionary.Click += new System.EventHandler(this.cmLVDictionary_Click);
			// 
			// toolStripSeparator6
			// 
			this.toolStripSeparator6.Name = "toolStripSeparator6";
			this.toolStripSeparator6.Size = new System.Drawing.Size(184, 6);
			// 
			// cmFontSettings
			// 
			this.cmFontSettings.Name = "cmFontSettings";
			this.cmFontSettings.Size = new System.Drawing.Size(187, 22);
			this.cmFontSettings.Text = "フォントの設定(&F)";
			this.cmFontSettings.Click += new System.EventHandler(this.cmFontSettings_Click);
			// 
			// tabViewer
			// 
			this.tabViewer.Controls.Add(this.tabPageTarget);
			this.tabViewer.Controls.Add(this.tabPageSideBySide);
			this.tabViewer.Controls.Add(this.tabPageInterlinear);
			this.tabViewer.ImageList = this.imageTabs;
			this.tabViewer.Location = new System.Drawing.Point(289, 145);
			this.tabViewer.Name = "tabViewer";
			this.tabViewer.SelectedIndex = 0;
			this.tabViewer.Size = new System.Drawing.Size(203, 174);
			this.tabViewer.TabIndex = 3;
			this.tabViewer.Visible = false;
			this.tabViewer.MouseLeave += new System.EventHandler(this.Control_MouseLeave);
			this.tabViewer.SelectedIndexChanged += new System.EventHandler(this.tabViewer_SelectedIndexChanged);
			this.tabViewer.MouseEnter += new System.EventHandler(this.Control_MouseEnter);
			// 
			// tabPageTarget
			// 
			this.tabPageTarget.Controls.Add(this.txTarget_);
			this.tabPageTarget.ImageIndex = 1;
			this.tabPageTarget.Location = new System.Drawing.Point(4, 23);
			this.tabPageTarget.Name = "tabPageTarget";
			this.tabPageTarget.Padding = new System.Windows.Forms.Padding(3);
			this.tabPageTarget.Size = new System.Drawing.Size(195, 147);
			this.tabPageTarget.TabIndex = 1;
			this.tabPageTarget.Text = "訳文のみ";
			this.tabPageTarget.UseVisualStyleBackColor = true;
			// 
			// txTarget_
			// 
			this.txTarget_.BackColor = System.Drawing.SystemColors.Window;
			this.txTarget_.ContextMenuStrip = this.contextMenu;
			this.txTarget_.Dock = System.Windows.Forms.DockStyle.Fill;
			this.txTarget_.Location = new System.Drawing.Point(3, 3);
			this.txTarget_.Multiline = true;
			this.txTarget_.Name = "txTarget_";
			this.txTarget_.ReadOnly = true;
			this.txTarget_.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
			this.txTarget_.Size = new System.Drawing.Size(189, 141);
			this.txTarget_.TabIndex = 0;
			this.txTarget_.MouseLeave += new System.EventHandler(this.Control_MouseLeave);
			this.txTarget_.KeyDown += new System.Windows.Forms.KeyEventHandler(this.TextBox_KeyDown);
			this.txTarget_.MouseEnter += new System.EventHandler(this.Control_MouseEnter);
			// 
			// tabPageSideBySide
			// 
			this.tabPageSideBySide.Controls.Add(this.webViewSideBySide);
			this.tabPageSideBySide.ImageIndex = 2;
			this.tabPageSideBySide.Location = new System.Drawing.Point(4, 23);
			this.tabPageSideBySide.Name = "tabPageSideBySide";
			this.tabPageSideBySide.Padding = new System.Windows.Forms.Padding(3);
			this.tabPageSideBySide.Size = new System.Drawing.Size(195, 147);
			this.tabPageSideBySide.TabIndex = 2;
			this.tabPageSideBySide.Text = "左右対訳";
			this.tabPageSideBySide.UseVisualStyleBackColor = true;
			// 
			// webViewSideBySide
			// 
			this.webViewSideBySide.AllowWebBrowserDrop = false;
			this.webViewSideBySide.ContextMenuStrip = this.contextMenu;
			this.webViewSideBySide.Dock = System.Windows.Forms.DockStyle.Fill;
			this.webViewSideBySide.IsWebBrowserContextMenuEnabled = false;
			this.webViewSideBySide.Location = new System.Drawing.Point(3, 3);
			this.webViewSideBySide.MinimumSize = new System.Drawing.Size(20, 20);
			this.webViewSideBySide.Name = "webViewSideBySide";
			this.webViewSideBySide.Size = new System.Drawing.Size(189, 141);
			this.webViewSideBySide.TabIndex = 2;
			this.webViewSideBySide.Url = new System.Uri("", System.UriKind.Relative);
			this.webViewSideBySide.WebBrowserShortcutsEnabled = false;
			this.webViewSideBySide.Navigating += new System.Windows.Forms.WebBrowserNavigatingEventHandler(this.webView_Navigating);
			this.webViewSideBySide.PreviewKeyDown += new System.Windows.Forms.PreviewKeyDownEventHandler(this.webBrowser_PreviewKeyDown);
			this.webViewSideBySide.DocumentCompleted += new System.Windows.Forms.WebBrowserDocumentCompletedEventHandler(this.webView_DocumentCompleted);
			// 
			// tabPageInterlinear
			// 
			this.tabPageInterlinear.Controls.Add(this.webViewInterlinear);
			this.tabPageInterlinear.ImageIndex = 3;
			this.tabPageInterlinear.Location = new System.Drawing.Point(4, 23);
			this.tabPageInterlinear.Name = "tabPageInterlinear";
			this.tabPageInterlinear.Size = new System.Drawing.Size(195, 147);
			this.tabPageInterlinear.TabIndex = 3;
			this.tabPageInterlinear.Text = "上下対訳";
			this.tabPageInterlinear.UseVisualStyleBackColor = true;
			// 
			// webViewInterlinear
			// 
			this.webViewInterlinear.AllowWebBrowserDrop = false;
			this.webViewInterlinear.ContextMenuStrip = this.contextMenu;
			this.webViewInterlinear.Dock = System.Windows.Forms.DockStyle.Fill;
			this.webViewInterlinear.IsWebBrowserContextMenuEnabled = false;
			this.webViewInterlinear.Location = new System.Drawing.Point(0, 0);
			this.webViewInterlinear.MinimumSize = new System.Drawing.Size(20, 20);
			this.webViewInterlinear.Name = "webViewInterlinear";
			this.webViewInterlinear.Size = new System.Drawing.Size(195, 147);
			this.webViewInterlinear.TabIndex = 0;
			this.webViewInterlinear.WebBrowserShortcutsEnabled = false;
			this.webViewInterlinear.Navigating += new System.Windows.Forms.WebBrowserNavigatingEventHandler(this.webView_Navigating);
			this.webViewInterlinear.PreviewKeyDown += new System.Windows.Forms.PreviewKeyDownEventHandler(this.webBrowser_PreviewKeyDown);
			this.webViewInterlinear.DocumentCompleted += new System.Windows.Forms.WebBrowserDocumentCompletedEventHandler(this.webView_DocumentCompleted);
			// 
			// imageTabs
			// 
			this.imageTabs.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageTabs.ImageStream")));
			this.imageTabs.TransparentColor = System.Drawing.Color.Magenta;
			this.imageTabs.Images.SetKeyName(0, "Source.bmp");
			this.imageTabs.Images.SetKeyName(1, "Target.bmp");
			this.imageTabs.Images.SetKeyName(2, "SideBySide.bmp");
			this.imageTabs.Images.SetKeyName(3, "Interlinear.bmp");
			// 
			// styleNameWatcher
			// 
			this.styleNameWatcher.RegChangeNotifyFilter = DalleTia.Controls.RegChangeNotifyFilter.RegChangeAttribute;
			this.styleNameWatcher.WatchRegistryKey = "HKEY_CURRENT_USER\\Software\\DalleTia_Corp\\KoryaV14\\CommonPreferences\\Translation " +
				"Engine\\Korya2013 E to J Translation Engine 14.5\\Name";
			// 
			// fontWatcher
			// 
			this.fontWatcher.RegChangeNotifyFilter = DalleTia.Controls.RegChangeNotifyFilter.RegChangeAttribute;
			this.fontWatcher.WatchRegistryKey = "HKEY_CURRENT_USER\\Software\\DalleTia_Corp\\KoryaV14\\CommonPreferences\\Fonts";
			// 
			// guidanceExecutor
			// 
			this.guidanceExecutor.GuidanceData = null;
			// 
			// bindingSentences
			// 
			this.bindingSentences.DataSource = typeof(Panel.TranslatorAssistantLight.SentenceCollection);
			this.bindingSentences.ListChanged += new System.ComponentModel.ListChangedEventHandler(this.bindingSentences_ListChanged);
			// 
			// TranslationAssistantLightForm
			// 
			this.AllowDrop = true;
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(492, 366);
			this.Controls.Add(this.toolStripContainer);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MinimumSize = new System.Drawing.Size(400, 200);
			this.Name = "TranslationAssistantLightForm";
			this.Text = "翻訳ビューワ";
			this.Load += new System.EventHandler(this.MainForm_Load);
			this.DragDrop += new System.Windows.Forms.DragEventHandler(this.MainForm_DragDrop);
			this.DragEnter += new System.Windows.Forms.DragEventHandler(this.MainForm_DragEnter);
			this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.MainForm_FormClosing);
			this.Resize += new System.EventHandler(this.MainForm_Resize);
			this.toolStrip.ResumeLayout(false);
			this.toolStrip.PerformLayout();
			this.toolStripContainer.BottomToolStripPanel.ResumeLayout(false);
			this.toolStripContainer.BottomToolStripPanel.PerformLayout();
			this.toolStripContainer.ContentPanel.ResumeLayout(false);
			this.toolStripContainer.ContentPanel.PerformLayout();
			this.toolStripContainer.TopToolStripPanel.ResumeLayout(false);
			this.toolStripContainer.TopToolStripPanel.PerformLayout();
			this.toolStripContainer.ResumeLayout(false);
			this.toolStripContainer.PerformLayout();
			this.statusStrip.ResumeLayout(false);
			this.statusStrip.PerformLayout();
			this.contextMenu.ResumeLayout(false);
			this.tabViewer.ResumeLayout(false);
			this.tabPageTarget.ResumeLayout(false);
			this.tabPageTarget.PerformLayout();
			this.tabPageSideBySide.ResumeLayout(false);
			this.tabPageInterlinear.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.bindingSentences)).EndInit();
			this.ResumeLayout(false);

		}

		#endregion

		private System.Windows.Forms.ToolStrip toolStrip;
		private System.Windows.Forms.ToolStripDropDownButton btLanguagePair;
		private System.Windows.Forms.ToolStripDropDownButton btTranslateStyle;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator13;
		private System.Windows.Forms.ToolStripMenuItem miStyle_StyleManager;
		private System.Windows.Forms.ToolStripButton btNavi;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator3;
		private System.Windows.Forms.ToolStripContainer toolStripContainer;
		private System.Windows.Forms.WebBrowser webViewSideBySide;
		private System.Windows.Forms.TabControl tabViewer;
		private System.Windows.Forms.TabPage tabPageTarget;
		private System.Windows.Forms.TabPage tabPageSideBySide;
		private System.Windows.Forms.TextBox txTarget_;
		private System.Windows.Forms.ToolStripButton btTranslate;
		private System.Windows.Forms.ImageList imageTabs;
		private System.Windows.Forms.BindingSource bindingSentences;
		private System.Windows.Forms.StatusStrip statusStrip;
		private System.Windows.Forms.ToolStripProgressBar progressTranslation;
		private System.Windows.Forms.ToolStripButton btStopTranslation;
		private System.Windows.Forms.TabPage tabPageInterlinear;
		private System.Windows.Forms.WebBrowser webViewInterlinear;
		private System.Windows.Forms.ToolStripDropDownButton btPrintEtc;
		private System.Windows.Forms.ToolStripMenuItem miPrint;
		private System.Windows.Forms.ToolStripMenuItem miPreview;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
		private System.Windows.Forms.ToolStripMenuItem miPrinterSettings;
		private System.Windows.Forms.ContextMenuStrip contextMenu;
		private System.Windows.Forms.ToolStripMenuItem cmCopy;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator5;
		private System.Windows.Forms.ToolStripMenuItem cmEasyToEntry;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator6;
		private System.Windows.Forms.ToolStripMenuItem cmFontSettings;
		private System.Windows.Forms.ToolStripMenuItem cmDictionaryBrowserLight;
		private System.Windows.Forms.ToolStripMenuItem cmLVDictionary;
		private System.Windows.Forms.ToolStripMenuItem cmUndo;
		private System.Windows.Forms.ToolStripSeparator cmSeparator;
		private System.Windows.Forms.ToolStripMenuItem cmCut;
		private System.Windows.Forms.ToolStripMenuItem cmPaste;
		private System.Windows.Forms.ToolStripMenuItem cmSelectAll;
		private System.Windows.Forms.ToolStripButton btLoadEditor;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator4;
		private System.Windows.Forms.ToolStripDropDownButton btHelp;
		private System.Windows.Forms.ToolStripMenuItem miHelp;
		private System.Windows.Forms.ToolStripMenuItem miAbout;
		private DalleTia.Controls.StyleNameWatcher styleNameWatcher;
		private DalleTia.Controls.FontWatcher fontWatcher;
		private DalleTia.Guidance.GuidanceExecutor guidanceExecutor;
		private System.Windows.Forms.ToolStripButton btLookup;
		private System.Windows.Forms.ToolStripDropDownButton btMenuCharacterSize;
		private System.Windows.Forms.ToolStripMenuItem btFontSettingLarge;
		private System.Windows.Forms.ToolStripMenuItem btFontSettingSmall;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator7;
		private System.Windows.Forms.ToolStripMenuItem btFontSettingReset;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator8;
		private System.Windows.Forms.ToolStripMenuItem btFontSettings;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator9;
		private System.Windows.Forms.TextBox txSource;
		private System.Windows.Forms.TextBox txTarget;
	}
}
