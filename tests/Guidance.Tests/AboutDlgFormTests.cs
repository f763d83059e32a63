/*
 * Checks that the about dialog, built around the test assembly, shows that assembly's product name
 * and version among the texts of its controls once it is shown.
 */
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using DalleTia.AboutDialog;
using Xunit;

namespace Guidance.Tests
{
    public class AboutDlgFormTests
    {
        // The about box shows the given assembly's product name and version.
        [Fact]
        public void ShowsProductNameAndVersion()
        {
            using (AboutDlgForm f = new AboutDlgForm("KoryaV14", null, typeof(AboutDlgFormTests).Assembly))
            {
                f.Show();
                // Only the form's direct child controls are read, so both texts must sit on the
                // form itself; the version is matched as a substring of any one text.
                string[] texts = f.Controls.Cast<Control>().Select(c => c.Text).ToArray();
                Assert.Contains("Guidance Tests", texts);
                Assert.Contains(texts, t => t.Contains("3.2.1.0"));
            }
        }
    }
}
