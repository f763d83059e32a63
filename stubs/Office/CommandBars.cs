// Stand-in for Office's command bars (office.dll, Microsoft.Office.Core), the toolbars of Outlook 2007:
// an explorer's CommandBars holds the bars, a bar holds its controls (buttons and combo boxes), and a
// control's Execute raises its Click or Change event as a user's click or choice does in Office.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Reflection;

namespace Microsoft.Office.Core
{
	/// <summary>
	/// Models the bar tree in memory. CommandBars owns a list of bars, each bar owns a
	/// CommandBarControls list, and each control keeps its owner so that Delete removes it from
	/// that list. Indexers and Before positions are 1-based, and enumeration walks a copy, so
	/// deleting while enumerating is allowed. Nothing is drawn, and events fire only through
	/// Execute: a button raises Click, with CancelDefault left unused, and a combo box raises
	/// Change.
	/// </summary>
	public enum MsoControlType
	{
		msoControlButton = 1,
		msoControlEdit = 2,
		msoControlDropdown = 3,
		msoControlComboBox = 4
	}

	public enum MsoButtonStyle
	{
		msoButtonAutomatic = 0,
		msoButtonIcon = 1,
		msoButtonCaption = 2,
		msoButtonIconAndCaption = 3
	}

	public enum MsoComboStyle
	{
		msoComboNormal = 0,
		msoComboLabel = 1
	}

	public enum MsoBarPosition
	{
		msoBarTop = 1
	}

	public enum MsoBarProtection
	{
		msoBarNoProtection = 0,
		msoBarNoVerticalDock = 32
	}

	public delegate void _CommandBarButtonEvents_ClickEventHandler(CommandBarButton Ctrl, ref bool CancelDefault);

	public delegate void _CommandBarComboBoxEvents_ChangeEventHandler(CommandBarComboBox Ctrl);

	public class CommandBars : IEnumerable
	{
		readonly List<CommandBar> fBars = new List<CommandBar>();

		public int Count => fBars.Count;

		// 1-based index or the bar's name.
		public CommandBar this[object Index] =>
			Index is string name ? fBars.Find(b => b.Name == name) : fBars[Convert.ToInt32(Index) - 1];

		public CommandBar Add(object Name = null, object Position = null, object MenuBar = null, object Temporary = null)
		{
			var bar = new CommandBar(this, IsGiven(Name) ? Convert.ToString(Name) : "Custom " + (fBars.Count + 1));
			fBars.Add(bar);
			return bar;
		}

		internal void Remove(CommandBar bar) => fBars.Remove(bar);

		public IEnumerator GetEnumerator() => fBars.ToArray().GetEnumerator();

		internal static bool IsGiven(object arg) => arg != null && !(arg is Missing);
	}

	public class CommandBar
	{
		readonly CommandBars fOwner;

		internal CommandBar(CommandBars owner, string name)
		{
			fOwner = owner;
			Name = name;
			Controls = new CommandBarControls();
		}

		public string Name { get; set; }
		public CommandBarControls Controls { get; }
		public bool Visible { get; set; }
		public MsoBarProtection Protection { get; set; }

		public void Delete() => fOwner.Remove(this);
	}

	public class CommandBarControls : IEnumerable
	{
		readonly List<CommandBarControl> fControls = new List<CommandBarControl>();

		public int Count => fControls.Count;

		public CommandBarControl this[object Index] => fControls[Convert.ToInt32(Index) - 1];

		// Type: an MsoControlType (a button when left out); Before: the 1-based position to insert at.
		public CommandBarControl Add(object Type = null, object Id = null, object Parameter = null, object Before = null, object Temporary = null)
		{
			// Id and Temporary are ignored here, so every control is a new custom one; in Office,
			// Id picks a built-in control to copy.
			var type = CommandBars.IsGiven(Type) ? (MsoControlType)Convert.ToInt32(Type) : MsoControlType.msoControlButton;
			CommandBarControl control;
			switch (type)
			{
				case MsoControlType.msoControlButton:
					control = new CommandBarButton(this);
					break;
				case MsoControlType.msoControlEdit:
				case MsoControlType.msoControlDropdown:
				case MsoControlType.msoControlComboBox:
					control = new CommandBarComboBox(this);
					break;
				default:
					throw new ArgumentException("Unsupported control type " + type, nameof(Type));
			}
			if (CommandBars.IsGiven(Parameter))
				control.Parameter = Convert.ToString(Parameter);
			if (CommandBars.IsGiven(Before))
				fControls.Insert(Convert.ToInt32(Before) - 1, control);
			else
				fControls.Add(control);
			return control;
		}

		internal void Remove(CommandBarControl control) => fControls.Remove(control);

		public IEnumerator GetEnumerator() => fControls.ToArray().GetEnumerator();
	}

	public class CommandBarControl
	{
		readonly CommandBarControls fOwner;

		internal CommandBarControl(CommandBarControls owner)
		{
			fOwner = owner;
		}

		public string Caption { get; set; } = "";
		public string Tag { get; set; } = "";
		public string Parameter { get; set; } = "";
		public bool BeginGroup { get; set; }
		public int Width { get; set; }
		public bool Enabled { get; set; } = true;
		public bool Visible { get; set; } = true;

		public void Delete() => fOwner.Remove(this);

		// What a user's click (button) or choice (combo box, after ListIndex is set) does.
		public virtual void Execute()
		{
		}
	}

	public class CommandBarButton : CommandBarControl
	{
		internal CommandBarButton(CommandBarControls owner) : base(owner)
		{
		}

		public MsoButtonStyle Style { get; set; }
		public stdole.IPictureDisp Picture { get; set; }

		public event _CommandBarButtonEvents_ClickEventHandler Click;

		public override void Execute()
		{
			bool cancelDefault = false;
			Click?.Invoke(this, ref cancelDefault);
		}
	}

	public interface _CommandBarComboBox
	{
		void AddItem(string Text, object Index = null);
	}

	public class CommandBarComboBox : CommandBarControl, _CommandBarComboBox
	{
		readonly List<string> fItems = new List<string>();
		int fListIndex;

		internal CommandBarComboBox(CommandBarControls owner) : base(owner)
		{
		}

		public MsoComboStyle Style { get; set; }
		public int DropDownWidth { get; set; }
		public int ListCount => fItems.Count;

		// 1-based; 0 when no item is chosen.
		public int ListIndex
		{
			get => fListIndex;
			set
			{
				if (value < 0 || value > fItems.Count)
					throw new ArgumentOutOfRangeException(nameof(value));
				fListIndex = value;
			}
		}

		public string get_List(int Index) => fItems[Index - 1];

		// Index: the 1-based position to insert at; the end when left out.
		public void AddItem(string Text, object Index = null)
		{
			if (CommandBars.IsGiven(Index))
				fItems.Insert(Convert.ToInt32(Index) - 1, Text);
			else
				fItems.Add(Text);
		}

		public void Clear()
		{
			fItems.Clear();
			fListIndex = 0;
		}

		public event _CommandBarComboBoxEvents_ChangeEventHandler Change;

		public override void Execute() => Change?.Invoke(this);
	}
}
