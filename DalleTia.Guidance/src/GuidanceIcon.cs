/*
 * Floating, borderless, top-most caption window that sits just above a target Control or
 * ToolStripItem. It paints one of two label bitmaps or the guidance icon on a magenta background,
 * which the transparency key makes see-through. It must be shown with an owner: Load subscribes to
 * the owner's move, resize, visibility and activation events, and FormClosing unsubscribes them.
 * The layout events re-run LayoutForm, which follows the target while the owner is the active form
 * and otherwise shrinks the window to zero size. Owner activation shows the window and
 * deactivation hides it.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Reflection;

namespace DalleTia.Guidance {
	/// <summary>
	/// Summary description for GuidanceIcon.
	/// </summary>
	public class GuidanceIcon : System.Windows.Forms.Form {
		private const int kIconGap = 6;

		/// <summary>
		/// Chooses what GuidanceIcon_Paint draws. Any value other than the two label values draws
		/// the guidance icon resource instead.
		/// </summary>
		private GuidanceIconLabel fLabel = GuidanceIconLabel.giLabelReturn;
		public GuidanceIconLabel IconLabel {
			get { return fLabel; }
			set { fLabel = value; }
		}

		private object fControl;
		/// <summary>
		/// The caption's own size, given back when the target can be followed again.
		/// </summary>
		private Size fIconSize;

		private System.Windows.Forms.Label labelReturnGuidance;
		private System.Windows.Forms.Label labelInputFinished;
		private System.Windows.Forms.ImageList imageLabels;
		
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public GuidanceIcon(object obj) {
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			fControl = obj;
			// Captured after InitializeComponent, so this is the designer size: the 256x20 client
			// area, since the form has no border.
			fIconSize = this.Size;
		}

		#region イベント
		/// <summary>
		/// Needs Owner to be set by the time Load runs. With no owner no events are wired, and the
		/// window is laid out only once, from Shown.
		/// </summary>
		private void AddEvents() {
			if (Owner != null) {
				Owner.LocationChanged += new EventHandler(OwnerForm_PropertyChanged);
				Owner.SizeChanged += new EventHandler(OwnerForm_PropertyChanged);
				Owner.VisibleChanged += new EventHandler(OwnerForm_PropertyChanged);

				Owner.Activated += new EventHandler(OwnerForm_Activated);
				Owner.Deactivate += new EventHandler(OwnerForm_Deactivate);
			}
		}
		
		private void RemoveEvents() {
			if (Owner != null) {
				Owner.LocationChanged -= new EventHandler(OwnerForm_PropertyChanged);
				Owner.SizeChanged -= new EventHandler(OwnerForm_PropertyChanged);
				Owner.VisibleChanged -= new EventHandler(OwnerForm_PropertyChanged);

				Owner.Activated -= new EventHandler(OwnerForm_Activated);
				Owner.Deactivate -= new EventHandler(OwnerForm_Deactivate);
			}
		}


		private void OwnerForm_PropertyChanged(object sender, EventArgs e) {
			// Follows the target only while the owner is the active form. Otherwise
			// LayoutForm(null) finds no bounds and collapses the window to zero size.
			LayoutForm(Form.ActiveForm != null && Form.ActiveForm.Equals(Owner) ? fControl : null);
		}

		private void OwnerForm_Activated(object sender, EventArgs e) {
			this.Visible = true;
		}

		private void OwnerForm_Deactivate(object sender, EventArgs e) {
			this.Visible = false;
		}

		private void GuidanceIcon_Load(object sender, EventArgs e) {
			AddEvents();
		}

		private void GuidanceIcon_FormClosing(object sender, FormClosingEventArgs e) {
			RemoveEvents();
		}

		private void GuidanceIcon_Shown(object sender, EventArgs e) {
			LayoutForm(fControl);
		}
		#endregion
		
		/// <summary>
		/// Worked example: a target whose screen top is 300, with an icon 16 pixels tall, puts the
		/// window's top at 300 - (16 + 6) = 278, aligned with the target's left edge.
		/// </summary>
		private void LayoutForm(object obj) {
			Rectangle controlRect = GetObjectBounds(obj);
			if (!controlRect.IsEmpty) {
				Point iconPoint = controlRect.Location;
				iconPoint.Y -= Properties.Resources.GuidanceIcon.Height + kIconGap;
				this.Location = iconPoint;
				this.Size = fIconSize;
			} else {
				// The location is kept, and only the size collapses until the target is followed
				// again.
				this.Size = new Size();
			}
		}

		private Rectangle GetObjectBounds(object obj) {
			// An empty rectangle comes back when the target is hidden, has no parent or owner, or
			// is of another type. LayoutForm treats that as "not followable".
			if (GetObjectBoolProperty(obj, "Visible")) {
				if (obj is Control) {
					Control aControl = (Control)fControl;
					if (aControl.Parent != null) {
						return aControl.Parent.RectangleToScreen(aControl.Bounds);
					}
				} else if (obj is ToolStripItem) {
					ToolStripItem tsItem = (ToolStripItem)fControl;
					if (tsItem.Owner != null) {
						return tsItem.Owner.RectangleToScreen(tsItem.Bounds);
					}
				}
			}
			
			return new Rectangle();
		}

		/// <summary>
		/// 入力されたオブジェクトの boolean なプロパティの値取得
		/// </summary>
		/// <param name="obj">プロパティを調べたいオブジェクト</param>
		/// <param name="propName">プロパティの名前</param>
		/// <returns>プロパティの値</returns>
		private bool GetObjectBoolProperty(Object obj, string propName) {
			// Returns false for a null object, a missing or non-public property, or a value that
			// is not a bool, because every exception is swallowed.
			bool val = false;
			
			try {
				Type aType = obj.GetType();
				PropertyInfo aProp = aType.GetProperty(propName, BindingFlags.Instance | BindingFlags.Public);

				if (aProp != null) {
					val = (bool)aProp.GetValue(obj, null);
				}
			} catch {
			}

			return val;
		}
		
		private void GuidanceIcon_Paint(object sender, PaintEventArgs e) {
			// A collapsed window draws nothing. Otherwise the transparency-key fill first wipes
			// earlier drawing to see-through, then the chosen image is drawn unscaled at the
			// top-left corner.
			if (!this.Size.IsEmpty) {
				e.Graphics.Clear(this.TransparencyKey);

				if (fLabel == GuidanceIconLabel.giLabelInputFinsh) {
					e.Graphics.DrawImageUnscaled(imageLabels.Images["LabelInputFinished.bmp"], 0, 0);
				} else if (fLabel == GuidanceIconLabel.giLabelReturn) {
					e.Graphics.DrawImageUnscaled(imageLabels.Images["LabelReturnGuidance.bmp"], 0, 0);
				} else {
					e.Graphics.DrawIcon(DalleTia.Guidance.Properties.Resources.GuidanceIcon, 0, 0);
				}
			}
		}
		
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
		private void InitializeComponent() {
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(GuidanceIcon));
			this.labelReturnGuidance = new System.Windows.Forms.Label();
			this.labelInputFinished = new System.Windows.Forms.Label();
			this.imageLabels = new System.Windows.Forms.ImageList(this.components);
			this.SuspendLayout();
			// 
			// labelReturnGuidance
			// 
			this.labelReturnGuidance.AutoSize = true;
			this.labelReturnGuidance.Font = new System.Drawing.Font("MS UI Gothic", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
			this.labelReturnGuidance.ForeColor = System.Drawing.Color.Red;
			this.labelReturnGuidance.Location = new System.Drawing.Point(0, 0);
			this.labelReturnGuidance.Name = "labelReturnGuidance";
			this.labelReturnGuidance.Size = new System.Drawing.Size(194, 12);
			this.labelReturnGuidance.TabIndex = 0;
			this.labelReturnGuidance.Text = "←ガイドに戻る場合はココをクリック！";
			this.labelReturnGuidance.Visible = false;
			// 
			// labelInputFinished
			// 
			this.labelInputFinished.AutoSize = true;
			this.labelInputFinished.BackColor = System.Drawing.Color.Magenta;
			this.labelInputFinished.Font = new System.Drawing.Font("MS UI Gothic", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
			this.labelInputFinished.ForeColor = System.Drawing.Color.Red;
			this.labelInputFinished.Location = new System.Drawing.Point(0, 0);
			this.labelInputFinished.Name = "labelInputFinished";
			this.labelInputFinished.Size = new System.Drawing.Size(185, 12);
			this.labelInputFinished.TabIndex = 1;
			this.labelInputFinished.Text = "←入力が終了したらココをクリック！";
			this.labelInputFinished.Visible = false;
			// 
			// imageLabels
			// 
			this.imageLabels.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageLabels.ImageStream")));
			this.imageLabels.TransparentColor = System.Drawing.Color.Transparent;
			this.imageLabels.Images.SetKeyName(0, "LabelReturnGuidance.bmp");
			this.imageLabels.Images.SetKeyName(1, "LabelInputFinished.bmp");
			// 
			// GuidanceIcon
			// 
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
			this.BackColor = System.Drawing.Color.Magenta;
			this.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None;
			this.ClientSize = new System.Drawing.Size(256, 20);
			this.ControlBox = false;
			this.Controls.Add(this.labelInputFinished);
			this.Controls.Add(this.labelReturnGuidance);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "GuidanceIcon";
			this.ShowIcon = false;
			this.ShowInTaskbar = false;
			this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
			this.TopMost = true;
			this.TransparencyKey = System.Drawing.Color.Magenta;
			this.Paint += new System.Windows.Forms.PaintEventHandler(this.GuidanceIcon_Paint);
			this.Shown += new EventHandler(GuidanceIcon_Shown);
			this.FormClosing += new FormClosingEventHandler(GuidanceIcon_FormClosing);
			this.Load += new EventHandler(GuidanceIcon_Load);
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion
	}
}
