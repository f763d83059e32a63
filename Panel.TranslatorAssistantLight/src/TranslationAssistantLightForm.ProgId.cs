using System.Runtime.InteropServices;

namespace Panel.TranslatorAssistantLight
{
	/// <summary>
	/// The program the add-in's library and ModuleInfo launch by this ProgID.
	/// </summary>
	[ProgId("K19TranslatorAssistantLight.Application")]
	public partial class TranslationAssistantLightForm
	{
	}
}
