using System;

namespace DalleTia.Guidance {
	/// <summary>
	/// GuidanceMark.DrawGraphics の結果
	/// </summary>
	public enum DrawGraphicsResult {
		DGSuccess,
		DGOwnerNotFound,
		DGObjectNotSupported
	}
}
