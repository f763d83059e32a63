// Part of the Outlook stand-in (see Host.cs): a window's ribbon built from the add-in's ribbon XML (tabs,
// groups, buttons, toggle buttons, drop-downs), every callback that the XML names called on the add-in's
// ribbon object by name, as Office does; Refresh calls a control's get... callbacks again.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Xml.Linq;
using Microsoft.Office.Core;
using k19Outlook2010AddIn;

namespace OutlookHost
{
	// The window around a ribbon: what it does before and after a callback that the user's action starts.
	public interface IRibbonWindow
	{
		void BeforeAction();
		void AfterAction();
	}

	public sealed class RibbonControl : IRibbonControl
	{
		public RibbonControl(string id)
		{
			Id = id;
		}

		public string Id { get; }
	}

	public sealed class RibbonView : TabControl
	{
		readonly object fRibbon;
		readonly IRibbonWindow fWindow;
		readonly Dictionary<string, Control> fControls = new Dictionary<string, Control>();
		bool fUpdating;

		public RibbonView(object ribbon, string xml, IRibbonUI ribbonUI, IRibbonWindow window)
		{
			fRibbon = ribbon;
			fWindow = window;
			Dock = DockStyle.Top;
			Height = 175;
			XElement root = XDocument.Parse(xml).Root;
			string loadImage = Attr(root, "loadImage");
			foreach (XElement tab in Children(root, "tab"))
			{
				TabPage page = new TabPage(Attr(tab, "label"));
				FlowLayoutPanel groups = new FlowLayoutPanel { Dock = DockStyle.Fill, WrapContents = false, AutoScroll = true };
				foreach (XElement group in Children(tab, "group"))
				{
					GroupBox box = new GroupBox { Text = Attr(group, "label") };
					FlowLayoutPanel controls = new FlowLayoutPanel { Location = new Point(4, 18), FlowDirection = FlowDirection.TopDown, WrapContents = true };
					foreach (XElement element in group.Elements())
						controls.Controls.Add(Build(element, loadImage));
					controls.Size = controls.GetPreferredSize(new Size(0, 105));
					box.Size = new Size(controls.Width + 8, 130);
					box.Controls.Add(controls);
					groups.Controls.Add(box);
				}
				page.Controls.Add(groups);
				TabPages.Add(page);
			}
			string onLoad = Attr(root, "onLoad");
			if (onLoad != null)
				Call(onLoad, ribbonUI);
			foreach (string id in fControls.Keys.ToArray())
				Refresh(id);
		}

		// The control with the ribbon id (for a drop-down its list), or null.
		public Control Find(string id) => fControls.TryGetValue(id, out Control control) ? control : null;

		Control Build(XElement element, string loadImage)
		{
			string id = Attr(element, "id");
			string label = Attr(element, "label");
			Control control;
			switch (element.Name.LocalName)
			{
				case "toggleButton":
					CheckBox toggle = new CheckBox { Appearance = System.Windows.Forms.Appearance.Button, Text = label, AutoSize = true };
					toggle.CheckedChanged += delegate { if (!fUpdating) Act(element, toggle.Checked); };
					control = toggle;
					break;
				case "dropDown":
					ComboBox list = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Width = 140 };
					list.SelectedIndexChanged += delegate
					{
						if (!fUpdating && list.SelectedIndex >= 0)
							Act(element, ItemId(element, list.SelectedIndex), list.SelectedIndex);
					};
					fControls[id] = list;
					FlowLayoutPanel labelled = new FlowLayoutPanel { AutoSize = true, WrapContents = false };
					labelled.Controls.Add(new Label { Text = label, AutoSize = true });
					labelled.Controls.Add(list);
					list.Tag = element;
					return labelled;
				default:
					Button button = new Button { Text = label, AutoSize = true, TextImageRelation = TextImageRelation.ImageBeforeText };
					button.Click += delegate { Act(element); };
					control = button;
					break;
			}
			string image = Attr(element, "image");
			if (image != null && loadImage != null && control is ButtonBase imageButton)
				imageButton.Image = (Call(loadImage, image) as PictureConverter.PictureDisp)?.Image;
			control.Tag = element;
			fControls[id] = control;
			return control;
		}

		// Calls the control's get... callbacks again.
		public void Refresh(string id)
		{
			Control control = Find(id);
			if (control == null)
				return;
			XElement element = (XElement)control.Tag;
			RibbonControl ribbonControl = new RibbonControl(id);
			fUpdating = true;
			try
			{
				// A drop-down's items first: its getEnabled may read what getItemCount has just refreshed.
				if (control is ComboBox list)
				{
					list.Items.Clear();
					int count = Convert.ToInt32(Call(Attr(element, "getItemCount"), ribbonControl));
					for (int i = 0; i < count; i++)
						list.Items.Add(Convert.ToString(Call(Attr(element, "getItemLabel"), ribbonControl, i)));
					int selected = Convert.ToInt32(Call(Attr(element, "getSelectedItemIndex"), ribbonControl));
					list.SelectedIndex = selected >= 0 && selected < count ? selected : -1;
				}
				string getEnabled = Attr(element, "getEnabled");
				if (getEnabled != null)
					control.Enabled = Convert.ToBoolean(Call(getEnabled, ribbonControl));
				string getPressed = Attr(element, "getPressed");
				if (getPressed != null && control is CheckBox toggle)
					toggle.Checked = Convert.ToBoolean(Call(getPressed, ribbonControl));
			}
			finally
			{
				fUpdating = false;
			}
		}

		string ItemId(XElement element, int index)
		{
			string getItemID = Attr(element, "getItemID");
			return getItemID != null ? Convert.ToString(Call(getItemID, new RibbonControl(Attr(element, "id")), index)) : "";
		}

		// A user's click or choice: onAction with the control (and the pressed state, or the item's id and index).
		void Act(XElement element, params object[] args)
		{
			string onAction = Attr(element, "onAction");
			if (onAction == null)
				return;
			fWindow?.BeforeAction();
			Call(onAction, new object[] { new RibbonControl(Attr(element, "id")) }.Concat(args).ToArray());
			fWindow?.AfterAction();
		}

		// Office swallows an add-in's callback errors; the host says them on the console.
		object Call(string name, params object[] args)
		{
			MethodInfo method = fRibbon.GetType().GetMethod(name, BindingFlags.Instance | BindingFlags.Public);
			if (method == null)
			{
				Console.Error.WriteLine("Ribbon callback not found: " + name);
				return null;
			}
			try
			{
				return method.Invoke(fRibbon, args);
			}
			catch (TargetInvocationException e)
			{
				Console.Error.WriteLine("Ribbon callback " + name + ": " + e.InnerException);
				return null;
			}
		}

		static IEnumerable<XElement> Children(XElement parent, string name) => parent.Descendants().Where(e => e.Name.LocalName == name);

		static string Attr(XElement element, string name) => (string)element.Attribute(name);
	}
}
