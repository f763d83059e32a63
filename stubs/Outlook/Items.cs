// Stand-in for Outlook's items (Microsoft.Office.Interop.Outlook): OutlookItem holds what every item
// kind that the add-in handles has (class, subject, body, copy, save, display, inspector); MailItem is
// the mail kind, which the add-in casts to. Save adds a new item to the Application's Items (ItemAdd);
// Display opens the item's inspector (Inspectors.NewInspector).
namespace Microsoft.Office.Interop.Outlook
{
	public class OutlookItem
	{
		Inspector fInspector;

		// For a note, appointment, contact, task or post; a mail item is a MailItem.
		public OutlookItem(Application application, OlObjectClass itemClass)
		{
			Application = application;
			Class = itemClass;
		}

		public Application Application { get; }
		public OlObjectClass Class { get; }
		public string Subject { get; set; } = "";
		public string Body { get; set; } = "";

		// The same item's inspector while it lasts, else a new one over the current body (not yet
		// shown: Display shows it).
		public Inspector GetInspector => fInspector ?? (fInspector = new Inspector(this));

		// A new, unsaved item of the same kind with the same subject and body.
		public object Copy()
		{
			var copy = (OutlookItem)MemberwiseClone();
			copy.fInspector = null;
			return copy;
		}

		public void Save() => Application.Items.Saved(this);

		public void Display() => Application.Inspectors.Open(GetInspector);

		internal void InspectorClosed() => fInspector = null;
	}

	public class MailItem : OutlookItem
	{
		public MailItem(Application application) : base(application, OlObjectClass.olMail)
		{
		}
	}
}
