// Part of the Outlook stand-in (see Host.cs): the explorer window. Its ribbon (Outlook 2010 on), the
// add-in's command-bar toolbar (Outlook 2007), and the folder's items, one row each; the selected rows
// are the explorer's Selection, a double-click displays the item, a saved new item (a copy) adds a row.
using System.Drawing;
using System.Windows.Forms;
using Microsoft.Office.Core;
using Outlook = Microsoft.Office.Interop.Outlook;

namespace OutlookHost
{
	public sealed class ExplorerForm : Form
	{
		readonly Host fHost;

		public ExplorerForm(Host host)
		{
			fHost = host;
			Text = "Outlook";
			Size = new Size(1000, 600);
			Items = new ListView { Dock = DockStyle.Fill, View = View.Details, FullRowSelect = true, HideSelection = false };
			Items.Columns.Add("Subject", 260);
			Items.Columns.Add("Class", 110);
			Items.Columns.Add("Body", 480);
			Items.SelectedIndexChanged += delegate
			{
				Outlook.Explorer explorer = fHost.App.ActiveExplorer();
				explorer.ClearSelection();
				foreach (ListViewItem row in Items.SelectedItems)
					explorer.AddToSelection(row.Tag);
			};
			Items.DoubleClick += delegate
			{
				if (Items.SelectedItems.Count > 0)
					((Outlook.OutlookItem)Items.SelectedItems[0].Tag).Display();
			};
			Toolbar = new FlowLayoutPanel { Dock = DockStyle.Top, AutoSize = true, Visible = false };
			Controls.Add(Items);
			Controls.Add(Toolbar);
			host.App.Items.ItemAdd += item => Items.Items.Add(new ListViewItem(Columns((Outlook.OutlookItem)item)) { Tag = item });
			host.App.Items.ItemChange += item =>
			{
				foreach (ListViewItem row in Items.Items)
				{
					if (row.Tag == item)
					{
						string[] columns = Columns((Outlook.OutlookItem)item);
						for (int i = 0; i < columns.Length; i++)
							row.SubItems[i].Text = columns[i];
					}
				}
			};
			host.App.Inspectors.NewInspector += inspector => new InspectorForm(fHost, inspector).Show();
			FormClosed += delegate { fHost.Shutdown(); };
		}

		public ListView Items { get; }
		public RibbonView Ribbon { get; private set; }
		public FlowLayoutPanel Toolbar { get; }

		static string[] Columns(Outlook.OutlookItem item) =>
			new[] { item.Subject, item.Class.ToString(), item.Body.Replace('\r', ' ').Replace('\v', ' ').Replace('\n', ' ') };

		internal void ShowRibbon(RibbonView ribbon)
		{
			Ribbon = ribbon;
			if (ribbon != null)
				Controls.Add(ribbon);
		}

		// The visible command bars' controls: combo boxes (a choice sets ListIndex and raises Change) and
		// buttons (a click raises Click); after each, the controls are shown as the add-in left them.
		internal void ShowToolbar()
		{
			Toolbar.Controls.Clear();
			foreach (CommandBar bar in fHost.App.ActiveExplorer().CommandBars)
			{
				if (!bar.Visible)
					continue;
				foreach (CommandBarControl control in bar.Controls)
				{
					if (control is CommandBarComboBox combo)
					{
						ComboBox list = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Width = combo.Width > 0 ? combo.Width : 120, Tag = combo };
						list.SelectedIndexChanged += delegate { Execute(combo, list.SelectedIndex + 1); };
						Toolbar.Controls.Add(list);
					}
					else
					{
						Button button = new Button { Text = control.Caption, AutoSize = true, Tag = control };
						button.Click += delegate { Execute(control, 0); };
						Toolbar.Controls.Add(button);
					}
				}
			}
			Toolbar.Visible = Toolbar.Controls.Count > 0;
			RefreshToolbar();
		}

		bool fRefreshing;

		void Execute(CommandBarControl control, int listIndex)
		{
			if (fRefreshing)
				return;
			if (control is CommandBarComboBox combo)
				combo.ListIndex = listIndex;
			control.Execute();
			RefreshToolbar();
		}

		void RefreshToolbar()
		{
			fRefreshing = true;
			foreach (Control shown in Toolbar.Controls)
			{
				CommandBarControl control = (CommandBarControl)shown.Tag;
				shown.Enabled = control.Enabled;
				shown.Visible = control.Visible;
				if (control is CommandBarComboBox combo && shown is ComboBox list)
				{
					list.Items.Clear();
					for (int i = 1; i <= combo.ListCount; i++)
						list.Items.Add(combo.get_List(i));
					list.SelectedIndex = combo.ListIndex - 1;
				}
			}
			fRefreshing = false;
		}
	}
}
