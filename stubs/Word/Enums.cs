// Stand-in for Word's interop enumerations (Microsoft.Office.Interop.Word) that the add-in uses.
namespace Microsoft.Office.Interop.Word
{
	public enum WdCollapseDirection
	{
		wdCollapseEnd = 0,
		wdCollapseStart = 1
	}

	public enum WdUnits
	{
		wdCharacter = 1
	}

	public enum WdSelectionType
	{
		wdSelectionIP = 1,
		wdSelectionNormal = 2
	}

	public enum WdProtectionType
	{
		wdNoProtection = -1,
		wdAllowOnlyRevisions = 0,
		wdAllowOnlyComments = 1,
		wdAllowOnlyFormFields = 2,
		wdAllowOnlyReading = 3
	}
}
