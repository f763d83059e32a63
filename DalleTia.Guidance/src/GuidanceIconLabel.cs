using System;

namespace DalleTia.Guidance {
	/// <summary>
	/// What GuidanceIcon draws: one of the two label images, or the icon itself.
	/// </summary>
	public enum GuidanceIconLabel {
		giIcon,
		giLabelReturn,
		giLabelInputFinsh
	}
}
