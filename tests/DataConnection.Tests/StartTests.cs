/*
 * Checks the main window's state at start. It renders the tab layout as one string by walking the
 * control tree, and compares it with the expected captions. It also checks that the status bar
 * reads DISCONNECTED, that the settings file exists, and that each group of both models' parameter
 * tables has entries.
 */
using System.Collections;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Xunit;

namespace DATACONNECTION.Tests
{
    public class StartTests
    {
        // Each tab's caption with the captions of the tabs inside it, e.g. "Memory[Splice Result[] Camera Image[]]".
        private static string Captions(Control control)
        {
            TabControl tabs = control as TabControl;
            // A control that is not a tab control adds only the captions of tab controls somewhere
            // below it, joined with nothing between them, so a page with no tabs inside shows as
            // [].
            if (tabs == null)
                return string.Concat(control.Controls.Cast<Control>().Select(Captions));
            return string.Join(" ", tabs.TabPages.Cast<TabPage>().Select(page => page.Text + "[" + Captions(page) + "]"));
        }

        [Fact]
        public void MainWindowOpensDisconnectedWithItsTabsAndDefinitions()
        {
            FormMain main = TestHost.Main;
            string tabs = TestHost.Ui(() => Captions(main));
            Assert.Equal("Memory[Splice Result[] Camera Image[]] Settings[Splice Mode Settings[] Heater Mode Settings[] Other Settings[]] Live Video[] Firmware Update[]", tabs);
            Assert.Equal("DISCONNECTED", TestHost.Ui(() => main.Controls.OfType<StatusStrip>().First().Items[0].Text));
            Assert.True(File.Exists(@"C:\Elnozo\12Series\DataConnection\fsmdc.ini"));
            foreach (Hashtable table in new[] { FsmParam.parametersTable12S, FsmParam.parametersTable12R })
                foreach (string group in new[] { "SPL", "HEAT", "UTY", "MEM" })
                    Assert.NotEqual(0, ((ParameterCollection)table[group]).Count);
        }
    }
}
