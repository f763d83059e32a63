using System;

namespace DalleTia.Guidance {
	/// <summary>
	/// A titled sequence of scenes that ScenarioSelector lists and ScenarioViewer walks.
	/// </summary>
	public class Scenario {
		private string fScenarioTitle;
		private string fDescription;
		private Scene[] fScenes;

		public Scenario(string title, string description, Scene[] scenes) {
			fScenarioTitle = title;
			fDescription = description;
			fScenes = scenes;
		}

		public string ScenarioTitle { get { return fScenarioTitle; } }
		public string Description { get { return fDescription; } }
		public Scene[] Scenes { get { return fScenes; } }
	}
}
