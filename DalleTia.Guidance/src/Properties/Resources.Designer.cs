namespace DalleTia.Guidance.Properties {
	using System;

	/// <summary>
	/// Strongly typed access to Properties/Resources.resx.
	/// </summary>
	internal class Resources {
		private static global::System.Resources.ResourceManager resourceMan;
		private static global::System.Globalization.CultureInfo resourceCulture;

		internal Resources() {
		}

		internal static global::System.Resources.ResourceManager ResourceManager {
			get {
				if (object.ReferenceEquals(resourceMan, null)) {
					resourceMan = new global::System.Resources.ResourceManager("DalleTia.Guidance.Properties.Resources", typeof(Resources).Assembly);
				}
				return resourceMan;
			}
		}

		internal static global::System.Globalization.CultureInfo Culture {
			get { return resourceCulture; }
			set { resourceCulture = value; }
		}

		internal static System.Drawing.Icon GuidanceIcon {
			get {
				object obj = ResourceManager.GetObject("GuidanceIcon", resourceCulture);
				return ((System.Drawing.Icon)(obj));
			}
		}
	}
}
