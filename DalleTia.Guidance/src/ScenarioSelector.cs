/*
 * Modal dialog that lists scenario titles as links in a WebBrowser control and records the one the
 * user clicks. Each link is a scenario: URL carrying the scenario's index. The Navigating handler
 * catches these links, stores the matching Scenario in CurrentScenario, sets DialogResult to OK to
 * close the dialog, and cancels the browser navigation. Navigating is hooked only after the
 * generated page has finished loading, and both browser handlers are removed when the form closes.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace DalleTia.Guidance {
	/// <summary>
	/// Summary description for ScenarioSelector.
	/// </summary>
	public class ScenarioSelector : System.Windows.Forms.Form {
		private const string kGuideScheme = "scenario";
		
		private System.Windows.Forms.Button buttonCancel;
		private System.Windows.Forms.WebBrowser webSelector;
		private System.Windows.Forms.Label labelFormTitle;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		
		private ScenarioCollection fScenarios;
		private Scenario fCurrentScenario;

        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if (components != null) 
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }		
        
		#region Windows Form Designer generated code

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ScenarioSelector));
			this.buttonCancel = new System.Windows.Forms.Button();
			this.webSelector = new System.Windows.Forms.WebBrowser();
			this.labelFormTitle = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// buttonCancel
			// 
			this.buttonCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.buttonCancel.Image = ((System.Drawing.Image)(resources.GetObject("buttonCancel.Image")));
			this.buttonCancel.Location = new System.Drawing.Point(221, 155);
			this.buttonCancel.Name = "buttonCancel";
			this.buttonCancel.Size = new System.Drawing.Size(64, 26);
			this.buttonCancel.TabIndex = 0;
			this.buttonCancel.Text = "閉じる";
			this.buttonCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
			this.buttonCancel.UseVisualStyleBackColor = true;
			this.buttonCancel.Click += new System.EventHandler(this.buttonCancel_Click);
			// 
			// webSelector
			// 
			this.webSelector.AllowWebBrowserDrop = false;
			this.webSelector.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.webSelector.IsWebBrowserContextMenuEnabled = false;
			this.webSelector.Location = new System.Drawing.Point(0, 22);
			this.webSelector.MinimumSize = new System.Drawing.Size(20, 20);
			this.webSelector.Name = "webSelector";
			this.webSelector.Size = new System.Drawing.Size(303, 129);
			this.webSelector.TabIndex = 1;
			// 
			// labelFormTitle
			// 
			this.labelFormTitle.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.labelFormTitle.Font = new System.Drawing.Font("MS UI Gothic", 14.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
			this.labelFormTitle.Image = ((System.Drawing.Image)(resources.GetObject("labelFormTitle.Image")));
			this.labelFormTitle.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.labelFormTitle.Location = new System.Drawing.Point(0, 0);
			this.labelFormTitle.Name = "labelFormTitle";
			this.labelFormTitle.Size = new System.Drawing.Size(303, 19);
			this.labelFormTitle.TabIndex = 2;
			// 
			// ScenarioSelector
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(245)))), ((int)(((byte)(223)))));
			this.ClientSize = new System.Drawing.Size(302, 184);
			this.Controls.Add(this.webSelector);
			this.Controls.Add(this.buttonCancel);
			this.Controls.Add(this.labelFormTitle);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MinimizeBox = false;
			this.MinimumSize = new System.Drawing.Size(200, 200);
			this.Name = "ScenarioSelector";
			this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
			this.Text = "コリャ英和！ナビ";
			this.TopMost = true;
			this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.form_FormClosed);
			this.Load += new System.EventHandler(this.form_Load);
			this.ResumeLayout(false);

		}
		#endregion

		public ScenarioSelector(ScenarioCollection scenarios) {
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			fScenarios = scenarios;
			fCurrentScenario = null;
		}
		

		/// <summary>
		/// Null until a link is chosen. This form does not reset it when it is shown again.
		/// </summary>
		public Scenario CurrentScenario {
			get { return fCurrentScenario; }
		}
		
		private string MakeMenuHtml(ScenarioCollection scenarios) {
			System.Text.StringBuilder buf = new System.Text.StringBuilder(1024);
			
			buf.Append("<html><head><style>body{margin:4;overflow:auto;}</style></head>");
			buf.Append("<body bgcolor=\'#FFF5DF\'>");
			buf.Append("<table width=\'100%\' border=\'0\' cellpadding=\'0\' cellspacing=\'0\'>");
			// Entries after the first are preceded by a 7-pixel spacer row. The link for entry i
			// is scenario:i, for example scenario:2 for the third title.
			for (int i = 0; i < fScenarios.Count; i++) {
				if (i != 0) {
					buf.Append("<tr><td height=\'7\' /></tr>");
				}
				buf.Append("<tr><td bgcolor=\'#FFEEB9\'>");
				buf.Append("<a href=\"").Append(kGuideScheme).Append(":" + i).Append("\">");
				buf.Append("<b><font size=\'3\'>").Append(fScenarios[i].ScenarioTitle).Append("</font></b>");
				buf.Append("</a>");
				buf.Append("</td></tr>");
			}
			buf.Append("</table>");

			buf.Append("</body></html>");

			return buf.ToString();
		}

		private void buttonCancel_Click(object sender, EventArgs e) {
			this.DialogResult = DialogResult.Cancel;
		}

		private void form_Load(object sender, EventArgs e) {
			if (this.Owner != null) {
				// Centres the dialog on the owner and takes the owner's caption when that caption
				// is not empty.
				this.CenterToParent();
				if (this.Owner.Text.Length > 0) {
					this.Text = Owner.Text;
				}
			}

			webSelector.DocumentText = MakeMenuHtml(fScenarios);
			webSelector.Navigated += new WebBrowserNavigatedEventHandler(webSelector_Navigated);
		}
		
		private void form_FormClosed(object sender, FormClosedEventArgs e) {
			webSelector.Navigated -= new WebBrowserNavigatedEventHandler(webSelector_Navigated);
			webSelector.Navigating -= new WebBrowserNavigatingEventHandler(webSelector_Navigating);
		}

		private void webSelector_Navigated(object sender, WebBrowserNavigatedEventArgs e) {
			webSelector.Navigated -= new WebBrowserNavigatedEventHandler(webSelector_Navigated);
			// Attaching Navigating only after the first completed navigation keeps the load of the
			// generated menu page itself from being intercepted.
			webSelector.Navigating += new WebBrowserNavigatingEventHandler(webSelector_Navigating);
		}

		private void webSelector_Navigating(object sender, WebBrowserNavigatingEventArgs e) {
			// Links with any other scheme are not cancelled and navigate normally.
			if (e.Url.Scheme == kGuideScheme) {
				// リンク先が scenario: スキームなら該当するシナリオを選択する
				int scenarioIndex = -1;
				try {
					// For scenario:2 the AbsolutePath is "2". A non-numeric path throws and is
					// swallowed, leaving the dialog open with no new choice.
					scenarioIndex = Convert.ToInt32(e.Url.AbsolutePath);
					this.fCurrentScenario = fScenarios[scenarioIndex];
					this.DialogResult = DialogResult.OK;
				} catch {
				}

				// 通常の遷移処理はキャンセルする
				e.Cancel = true;
			}
		}
	}
}
