/*
 * Steps a user through a Scenario on its owner form. ShowScene finds the scene's control or tool
 * strip item by name, has GuidanceMark frame it, and, when the scene names an event, hooks a
 * handler by reflection so that raising the event moves to the next scene. ClearScene undoes this
 * before each new scene, before a new scenario and when the window closes, so at most one event
 * hook and one guidance icon exist at a time.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Reflection;

namespace DalleTia.Guidance {
	/// <summary>
	/// Modeless window over the owner that walks a scenario scene by scene, marking each scene's
	/// control on the owner.
	/// </summary>
	public class ScenarioViewer : System.Windows.Forms.Form {
		private System.Windows.Forms.Label labelSceneTitle;
		private System.Windows.Forms.Label labelDescription;
		private System.Windows.Forms.Button buttonNext;
		private System.Windows.Forms.Button buttonClose;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		private Form fOwnerForm;
		private Scenario fScenario;
		/// <summary>
		/// This is the index of the shown scene. ClearScene reads the event name to unhook from
		/// this index, so it must still point at the old scene when ClearScene runs.
		/// </summary>
		private int fSceneIndex;
		private GuidanceMark fGuidanceMark;
		private GuidanceIcon fGuidanceIcon;
		/// <summary>
		/// The current scene's Control or ToolStripItem, null when the scene names none or it is
		/// not on the owner.
		/// </summary>
		private object fSceneControl;
		/// <summary>
		/// The handler hooked to the current scene's event; while it is set the next button is off.
		/// </summary>
		private Delegate fSceneHandler;

		public ScenarioViewer(Form owner) {
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			fOwnerForm = owner;
			fGuidanceMark = new GuidanceMark(owner, this);
		}

		/// <summary>
		/// Setting a scenario starts it from its first scene.
		/// </summary>
		public Scenario Scenario {
			get { return fScenario; }
			set {
				// This clears before fScenario is replaced, because unhooking looks up the event
				// name in the current scenario's scenes.
				ClearScene();
				fScenario = value;
				this.Text = fScenario.ScenarioTitle;
				ShowScene(0);
			}
		}

		private void ShowScene(int index) {
			ClearScene();

			fSceneIndex = index;
			Scene scene = fScenario.Scenes[index];
			labelSceneTitle.Text = scene.SceneTitle;
			labelDescription.Text = scene.Description;

			fSceneControl = FindObject(fOwnerForm.Controls, scene.ControlName);
			if (fSceneControl != null) {
				fGuidanceMark.DrawGraphics(fSceneControl, scene.BoundsOption);

				// シーンのイベントが発生したら次のシーンに進む
				if (scene.EventName != null) {
					EventInfo evt = fSceneControl.GetType().GetEvent(scene.EventName, BindingFlags.Instance | BindingFlags.Public);
					if (evt != null) {
						// The handler is created with the event's own delegate type, so events
						// whose argument types derive from EventArgs can be hooked. The method is
						// found by its name string, so renaming SceneControl_Event makes this
						// lookup fail.
						MethodInfo method = typeof(ScenarioViewer).GetMethod("SceneControl_Event", BindingFlags.Instance | BindingFlags.NonPublic);
						fSceneHandler = Delegate.CreateDelegate(evt.EventHandlerType, this, method);
						fGuidanceMark.AddEventToObject(fSceneControl, scene.EventName, fSceneHandler);
					}
				}

				if (scene.UserAction) {
					fGuidanceIcon = new GuidanceIcon(fSceneControl);
					// The return label is used when a hooked event will advance the scene, and the
					// input-finished label when no event is hooked.
					fGuidanceIcon.IconLabel = (fSceneHandler != null) ? GuidanceIconLabel.giLabelReturn : GuidanceIconLabel.giLabelInputFinsh;
					fGuidanceIcon.Show(fOwnerForm);
				}
			}

			// Manual advance is allowed only when no event is hooked and the scene is not the
			// last. With 3 scenes, index 1 gives 1 < 2 and enables the button, while index 2
			// disables it.
			buttonNext.Enabled = (fSceneHandler == null && index < fScenario.Scenes.Length - 1);
		}

		/// <summary>
		/// Unhooks the scene's event and takes its mark and label away.
		/// </summary>
		private void ClearScene() {
			if (fSceneHandler != null) {
				fGuidanceMark.RemoveEventToObject(fSceneControl, fScenario.Scenes[fSceneIndex].EventName, fSceneHandler);
				fSceneHandler = null;
			}
			if (fGuidanceIcon != null) {
				fGuidanceIcon.Close();
				fGuidanceIcon = null;
			}
			fGuidanceMark.ClearGraphics();
			fSceneControl = null;
		}

		/// <summary>
		/// Looks the name up among the controls and, in tool strips, among the items and their
		/// drop-down items.
		/// </summary>
		private object FindObject(Control.ControlCollection controls, string name) {
			// A scene without a control name marks nothing.
			if (name == null) {
				return null;
			}
			foreach (Control aControl in controls) {
				if (aControl.Name == name) {
					return aControl;
				}
				object found = null;
				// Tool strip items are not controls, so a tool strip's items are searched before
				// its child controls. The search goes depth first and returns the first match.
				if (aControl is ToolStrip) {
					found = FindItem(((ToolStrip)aControl).Items, name);
				}
				if (found == null) {
					found = FindObject(aControl.Controls, name);
				}
				if (found != null) {
					return found;
				}
			}
			return null;
		}

		private object FindItem(ToolStripItemCollection items, string name) {
			foreach (ToolStripItem item in items) {
				if (item.Name == name) {
					return item;
				}
				// Drop-down items are searched recursively, which reaches nested menu entries.
				if (item is ToolStripDropDownItem) {
					object found = FindItem(((ToolStripDropDownItem)item).DropDownItems, name);
					if (found != null) {
						return found;
					}
				}
			}
			return null;
		}

		private void SceneControl_Event(object sender, EventArgs e) {
			ShowScene(fSceneIndex + 1);
		}

		private void buttonNext_Click(object sender, EventArgs e) {
			ShowScene(fSceneIndex + 1);
		}

		private void buttonClose_Click(object sender, EventArgs e) {
			this.Close();
		}

		private void form_FormClosed(object sender, FormClosedEventArgs e) {
			// The scene is cleared before the mark is closed, because ClearScene still calls
			// fGuidanceMark to unhook the event and clear its graphics.
			ClearScene();
			fGuidanceMark.Close();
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
			this.labelSceneTitle = new System.Windows.Forms.Label();
			this.labelDescription = new System.Windows.Forms.Label();
			this.buttonNext = new System.Windows.Forms.Button();
			this.buttonClose = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// labelSceneTitle
			// 
			this.labelSceneTitle.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.labelSceneTitle.Font = new System.Drawing.Font("MS UI Gothic", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
			this.labelSceneTitle.Location = new System.Drawing.Point(4, 4);
			this.labelSceneTitle.Name = "labelSceneTitle";
			this.labelSceneTitle.Size = new System.Drawing.Size(294, 19);
			this.labelSceneTitle.TabIndex = 0;
			// 
			// labelDescription
			// 
			this.labelDescription.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.labelDescription.Location = new System.Drawing.Point(4, 28);
			this.labelDescription.Name = "labelDescription";
			this.labelDescription.Size = new System.Drawing.Size(294, 121);
			this.labelDescription.TabIndex = 1;
			// 
			// buttonNext
			// 
			this.buttonNext.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.buttonNext.Location = new System.Drawing.Point(151, 155);
			this.buttonNext.Name = "buttonNext";
			this.buttonNext.Size = new System.Drawing.Size(64, 26);
			this.buttonNext.TabIndex = 2;
			this.buttonNext.Text = "次へ";
			this.buttonNext.UseVisualStyleBackColor = true;
			this.buttonNext.Click += new System.EventHandler(this.buttonNext_Click);
			// 
			// buttonClose
			// 
			this.buttonClose.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.buttonClose.Location = new System.Drawing.Point(221, 155);
			this.buttonClose.Name = "buttonClose";
			this.buttonClose.Size = new System.Drawing.Size(64, 26);
			this.buttonClose.TabIndex = 3;
			this.buttonClose.Text = "閉じる";
			this.buttonClose.UseVisualStyleBackColor = true;
			this.buttonClose.Click += new System.EventHandler(this.buttonClose_Click);
			// 
			// ScenarioViewer
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(245)))), ((int)(((byte)(223)))));
			this.ClientSize = new System.Drawing.Size(302, 184);
			this.Controls.Add(this.labelSceneTitle);
			this.Controls.Add(this.labelDescription);
			this.Controls.Add(this.buttonNext);
			this.Controls.Add(this.buttonClose);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow;
			this.MinimizeBox = false;
			this.MinimumSize = new System.Drawing.Size(200, 200);
			this.Name = "ScenarioViewer";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
			this.TopMost = true;
			this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.form_FormClosed);
			this.ResumeLayout(false);

		}
		#endregion
	}
}
