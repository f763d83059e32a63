// Stand-in for Office's ribbon interfaces (office.dll, Microsoft.Office.Core): the add-in returns an
// IRibbonExtensibility to the host, the host passes an IRibbonUI to its Ribbon_Load callback and an
// IRibbonControl to every control callback.
using System.Runtime.InteropServices;

namespace Microsoft.Office.Core
{
	[Guid("000C0396-0000-0000-C000-000000000046")]
	public interface IRibbonExtensibility
	{
		string GetCustomUI(string RibbonID);
	}

	// Implemented by the host: the add-in asks it to call a control's get... callbacks again.
	public interface IRibbonUI
	{
		void InvalidateControl(string ControlID);
	}

	// Implemented by the host: the control whose callback is being called.
	public interface IRibbonControl
	{
		string Id { get; }
	}
}
