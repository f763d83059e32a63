/*
 * Walks the guidance viewer through a scenario over a real owner form. At each scene it checks the
 * title, the mark's screen bounds, the single visible icon's label and whether Next is enabled. It
 * then checks that closing the viewer disposes the mark and leaves no visible icon, whether the
 * viewer is closed at the end or partway through. It also checks that the executor refuses a null
 * owner or null data. The helpers grow a rectangle by the mark's margin and gather the owner's
 * live, visible icons.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DalleTia.Guidance;
using Xunit;

namespace Guidance.Tests
{
    public class GuidanceTests
    {
        // The viewer walks a scenario over a real owner form.
        [Fact]
        public void ViewerMarksEachSceneAndAdvances()
        {
            using (Form owner = new Form())
            {
                ToolStrip bar = new ToolStrip();
                ToolStripDropDownButton btLanguagePair = new ToolStripDropDownButton("pair") { Name = "btLanguagePair" };
                ToolStripMenuItem miEJ = new ToolStripMenuItem("EJ") { Name = "miEJ" };
                btLanguagePair.DropDownItems.Add(miEJ);
                bar.Items.Add(btLanguagePair);
                Panel panel = new Panel { Dock = DockStyle.Fill };
                TextBox txSource = new TextBox { Name = "txSource", Location = new Point(20, 20) };
                panel.Controls.Add(txSource);
                owner.Controls.Add(panel);
                owner.Controls.Add(bar);
                owner.Show();

                // Scenes 1 and 3 name an event and are expected to keep Next disabled until it
                // fires. Scene 2 names none and is expected to enable Next. Scene 4 has no target
                // and false as its sixth argument, and is expected to show no mark or icon.
                Scenario scenario = new Scenario("scenario", "", new Scene[] {
                    new Scene("1", "pick a pair", "btLanguagePair", null, "ToolTipText", true, "DropDownItemClicked"),
                    new Scene("2", "type", "txSource", null, null, true, null),
                    new Scene("3", "menu item", "miEJ", null, null, true, "Click"),
                    new Scene("4", "close the viewer", null, null, null, false, null),
                });
                ScenarioViewer viewer = new ScenarioViewer(owner);
                viewer.Scenario = scenario;
                viewer.Show(owner);
                // Pumps pending window messages once, so the viewer has shown its first scene
                // before its controls and the owner's forms are read.
                Application.DoEvents();
                Control title = viewer.Controls["labelSceneTitle"];
                Button next = (Button)viewer.Controls["buttonNext"];
                // Single fails if the viewer gave the owner no mark or more than one, so the same
                // mark is expected to move from scene to scene.
                GuidanceMark mark = owner.OwnedForms.OfType<GuidanceMark>().Single();

                Assert.Equal("1", title.Text);
                // The mark covers the button's screen rectangle grown by 6 pixels on each side.
                // For example, a 40x20 button at (100,50) gives a mark of 52x32 at (94,44).
                Assert.Equal(Inflate(bar.RectangleToScreen(btLanguagePair.Bounds)), mark.Bounds);
                Assert.Equal(GuidanceIconLabel.giLabelReturn, Icons(owner).Single().IconLabel);
                Assert.False(next.Enabled);

                miEJ.PerformClick();            // raises btLanguagePair.DropDownItemClicked
                Assert.Equal("2", title.Text);
                Assert.Equal(Inflate(panel.RectangleToScreen(txSource.Bounds)), mark.Bounds);
                Assert.Equal(GuidanceIconLabel.giLabelInputFinsh, Icons(owner).Single().IconLabel);
                Assert.True(next.Enabled);

                // Next is enabled only in scene 2, which waits for no event, so a click is what
                // moves the viewer on.
                next.PerformClick();
                Assert.Equal("3", title.Text);
                Assert.False(next.Enabled);

                // This click now raises Click on miEJ, the event scene 3 waits for. The
                // DropDownItemClicked it also raises belongs to scene 1, which is already past.
                miEJ.PerformClick();
                Assert.Equal("4", title.Text);
                Assert.False(mark.Visible);
                Assert.Empty(Icons(owner));
                Assert.False(next.Enabled);

                viewer.Close();
                Application.DoEvents();
                // After Close and one message pump, the mark is expected to be disposed, not just
                // hidden as it was in scene 4.
                Assert.True(mark.IsDisposed);
                Assert.Empty(Icons(owner));
            }
        }

        // The mark and label of the current scene go away when the viewer is closed mid-scenario.
        [Fact]
        public void ClosingViewerMidScenarioClearsMarkAndLabel()
        {
            // Here the viewer is closed while scene 1 still waits for its Click, so cleanup must
            // not depend on reaching the last scene.
            using (Form owner = new Form())
            {
                Button btTranslate = new Button { Name = "btTranslate" };
                owner.Controls.Add(btTranslate);
                owner.Show();
                ScenarioViewer viewer = new ScenarioViewer(owner);
                viewer.Scenario = new Scenario("s", "", new Scene[] {
                    new Scene("1", "click", "btTranslate", null, null, true, "Click"),
                    new Scene("2", "close the viewer", null, null, null, false, null),
                });
                viewer.Show(owner);
                Application.DoEvents();
                GuidanceMark mark = owner.OwnedForms.OfType<GuidanceMark>().Single();
                Assert.True(mark.Visible);
                Assert.Single(Icons(owner));

                viewer.Close();
                Application.DoEvents();

                Assert.True(mark.IsDisposed);
                Assert.Empty(Icons(owner));
            }
        }

        [Fact]
        public void StartGuidanceRefusesNullOwnerOrData()
        {
            using (GuidanceExecutor executor = new GuidanceExecutor())
            using (Form owner = new Form())
            {
                // Valid data is set first, so the null-owner call tests that check alone. The
                // owner is then valid while the data is null.
                executor.GuidanceData = new ScenarioCollection();
                Assert.Throws<ApplicationException>(() => executor.StartGuidance(null));
                executor.GuidanceData = null;
                Assert.Throws<ApplicationException>(() => executor.StartGuidance(owner));
            }
        }

        /// <summary>
        /// Rectangle is a struct, so r is a copy and the caller's value is unchanged. Width and
        /// height each grow by 12.
        /// </summary>
        private static Rectangle Inflate(Rectangle r)
        {
            r.Inflate(6, 6);
            return r;
        }

        /// <summary>
        /// Disposed or hidden icons are left out, so an empty result means no icon is showing.
        /// </summary>
        private static GuidanceIcon[] Icons(Form owner)
        {
            return owner.OwnedForms.OfType<GuidanceIcon>().Where(f => !f.IsDisposed && f.Visible).ToArray();
        }
    }
}
