/*
 * End-to-end tests of the Firmware Update tab against the simulated splicer. A splicer is plugged
 * in by writing its info file and a splicer.plugged file naming it, and unplugged by deleting
 * splicer.plugged. The tests click the tab's buttons, answer message boxes and the file dialog
 * through TestHost, and check the status strip and Pcug's errorMessage. WithSplicer saves
 * XMLTag.FILE_NAME before each test and restores and reloads it afterwards. Selnodor builds update
 * files in the same three steps as the update server.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Windows.Forms;
using Xunit;

namespace DATACONNECTION.Tests
{
    /// <summary>The Firmware Update tab writing the simulated splicer's flash (stubs/Fsm12) as a user does.</summary>
    public class FirmwareUpgradeTests
    {
        private static Control Find(string name)
        {
            FormMain main = TestHost.Main;
            return TestHost.Ui(() =>
            {
                // The Update tab is selected first, so its controls are shown and the search
                // starts there. The [0] throws if no control has the name.
                TabControl tabs = main.Controls.OfType<TabControl>().First();
                tabs.SelectedTab = tabs.TabPages.Cast<TabPage>().First(page => page.Text == FsmText.TAB_CAPTION_UPDATE);
                return tabs.SelectedTab.Controls.Find(name, true)[0];
            });
        }

        private static string Status()
        {
            // The status text is the first item of FormMain's first StatusStrip, which Plug and
            // Unplug wait on.
            return TestHost.Ui(() => TestHost.Main.Controls.OfType<StatusStrip>().First().Items[0].Text);
        }

        private static Pcug TabPcug()
        {
            // The Pcug used for upgrades is the private pcug_ field of the TabFormUpgrade that is
            // the target of FormMain.SetStartup's delegate.
            return (Pcug)typeof(TabFormUpgrade).GetField("pcug_", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(FormMain.SetStartup.Target);
        }

        // Plugs in a 12S of the given version (and data lines) and waits for its information.
        private static void Plug(string name, string version, string more = "")
        {
            // The INF line is what the simulated splicer reports, and more adds further lines such
            // as FLASH|WORN=58.
            File.WriteAllText(name + ".txt", "INF|MODELNAME=12S|FIRMVER=" + version + "|SERNUM=S5|LICENSEDAREA=WORLD\n" + more);
            // Writing the full path of the info file into splicer.plugged plugs the splicer in.
            // The wait ends once USB is ready and the status shows the version.
            File.WriteAllText("splicer.plugged", Path.GetFullPath(name + ".txt"));
            Assert.True(TestHost.WaitFor(() => FsmUSBComm.isReady && Status().Contains("Version: " + version)));
        }

        // A .selnodor as the update server makes one: S-records with model and version where Pcug
        // reads them, gzip, then the scatter.
        private static string Selnodor(string version)
        {
            string image = FirmwareFileTests.S3(0x07000000, Encoding.ASCII.GetBytes("code of " + version)) + "\r\n"
                + FirmwareFileTests.S3(0x073AFFD0, FirmwareFileTests.Field("12S")) + "\r\n"
                + FirmwareFileTests.S3(0x073AFFE0, FirmwareFileTests.Field(version)) + "\r\n";
            byte[] compressed = null, shuffled = null;
            Compress.GZipCompress(Encoding.ASCII.GetBytes(image), ref compressed);
            Compress.ShuffleEX(compressed, ref shuffled, true, 3);
            // The file is named after the version, so building the same version again overwrites
            // it in the working directory.
            File.WriteAllBytes(version + ".selnodor", shuffled);
            return Path.GetFullPath(version + ".selnodor");
        }

        // Clicks "Install using an update file" and picks the file as a user does: its name typed
        // into the open dialog, then Open. Returns the next message, answered with the given result.
        private static string UpgradeFromFile(string file, DialogResult answer = DialogResult.OK)
        {
            Button button = (Button)Find("btnUpgradeFromFile");
            Assert.True(TestHost.WaitFor(() => button.Enabled));
            // The click is posted, so that the test thread is free to fill in the file dialog it
            // opens.
            TestHost.Post(() => button.PerformClick());
            TestHost.AnswerFileDialog(file);
            return TestHost.CloseModal(answer);
        }

        // Runs the test and puts back what a splicer's newer firmware rewrites (definition.xml).
        private static void WithSplicer(Action test)
        {
            FormMain main = TestHost.Main;
            // The file's bytes are kept in memory and written back in finally, even when the test
            // fails.
            byte[] definition = File.ReadAllBytes(XMLTag.FILE_NAME);
            try
            {
                test();
            }
            finally
            {
                File.Delete("splicer.plugged");
                File.WriteAllBytes(XMLTag.FILE_NAME, definition);
                // The definitions are reloaded from the restored file, so later tests see the ones
                // from before the firmware write.
                FsmParam.DefineAllParametersFromFile();
            }
        }

        private static void Unplug()
        {
            File.Delete("splicer.plugged");
            Assert.True(TestHost.WaitFor(() => Status() == FsmText.LABEL_DESCONNECT));
        }

        [Fact]
        public void UpgradeFromFileRefusesAnEqualVersionAndADamagedFileThenWritesANewerOne()
        {
            WithSplicer(() =>
            {
                Plug("upgrade", "V9.00");
                // For the same version as the splicer, the compare-version message comes up
                // instead of the confirmation.
                Assert.Contains(FsmText.MESSAGE_COMPARE_VERSION("V9.00", "V9.00"), UpgradeFromFile(Selnodor("V9.00")));
                // V10.00 is newer than V9.00: offered (and declined here), not refused.
                Assert.Contains(FsmText.MESSAGE_BEFORE_FIRMWARE_UPGRADE, UpgradeFromFile(Selnodor("V10.00"), DialogResult.Cancel));
                // Only the first 60 bytes of a good file are kept, which cuts the gzip stream off,
                // so extraction fails with ERROR_FILE_EXTRACT.
                File.WriteAllBytes("damaged.selnodor", File.ReadAllBytes(Selnodor("V9.10")).Take(60).ToArray());
                Assert.Contains(FsmText.ERROR_FILE_EXTRACT, UpgradeFromFile(Path.GetFullPath("damaged.selnodor")));

                Assert.Contains(FsmText.MESSAGE_BEFORE_FIRMWARE_UPGRADE, UpgradeFromFile(Selnodor("V9.10")));
                // Confirming starts the write. The success message may take up to 30 s, after
                // which the splicer comes back reporting V9.10.
                Assert.Contains(FsmText.MESSAGE_UPDATE_SUCCEED_AND_RESTART, TestHost.CloseModal(DialogResult.OK, 30000));
                Assert.True(TestHost.WaitFor(() => FsmUSBComm.isReady && Status().Contains("Version: V9.10")));
                Unplug();
            });
        }

        [Fact]
        public void AWornSectorFailsVerifyAndAPulledCableLeavesAReplyMissing()
        {
            WithSplicer(() =>
            {
                // Sector 58 holds model and version; it takes no writes.
                Plug("worn", "V9.00", "FLASH|WORN=58\n");
                string file = Selnodor("V9.10");
                Assert.Contains(FsmText.MESSAGE_BEFORE_FIRMWARE_UPGRADE, UpgradeFromFile(file));
                Assert.Contains(FsmText.ERROR_FAILED_UPGRADING_FIRMWARE, TestHost.CloseModal(DialogResult.OK, 30000));
                // Pcug names the sector whose verify failed.
                Assert.Equal("Verify Error : Sector 58", TabPcug().errorMessage);

                // Still in upgrade mode: the second try writes at once, and the cable is pulled.
                Assert.True(FsmUSBComm.isUpgradeMode);
                Assert.Contains(FsmText.MESSAGE_BEFORE_FIRMWARE_UPGRADE, UpgradeFromFile(file));
                ToolStripProgressBar progress = (ToolStripProgressBar)((StatusStrip)Find("statusStrip1")).Items["progressBar"];
                // The cable is pulled only after the progress bar has moved, so it happens during
                // the write and not before it.
                Assert.True(TestHost.WaitFor(() => progress.Value >= 1));
                File.Delete("splicer.plugged");
                Assert.Contains(FsmText.ERROR_FAILED_UPGRADING_FIRMWARE, TestHost.CloseModal(DialogResult.OK, 30000));
                // Whether a send or a receive fails depends on when the pull lands, so both are
                // accepted.
                Assert.Matches(@"Error \( (Send|Receive) \)", TabPcug().errorMessage);
                Assert.Equal(FsmText.LABEL_DESCONNECT, Status());
            });
        }

        [Fact]
        public void AnOlderSplicerIsOfferedTheUpgradeAndDownloadAndUpgradeInstallsTheServersFirmware()
        {
            Button check = (Button)Find("btnCheckUpdate"), download = (Button)Find("btnDownloadAndUpgrade");
            Assert.True(TestHost.WaitFor(() => check.Enabled));
            TestHost.Ui(() => check.PerformClick());
            // Both the check against the update server and the re-enabling of the button must
            // finish before latestFirmware is read.
            Assert.True(TestHost.WaitFor(() => VersionManager.isCheckedLatest && check.Enabled));
            Assert.Equal("V1.20", VersionManager.latestFirmware.version);
            // The timer's interval is saved and put back in finally, where the timer is also left
            // stopped. For this test the timer is stopped and its interval set to 2 s.
            int held = TestHost.VersionTimer.Interval;
            TestHost.Ui(() => { TestHost.VersionTimer.Stop(); TestHost.VersionTimer.Interval = 2000; });    // the program's
            try
            {
                WithSplicer(() =>
                {
                    Plug("older", "V1.10");
                    // A splicer older than the server's V1.20 is offered the update at once.
                    // Cancel declines it, so that the Download and Upgrade button can be tested
                    // instead.
                    Assert.Contains(FsmText.MESSAGE_NEW_FIRMWARE_FOUND_AND_ASK, TestHost.CloseModal(DialogResult.Cancel));

                    Assert.True(TestHost.WaitFor(() => download.Enabled));
                    TestHost.Post(() => download.PerformClick());
                    Assert.Contains(FsmText.MESSAGE_BEFORE_FIRMWARE_UPGRADE, TestHost.CloseModal());
                    Assert.Contains(FsmText.MESSAGE_UPDATE_SUCCEED_AND_RESTART, TestHost.CloseModal(DialogResult.OK, 30000));
                    // The splicer comes back with the firmware version the server listed.
                    Assert.True(TestHost.WaitFor(() => FsmUSBComm.isReady && Status().Contains("Version: V1.20")));
                    Unplug();
                });
            }
            finally
            {
                TestHost.Ui(() => { TestHost.VersionTimer.Stop(); TestHost.VersionTimer.Interval = held; });
            }
        }
    }
}
