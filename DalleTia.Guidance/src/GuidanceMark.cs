/*
 * Draws a blinking red-and-yellow dotted frame around a Control or ToolStripItem of an owner form.
 * It uses a borderless, top-most form whose magenta background is made transparent, so only the
 * frame shows. DrawGraphics takes a target, shows the frame form and wires the target's click and
 * layout events (via reflection) plus the move, resize and activation events of the owner and of
 * the optional scenario form. ClearGraphics undoes every subscription, stops the timer and hides
 * the form. In between, LayoutForm keeps the form sized to the target's screen rectangle plus a
 * margin, and the timer toggles the pen colour every half second.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Reflection;
using System.Drawing.Drawing2D;

namespace DalleTia.Guidance {
	/// <summary>
	/// Summary description for GuidanceMark.
	/// </summary>
	public class GuidanceMark : System.Windows.Forms.Form {
		/// <summary>
		/// Pixels added on every side of the target's rectangle by LayoutForm.
		/// </summary>
		private int fGraphMargin = 6;
		public int GraphicMargin { get { return fGraphMargin; } set { fGraphMargin = value; } }
		/// <summary>
		/// Frame thickness. GuidanceMark_Paint also insets the drawn rectangle by it so the stroke
		/// stays inside the form.
		/// </summary>
		private int fPenWidth = 3;
		public int PenWidth { get { return fPenWidth; } set { fPenWidth = value; } }

		private Form fOwnerForm;
		/// <summary>
		/// Second form whose activation also shows or hides the frame. It is null when built with
		/// the one-argument constructor.
		/// </summary>
		private Form fScenarioForm;
		private object fControl;
		/// <summary>
		/// Property name choosing which part of a ToolStripSplitButton is framed. Every other
		/// target type ignores it.
		/// </summary>
		private string fBoundsOption;
		/// <summary>
		/// The designer's ForeColor, restored by the timer on each visible phase of the blink.
		/// </summary>
		private System.Drawing.Color fSaveForeColor;

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public GuidanceMark(Form owner) {
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			fOwnerForm = owner;
			fScenarioForm = null;
			fSaveForeColor = this.ForeColor;
		}

		public GuidanceMark(Form owner, Form scenario) {
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			fOwnerForm = owner;
			fScenarioForm = scenario;
			fSaveForeColor = this.ForeColor;
		}

		/// <summary>
		/// 入力された Control の周りに区切り線を表示する
		/// </summary>
		/// <param name="aControl"></param>
		/// <returns>結果を表わす DrawGraphicsResult 値</returns>
		public DrawGraphicsResult DrawGraphics(object aControl) {
			return DrawGraphics(aControl, null);
		}
		

		/// <summary>
		/// 入力された Control の周りに区切り線を表示する
		/// </summary>
		/// <param name="aControl">枠を書く場所を表わす Control のオブジェクト</param>
		/// <param name="boundsOption">枠を書く位置を Control の Bounds プロパティ以外で与えたときは Control の プロパティ名を入力する(プロパティが bounds でない時は null)</param>
		/// <returns>結果を表わす DrawGraphicsResult 値</returns>
		public DrawGraphicsResult DrawGraphics(object aControl, string boundsOption) {
			// Returns DGOwnerNotFound without touching the current frame. Otherwise any previous
			// target is cleared first, even if the new one turns out to be unsupported.
			if (fOwnerForm == null) {
				return DrawGraphicsResult.DGOwnerNotFound;
			}

			if (fControl != null) {
				ClearGraphics();
			}

			if ((aControl is Control) || (aControl is ToolStripItem)) {
				// The target and bounds option must be set before Show. Showing raises
				// VisibleChanged, whose handler lays the form out from these fields.
				fControl = aControl;
				fBoundsOption = boundsOption;

				// Show the drawing form
				this.Show(fOwnerForm);
				fOwnerForm.Focus();

				// A click on the target, or its parent drop-down menu changing visibility, runs
				// Control_Click, which collapses the frame. Reflection is used because Control and
				// ToolStripItem declare these events separately.
				AddEventToObject(fControl, "Click", new System.EventHandler(Control_Click));
				if (fControl is ToolStripMenuItem && ((ToolStripMenuItem)fControl).Owner is ToolStripDropDownMenu) {
					ToolStripDropDownMenu parentMenu = (ToolStripDropDownMenu)((ToolStripMenuItem)fControl).Owner;
					AddEventToObject(parentMenu, "VisibleChanged", new System.EventHandler(Control_Click));
				}
				AddEventToObject(fControl, "LocationChanged", new System.EventHandler(OwnerForm_PropertyChanged));
				AddEventToObject(fControl, "SizeChanged", new System.EventHandler(OwnerForm_PropertyChanged));
				AddEventToObject(fControl, "VisibleChanged", new System.EventHandler(OwnerForm_PropertyChanged));

				fOwnerForm.LocationChanged += new System.EventHandler(OwnerForm_PropertyChanged);
				fOwnerForm.SizeChanged += new System.EventHandler(OwnerForm_PropertyChanged);
				fOwnerForm.VisibleChanged += new System.EventHandler(OwnerForm_PropertyChanged);
				fOwnerForm.Activated += new System.EventHandler(OwnerForm_Activated);
				fOwnerForm.Deactivate += new System.EventHandler(OwnerForm_Deactivate);

				if (fScenarioForm != null) {
					fScenarioForm.Activated += new System.EventHandler(OwnerForm_Activated);
					fScenarioForm.Deactivate += new System.EventHandler(OwnerForm_Deactivate);
				}

				// Starts the half-second blink, which Deactivate stops and Activated resumes.
				timerRedraw.Start();
			} else {
				return DrawGraphicsResult.DGObjectNotSupported;
			}

			return DrawGraphicsResult.DGSuccess;
		}
		
		/// <summary>
		/// DrawGraphics で書かれていた枠を消す
		/// </summary>
		public void ClearGraphics() {
			// Does nothing when no target is tracked, so calling it twice in a row has no further
			// effect.
			if (fControl != null) {
				timerRedraw.Stop();

				// 各種登録したイベントハンドラの削除
				RemoveEventToObject(fControl, "Click", new EventHandler(Control_Click));
				if (fControl is ToolStripMenuItem && ((ToolStripMenuItem)fControl).Owner is ToolStripDropDownMenu) {
					ToolStripDropDownMenu parentMenu = (ToolStripDropDownMenu)((ToolStripMenuItem)fControl).Owner;
					RemoveEventToObject(parentMenu, "VisibleChanged", new EventHandler(Control_Click));
				}
				RemoveEventToObject(fControl, "LocationChanged", new EventHandler(OwnerForm_PropertyChanged));
				RemoveEventToObject(fControl, "SizeChanged", new EventHandler(OwnerForm_PropertyChanged));
				RemoveEventToObject(fControl, "VisibleChanged", new EventHandler(OwnerForm_PropertyChanged));

				// New delegate instances still detach the handlers added in DrawGraphics, because
				// delegates compare equal by target and method.
				fOwnerForm.LocationChanged -= new EventHandler(OwnerForm_PropertyChanged);
				fOwnerForm.SizeChanged -= new EventHandler(OwnerForm_PropertyChanged);
				fOwnerForm.VisibleChanged -= new EventHandler(OwnerForm_PropertyChanged);
				fOwnerForm.Activated -= new EventHandler(OwnerForm_Activated);
				fOwnerForm.Deactivate -= new EventHandler(OwnerForm_Deactivate);

				if (fScenarioForm != null) {
					fScenarioForm.Activated -= new EventHandler(OwnerForm_Activated);
					fScenarioForm.Deactivate -= new EventHandler(OwnerForm_Deactivate);
				}

				fControl = null;
				this.Hide();
				// Pumps pending window messages so the hide is processed before the caller
				// continues, for example before DrawGraphics shows the next target.
				Application.DoEvents();
			}
		}

		/// <summary>
		/// 指定したオブジェクトに eventName というイベントが存在したときに指定したデリゲートを追加する
		/// (指定したイベントが存在しない場合は単に何もせず終了する)
		/// </summary>
		/// <param name="aControl">イベントハンドラを追加するオブジェクト</param>
		/// <param name="eventName">追加するイベント</param>
		/// <param name="handler">デリゲート。通常は new EventHandler(function) とする</param>
		public void AddEventToObject(object aControl, string eventName, Delegate handler) {
			// Any exception, such as one from a null object or a handler of the wrong delegate
			// type, is swallowed. An event the type does not declare publicly is simply skipped.
			try {
				Type aType = aControl.GetType();

				EventInfo evt = aType.GetEvent(eventName, BindingFlags.Instance | BindingFlags.Public);
				if (evt != null) {
					evt.AddEventHandler(aControl, handler);
				}
			} catch {
			}
		}

		/// <summary>
		/// 指定したオブジェクトに eventName というイベントが存在したときに指定したデリゲートを削除する
		/// (指定したイベントが存在しない場合は単に何もせず終了する)
		/// </summary>
		/// <param name="aControl">イベントデリゲートを削除するオブジェクト</param>
		/// <param name="eventName">削除するイベント</param>
		/// <param name="handler">デリゲート。通常は new EventHandler(function) とする</param>
		public void RemoveEventToObject(object aControl, string eventName, Delegate handler) {
			try {
				Type aType = aControl.GetType();

				EventInfo evt = aType.GetEvent(eventName, BindingFlags.Instance | BindingFlags.Public);
				if (evt != null) {
					evt.RemoveEventHandler(aControl, handler);
				}
			} catch {
			}
		}
		
		/// <summary>
		/// 入力されたオブジェクトの boolean なプロパティの値取得
		/// </summary>
		/// <param name="obj">プロパティを調べたいオブジェクト</param>
		/// <param name="propName">プロパティの名前</param>
		/// <returns>プロパティの値</returns>
		public bool GetObjectBoolProperty(Object obj, string propName) {
			// Returns false for a null object, a missing property or a non-bool value, since every
			// exception is swallowed.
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
		
		
		/// <summary>
		/// 入力されたオブジェクトの string なプロパティの値取得
		/// </summary>
		/// <param name="obj">プロパティを調べたいオブジェクト</param>
		/// <param name="propName">プロパティの名前</param>
		/// <returns>プロパティの値</returns>
		public string GetObjectStringProperty(Object obj, string propName) {
			// Returns null when the object is null, the property is missing, or its value is null;
			// in that last case ToString throws and the exception is caught.
			string val = null;
			
			try {
				Type aType = obj.GetType();
				PropertyInfo aProp = aType.GetProperty(propName, BindingFlags.Instance | BindingFlags.Public);

				if (aProp != null) {
					val = aProp.GetValue(obj, null).ToString();
				}
			} catch {
			}

			return val;
		}
		
		private void Control_Click(object sender, EventArgs e) {
			// LayoutForm(null) finds no bounds and collapses the frame to zero size. It reappears
			// on the next layout event or activation that passes the target again.
			LayoutForm(null);
		}

		private void OwnerForm_PropertyChanged(object sender, EventArgs e) {
			LayoutForm(fControl);
		}

		private void OwnerForm_Activated(object sender, EventArgs e) {
			timerRedraw.Start();
			// The sender is the owner or the scenario form. The frame follows the target only if
			// that form is now the active form; otherwise it collapses.
			LayoutForm(((sender as Form) != null && Form.ActiveForm != null && Form.ActiveForm.Equals(sender)) ? fControl : null);
		}

		private void OwnerForm_Deactivate(object sender, EventArgs e) {
			timerRedraw.Stop();
			// Setting ForeColor to the transparency key makes Paint skip the frame. The frame
			// stays hidden while the timer is stopped.
			this.ForeColor = TransparencyKey;
			this.Invalidate();
			LayoutForm(((sender as Form) != null && Form.ActiveForm != null && Form.ActiveForm.Equals(sender)) ? fControl : null);
		}

		private void LayoutForm(object obj) {
			Rectangle controlRect = GetObjectBounds(obj, fBoundsOption);
			if (!controlRect.IsEmpty) {
				// Worked example: a target at screen (100, 200) sized 80x20, with the default
				// margin 6, gives a form at (94, 194) sized 92x32.
				controlRect.Inflate(fGraphMargin, fGraphMargin);
				this.Location = controlRect.Location;
				this.Size = controlRect.Size;
			} else {
				// Location is kept, and a zero size hides the frame until bounds are found again.
				this.Size = new Size();
			}
		}

		private Rectangle GetObjectBounds(object obj, string boundsOption) {
			// For a tab page, the frame goes around its tab header in the parent TabControl rather
			// than around the page body.
			if (obj is TabPage) {
				TabPage aPage = (TabPage)obj;
				TabControl tabControl = (TabControl)aPage.Parent;
				if (tabControl != null && GetObjectBoolProperty(tabControl, "Visible")) {
					// in C# - TabPageが属するTabControlのビジビリティと連動する
					return tabControl.RectangleToScreen(tabControl.GetTabRect(tabControl.TabPages.IndexOf(aPage)));
				}
			} else if (obj is ToolStripSplitButton) {
				ToolStripSplitButton tsBtn = (ToolStripSplitButton)obj;
				
				// ButtonBounds and DropDownButtonBounds are relative to the item, so they are
				// shifted by the item's screen position. Example: an item at screen (300, 50) with
				// ButtonBounds (0, 0, 20, 22) gives (300, 50, 20, 22). No Visible check is made in
				// this branch.
				if (boundsOption == "ButtonBounds") {
					Rectangle btnRect = tsBtn.ButtonBounds;
					Rectangle barRect = tsBtn.Owner.RectangleToScreen(tsBtn.Bounds);
					btnRect.Offset(barRect.Location);
					return btnRect;
				} else if (boundsOption == "DropDownButtonBounds") {
					Rectangle btnRect = tsBtn.DropDownButtonBounds;
					Rectangle barRect = tsBtn.Owner.RectangleToScreen(tsBtn.Bounds);
					btnRect.Offset(barRect.Location);
					return btnRect;
				} else {
					return tsBtn.Owner.RectangleToScreen(tsBtn.Bounds);
				}
			} else if (GetObjectBoolProperty(obj, "Visible")) {
				if (obj is Control) {
					Control aControl = (Control)obj;
					if (aControl.Parent != null) {
						return aControl.Parent.RectangleToScreen(aControl.Bounds);
					}
				} else if (obj is ToolStripItem) {
					ToolStripItem tsItem = (ToolStripItem)obj;
					if (tsItem.Owner != null) {
						return tsItem.Owner.RectangleToScreen(tsItem.Bounds);
					}
				}
			}

			return new Rectangle();
		}

		private void GuidanceMark_VisibleChanged(object sender, EventArgs e) {
			// Layout runs only when the form becomes visible; hiding leaves the size as it was.
			if (this.Visible) {
				LayoutForm(fControl);
			}
		}

		private void GuidanceMark_Paint(object sender, PaintEventArgs e) {
			if (!this.Size.IsEmpty) {
				e.Graphics.Clear(this.TransparencyKey);

				// The timer alternates ForeColor, so the frame is drawn on every other tick and
				// appears to blink.
				if (this.ForeColor != TransparencyKey) {
					// 赤と黄色の破線
					Pen redPen = new Pen(Color.Red, fPenWidth);
					Pen yellowPen = new Pen(Color.Yellow, fPenWidth);
					redPen.DashStyle = DashStyle.Dot;

					// 描画の重なる部分は線が太くなるが、まぁ妥協する
					Rectangle baseRect = new Rectangle(new Point(), this.Size);
					// The pen is centred on the rectangle's edge, so insetting by half the width
					// and shrinking by the full width keeps the stroke inside. Example: width 3 on
					// a 92x32 form gives the rectangle (1, 1, 89, 29).
					baseRect.Location = new Point(fPenWidth / 2, fPenWidth / 2);
					baseRect.Width -= fPenWidth;
					baseRect.Height -= fPenWidth;

					// The solid yellow line is drawn first and the dotted red one over it, so the
					// gaps in the red show yellow.
					e.Graphics.DrawRectangle(yellowPen, baseRect);
					e.Graphics.DrawRectangle(redPen, baseRect);
					yellowPen.Dispose();
					redPen.Dispose();
				}
			}
		}
		
		#region 自動生成のコード

		private System.Windows.Forms.Timer timerRedraw;

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent() {
			this.components = new System.ComponentModel.Container();
			this.timerRedraw = new System.Windows.Forms.Timer(this.components);
			this.SuspendLayout();
			// 
			// timerRedraw
			// 
			this.timerRedraw.Interval = 500;
			this.timerRedraw.Tick += new System.EventHandler(this.timerRedraw_Tick);
			// 
			// GuidanceMark
			// 
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
			this.BackColor = System.Drawing.Color.Magenta;
			this.ClientSize = new System.Drawing.Size(292, 266);
			this.ControlBox = false;
			this.ForeColor = System.Drawing.Color.OrangeRed;
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
			this.Name = "GuidanceMark";
			this.ShowIcon = false;
			this.ShowInTaskbar = false;
			this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
			this.TopMost = true;
			this.TransparencyKey = System.Drawing.Color.Magenta;
			this.Paint += new System.Windows.Forms.PaintEventHandler(this.GuidanceMark_Paint);
			this.VisibleChanged += new System.EventHandler(this.GuidanceMark_VisibleChanged);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// The timer is stopped while the colour is toggled and a repaint is requested, then
		/// restarted so the next interval counts from this tick.
		/// </summary>
		private void timerRedraw_Tick(object sender, EventArgs e) {
			timerRedraw.Stop();
			if (this.ForeColor == TransparencyKey) {
				this.ForeColor = fSaveForeColor;
			} else {
				this.ForeColor = TransparencyKey;
			}
			this.Invalidate();
			timerRedraw.Start();
		}

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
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
	}
}
