/*
 * Runs a guidance session for an owner form. A reusable modal selector lists the scenarios in
 * GuidanceData, and when the user picks one it goes to a scenario viewer shown over the owner at
 * the selector's position. The selector lives as long as this component and is disposed with it.
 * The viewer reference is dropped when that window closes, so the next StartGuidance builds a
 * fresh viewer. GuidanceData must be assigned before StartGuidance is called.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace DalleTia.Guidance {
	/// <summary>
	/// Summary description for GuidanceExecutor.
	/// </summary>
	public class GuidanceExecutor : System.ComponentModel.Component {
		private ScenarioCollection fScenarioCollection;
		public ScenarioCollection GuidanceData {
			get { return fScenarioCollection; }
			set { fScenarioCollection = value; }
		}
		private Form fOwnerForm;

		private ScenarioSelector fScenarioSelector;
		private ScenarioViewer fScenarioViewer;

		/// <summary> 
		/// 必要なデザイナ変数。
		/// </summary>
		private System.ComponentModel.Container components = null;

		public GuidanceExecutor() {
			// この呼び出しは、コンポーネント デザイナで必要です。
			InitializeComponent();
		}

		public GuidanceExecutor(System.ComponentModel.IContainer container) {
			container.Add(this);
			InitializeComponent();
		}
		

		/// <summary>
		/// Throws ApplicationException when owner or GuidanceData is null. When the selector
		/// returns anything but OK, nothing else happens.
		/// </summary>
		public void StartGuidance(Form owner) {
			if (owner == null) {
				throw new ApplicationException("GuidanceExecutor.StartGuidance ornew form is null.");
			} else if (fScenarioCollection == null) {
				throw new ApplicationException("GuidanceExecutor.StartGuidance guidance data is null.");
			}
			
			fOwnerForm = owner;

			if (fScenarioSelector == null) {
				// The selector is built once and reused for every later call. A previous choice
				// therefore stays in CurrentScenario unless a new one replaces it.
				fScenarioSelector = new ScenarioSelector(fScenarioCollection);
			}
			if (fScenarioSelector.ShowDialog(fOwnerForm) == DialogResult.OK) {
				if (fScenarioViewer == null) {
					fScenarioViewer = new ScenarioViewer(fOwnerForm);
				}

				fScenarioViewer.Scenario = fScenarioSelector.CurrentScenario;
				// Removing the handler before adding it keeps exactly one FormClosed handler
				// attached, even when the same viewer is reused across several starts.
				fScenarioViewer.FormClosed -= new FormClosedEventHandler(scenarioViewer_FormClosed);
				fScenarioViewer.FormClosed += new FormClosedEventHandler(scenarioViewer_FormClosed);
				// A reused viewer is already shown; showing it again with an owner would throw.
				if (!fScenarioViewer.Visible) {
					fScenarioViewer.Show(fOwnerForm);
				}
				fScenarioViewer.Location = fScenarioSelector.Location;
			}
		}

		/// <summary>
		/// Clearing the field makes the next StartGuidance create a new viewer instead of handing a
		/// scenario to a closed one.
		/// </summary>
		private void scenarioViewer_FormClosed(object sender, FormClosedEventArgs e) {
			fScenarioViewer.FormClosed -= new FormClosedEventHandler(scenarioViewer_FormClosed);
			fScenarioViewer = null;
		}

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent() {
			components = new System.ComponentModel.Container();
		}
		#endregion

        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if (components != null) 
                {
                    components.Dispose();
                }
                if (fScenarioSelector != null)
                {
                    fScenarioSelector.Dispose();
                }
            }
            base.Dispose( disposing );
        }
	}
}
