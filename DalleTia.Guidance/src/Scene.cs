using System;

namespace DalleTia.Guidance {
	/// <summary>
	/// One step of a scenario: the text the viewer shows and the owner's control it marks.
	/// </summary>
	public class Scene {
		private string fSceneTitle;
		private string fDescription;
		private string fControlName;
		private string fBoundsOption;
		private string fPropertyName;
		private bool fUserAction;
		private string fEventName;

		/// <param name="title">見出し</param>
		/// <param name="description">説明</param>
		/// <param name="controlName">枠を表示するコントロール(ToolStripItem)の Name。無いときは null</param>
		/// <param name="boundsOption">GuidanceMark.DrawGraphics に渡す枠の位置のプロパティ名</param>
		/// <param name="propertyName">コントロールの操作で変わるプロパティの名前</param>
		/// <param name="userAction">ユーザーがコントロールを操作する場面なら true</param>
		/// <param name="eventName">発生したら次の場面に進むコントロールのイベント名。無いときは null</param>
		public Scene(string title, string description, string controlName, string boundsOption, string propertyName, bool userAction, string eventName) {
			fSceneTitle = title;
			fDescription = description;
			fControlName = controlName;
			fBoundsOption = boundsOption;
			fPropertyName = propertyName;
			fUserAction = userAction;
			fEventName = eventName;
		}

		public string SceneTitle { get { return fSceneTitle; } }
		public string Description { get { return fDescription; } }
		public string ControlName { get { return fControlName; } }
		public string BoundsOption { get { return fBoundsOption; } }
		public string PropertyName { get { return fPropertyName; } }
		public bool UserAction { get { return fUserAction; } }
		public string EventName { get { return fEventName; } }
	}
}
