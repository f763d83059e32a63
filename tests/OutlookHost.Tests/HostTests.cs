using System;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using k19Outlook2010AddIn;
using Microsoft.Win32;
using OutlookHost;
using Tests.Common;
using Xunit;
using Outlook = Microsoft.Office.Interop.Outlook;

namespace OutlookHost.Tests
{
	public sealed class HostTests : IDisposable
	{
		const string StatusKey = @"Software\DalleTia_Corp\KoryaV19\Addin2007";
		static readonly string Samples = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SampleItems");
		Host fHost;

		public HostTests()
		{
			Registry.CurrentUser.DeleteSubKeyTree(StatusKey, false);
		}

		public void Dispose()
		{
			fHost?.Shutdown();
			Application.DoEvents();
		}

		// As in a new Outlook process, the add-in's shared objects (its VSTO factory, its module's globals) are not there yet.
		Host Start(string version)
		{
			const BindingFlags shared = BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic;
			typeof(ThisAddIn).Assembly.GetType("k19Outlook2010AddIn.Globals").GetField("_factory", shared).SetValue(null, null);
			foreach (FieldInfo field in typeof(AddinGlobals).GetFields(shared).Where(f => !f.IsLiteral && !f.IsInitOnly))
				field.SetValue(null, field.FieldType.IsValueType ? Activator.CreateInstance(field.FieldType) : null);
			fHost = Host.Start(Samples, version);
			fHost.Explorer.Show();
			Application.DoEvents();
			return fHost;
		}

		static string[] Items(ComboBox list) => list.Items.Cast<object>().Select(o => o.ToString()).ToArray();

		// The add-in loads into the host, its ribbon shows with the items; the pair chosen there is
		// the one shown after a restart.
		[Fact]
		public void RibbonShowsAndTheChosenPairIsBackAfterARestart()
		{
			Start(Host.Outlook2010);
			Assert.Equal(5, fHost.Explorer.Items.Items.Count);
			ComboBox pairs = (ComboBox)fHost.Explorer.Ribbon.Find("K19_SelectEngine");
			Assert.Equal(new[] { "English → 日本語", "日本語 → English" }, Items(pairs));
			Assert.Equal(0, pairs.SelectedIndex);
			pairs.SelectedIndex = 1;
			Application.DoEvents();
			Assert.Equal(new[] { "一般", "技術" }, Items((ComboBox)fHost.Explorer.Ribbon.Find("K19_SelectStyle")));
			fHost.Shutdown();
			Assert.True(fHost.Explorer.IsDisposed);

			Start(Host.Outlook2010);
			Assert.Equal(1, ((ComboBox)fHost.Explorer.Ribbon.Find("K19_SelectEngine")).SelectedIndex);
		}

		// With more than two pairs, the buttons and the style list follow the source and target
		// once the host refreshes them: disabled for a pair the engine lacks, enabled again for one it has.
		[Fact]
		public void UnavailablePairDisablesTheButtons_AnAvailableOneEnablesThemAgain()
		{
			using (new EngineDataFile(EngineDataFile.Multi))
			{
				RibbonView ribbon = Start(Host.Outlook2010).Explorer.Ribbon;
				((ComboBox)ribbon.Find("K19_SelectSource")).SelectedIndex = 2;
				((ComboBox)ribbon.Find("K19_SelectTarget")).SelectedIndex = 0;
				Application.DoEvents();
				Assert.False(ribbon.Find("K19_Translation1Overwrite").Enabled);
				Assert.False(ribbon.Find("K19_SelectStyle").Enabled);

				((ComboBox)ribbon.Find("K19_SelectTarget")).SelectedIndex = 1;
				Application.DoEvents();
				Assert.True(ribbon.Find("K19_Translation1Overwrite").Enabled);
				Assert.True(ribbon.Find("K19_SelectStyle").Enabled);
			}
		}

		// As Outlook 2007 the explorer shows the add-in's toolbar; its pair combo switches the
		// toolbar's pair (and style list) and its overwrite button translates the selected item into a new one.
		[Fact]
		public void Outlook2007ToolbarSwitchesPairAndTranslatesTheSelectedItem()
		{
			Start("12.0.0.6423");
			Assert.Null(fHost.Explorer.Ribbon);
			ComboBox[] combos = fHost.Explorer.Toolbar.Controls.OfType<ComboBox>().ToArray();
			Button[] buttons = fHost.Explorer.Toolbar.Controls.OfType<Button>().ToArray();
			Assert.Equal(2, combos.Length);
			Assert.Contains(buttons, b => b.Text == "ヘルプ");
			combos[0].SelectedIndex = 1;
			Assert.Equal(new[] { "一般", "技術" }, Items(combos[1]));
			combos[0].SelectedIndex = 0;
			Assert.Equal(new[] { "一般", "ビジネス" }, Items(combos[1]));

			fHost.Explorer.Items.Items.Cast<ListViewItem>().Single(r => r.Text == "Thank you").Selected = true;
			buttons.Single(b => b.Text == "上書き翻訳").PerformClick();
			ListViewItem copy = fHost.Explorer.Items.Items[5];
			Assert.Equal("[J]Thank you", copy.Text);
			LVXHELPERLib.XlateHelper engine = new LVXHELPERLib.XlateHelper();
			engine.SetEnginePairAndPrefs("English to Japanese", "");
			Assert.Equal(engine.SyncTranslate("Thank you for the book. It was a good book."), copy.SubItems[2].Text);
			Assert.Contains(Application.OpenForms.OfType<InspectorForm>(), f => f.Text == "[J]Thank you");
		}

		// A touch toggle in an item's ribbon turns the hover check on; the host's loop makes its
		// timer tick, so the sentence under the pointer goes to the translation viewer.
		[Fact]
		public void TouchToggleMakesTheHoverCheckTick()
		{
			Start("12.0.0.6423");
			((Outlook.OutlookItem)fHost.Explorer.Items.Items[2].Tag).Display();
			InspectorForm inspector = Application.OpenForms.OfType<InspectorForm>().Single();
			// Clear of the touch viewer, which opens at the screen's corner.
			inspector.Location = new System.Drawing.Point(450, 350);
			Application.DoEvents();
			CheckBox touch = (CheckBox)inspector.Ribbon.Find("K19_TouchTrans");
			touch.Checked = true;
			Application.DoEvents();
			Assert.False(inspector.Ribbon.Find("K19_TouchDict").Enabled);
			TextBox editor = inspector.Editor;
			System.Drawing.Point at = editor.GetPositionFromCharIndex(1);
			Cursor.Position = editor.PointToScreen(new System.Drawing.Point(at.X + 2, at.Y + 4));
			Assert.True(Ui.PumpUntil(() => Application.OpenForms.Cast<Form>().Any(f => !(f is InspectorForm) && Shows(f, "おはよう。"))));
			touch.Checked = false;
		}

		static bool Shows(Control control, string text) =>
			control.Controls.Cast<Control>().Any(c => (c.Text ?? "").Contains(text) || Shows(c, text));
	}
}
