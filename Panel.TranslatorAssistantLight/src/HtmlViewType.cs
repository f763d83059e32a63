namespace Panel.TranslatorAssistantLight
{
	/// <summary>
	/// These enum values are the choices that Translate under Options menu displays
	/// for HTML display types.
	/// </summary>
	public enum HtmlViewType
	{
		/// <summary>
		/// Values are numbered 0 to 3 explicitly, so reordering the members does not change them.
		/// </summary>
		HtmlViewSideBySide = 0,
		HtmlViewInterlinear = 1,
		HtmlViewSourceOnly = 2,
		HtmlViewTargetOnly = 3
	};
}
