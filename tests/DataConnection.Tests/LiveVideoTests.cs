using System.Linq;
using System.Windows.Forms;
using Xunit;

namespace DATACONNECTION.Tests
{
    /// <summary>The Live Video tab with the simulated splicer's stream and keys.</summary>
    public class LiveVideoTests
    {
        private static TabControl Tabs
        {
            get { FormMain main = TestHost.Main; return TestHost.Ui(() => main.Controls.OfType<TabControl>().First()); }
        }

        // The Live Video tab shown as a user shows it, and its button of the given tag.
        private static Button Key(string tag)
        {
            TabControl tabs = Tabs;
            return TestHost.Ui(() =>
            {
                tabs.SelectedTab = tabs.TabPages.Cast<TabPage>().First(page => page.Text == FsmText.TAB_CAPTION_LIVE_VIDEO);
                return MemoryTests.Find<Button>(tabs.SelectedTab, b => (string)b.Tag == tag);
            });
        }

        [Fact]
        public void FramesReachBothViewsAKeyIsAckedAndATabChangeStopsTheVideo()
        {
            Button start = Key("STARTSTOP"), menu = Key("MENU");
            PictureBox[] views = TestHost.Ui(() => new[] { "pictureBoxL", "pictureBoxR" }.Select(name => (PictureBox)start.Parent.Controls[name]).ToArray());
            MemoryTests.Plug("splicer.txt");
            try
            {
                TestHost.Ui(() => start.PerformClick());
                Assert.True(TestHost.WaitFor(() => views[0].Image != null && views[1].Image != null && views[0].Image != views[1].Image));
                Assert.Equal(FsmText.BUTTON_STOP_VIDEO, TestHost.Ui(() => start.Text));
                // Sent while the frames come; a refused key would show the error.
                TestHost.Post(() => menu.PerformClick());
                Assert.Null(TestHost.CloseModal(DialogResult.OK, 1500));

                TestHost.Ui(() => Tabs.SelectedIndex = 0);
                Assert.False(FsmUSBComm.isVideoOn);
                Assert.True(TestHost.WaitFor(() => start.Text == FsmText.BUTTON_START_VIDEO && views[0].Image == null));
                System.Threading.Thread.Sleep(300);
                Assert.Null(TestHost.Ui(() => views[0].Image));
            }
            finally
            {
                SettingTests.Unplug();
            }
        }

        [Fact]
        public void AKeyWithoutASplicerShowsNotReady()
        {
            Button menu = Key("MENU");
            // The keys are greyed while no splicer is attached; pressed anyway, they are refused.
            TestHost.Post(() => { menu.Enabled = true; menu.PerformClick(); });
            Assert.EndsWith(FsmText.ERROR_SPLICER_NOT_READY, TestHost.CloseModal());
            TestHost.Ui(() => menu.Enabled = false);
        }
    }
}
