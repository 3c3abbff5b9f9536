/*
 * Drives the Firmware Update tab of the shared main window against the update server that TestHost
 * runs. Each test rewrites the server's data file through Serve, and the server reads that file at
 * each request. Tests put the shipped data back in finally, so later tests see the original
 * versions. Controls are found by name with their tab selected and clicked on the UI thread, and
 * message boxes are closed through TestHost.CloseModal.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Microsoft.Win32;
using Xunit;

namespace DATACONNECTION.Tests
{
    /// <summary>The Firmware Update tab against the update server stand-in (TestHost runs it).</summary>
    public class UpgradeTests
    {
        /// <summary>
        /// The folder of the test assembly, which holds the shipped server data and the program's
        /// executable.
        /// </summary>
        private static readonly string TestFolder = Path.GetDirectoryName(typeof(TestHost).Assembly.Location);

        // A control of the upgrade tab in the program's main window, with that tab selected as a user does.
        private static T Find<T>(string name) where T : Control
        {
            FormMain main = TestHost.Main;
            return (T)TestHost.Ui(() =>
            {
                TabControl tabs = main.Controls.OfType<TabControl>().First();
                tabs.SelectedTab = tabs.TabPages.Cast<TabPage>().First(page => page.Text == FsmText.TAB_CAPTION_UPDATE);
                // Find searches every nested control of the selected page, and [0] throws when no
                // control has the name.
                return tabs.SelectedTab.Controls.Find(name, true)[0];
            });
        }

        // The stand-in serves its shipped data with the given text replaced (pairs: old, new).
        private static void Serve(params string[] replace)
        {
            // Each call starts again from the shipped copy, so replacements never pile up across
            // calls, and Serve() with no pairs restores it. An odd count of strings throws on
            // replace[i + 1].
            string data = File.ReadAllText(Path.Combine(TestFolder, TestHost.ServerData));
            for (int i = 0; i < replace.Length; i += 2)
                data = data.Replace(replace[i], replace[i + 1]);
            File.WriteAllText(TestHost.ServerData, data);
        }

        [Fact]
        public void CheckShowsLatestFirmwareAndReportsUnreachableServer()
        {
            Button check = Find<Button>("btnCheckUpdate");
            Label version = Find<Label>("lblVersion"), date = Find<Label>("lblDate"), size = Find<Label>("lblSize");
            // The test clicks only once the button is enabled.
            Assert.True(TestHost.WaitFor(() => check.Enabled));
            Serve("firmware.version=V1.20", "firmware.version=V1.30", "firmware.date=2024/06/01", "firmware.date=2024/09/30");
            try
            {
                TestHost.Ui(() => check.PerformClick());
                // The check finishes asynchronously, so the test waits for the served version and
                // the enabled button together.
                Assert.True(TestHost.WaitFor(() => version.Text == "V1.30" && check.Enabled));
                Assert.Equal("2024/09/30", TestHost.Ui(() => date.Text));
                Assert.EndsWith(" bytes", TestHost.Ui(() => size.Text));
            }
            finally
            {
                Serve();
            }

            // With the server killed, the check shows a network error box, which CloseModal closes
            // and returns as text, and the date label shows the receive error. StartServer reuses
            // the port it had, which the ini names for later tests.
            TestHost.StopServer();
            try
            {
                TestHost.Ui(() => check.PerformClick());
                Assert.Contains(FsmText.ERROR_NETWORK_CONNECTION, TestHost.CloseModal());
                Assert.True(TestHost.WaitFor(() => check.Enabled));
                Assert.Equal(FsmText.LABEL_RECEIVE_ERROR, TestHost.Ui(() => date.Text));
            }
            finally
            {
                TestHost.StartServer();
            }
        }

        [Fact]
        public void VersionsComparedWithTheServers()
        {
            FormMain main = TestHost.Main;    // its upgrade tab shows what VersionManager reads
            // The address of the update information, built from the same two ini values the tab
            // uses.
            string url = IniFile.SelnodorServerName.value + IniFile.locationUpdateInformation.value;
            string current = VersionManager.currentFirmwareVersion;
            try
            {
                Serve("program.version=1.0.0.0", "program.version=9.9.9.9");
                // The call returns false here, yet it still sets the comparison flags that the
                // next asserts read.
                Assert.False(TestHost.Ui(() => VersionManager.GetUpdateInformation(url)));
                Assert.True(VersionManager.isNewerPcSoftwareFound);
                // The served firmware is V1.20. V1.10 is older, so newer firmware is found. V1.20
                // counts as latest. With an empty version, none is found.
                VersionManager.SetCurrentFirmwareVersion("V1.10");
                Assert.True(VersionManager.isNewerFirmwareFound);
                VersionManager.SetCurrentFirmwareVersion("V1.20");
                Assert.False(VersionManager.isNewerFirmwareFound);
                Assert.True(VersionManager.isLatestFirmware);
                VersionManager.SetCurrentFirmwareVersion("");    // no splicer
                Assert.False(VersionManager.isNewerFirmwareFound);

                // Compared part by part as numbers: 10 is above 9, and above this program's version.
                Serve("firmware.version=V1.20", "firmware.version=V10.00", "program.version=1.0.0.0", "program.version=10.0.0.0");
                Assert.False(TestHost.Ui(() => VersionManager.GetUpdateInformation(url)));
                Assert.True(VersionManager.isNewerPcSoftwareFound);
                VersionManager.SetCurrentFirmwareVersion("V9.00");
                Assert.True(VersionManager.isNewerFirmwareFound);

                Serve();    // 1.0.0.0, below this program's version
                Assert.False(TestHost.Ui(() => VersionManager.GetUpdateInformation(url)));
                Assert.False(VersionManager.isNewerPcSoftwareFound);
            }
            finally
            {
                Serve();
                // current may be null, and then an empty version is restored instead.
                VersionManager.SetCurrentFirmwareVersion(current ?? "");
            }
        }

        [Fact]
        public void NewerProgramWritesAutoupdateSectionAndStartsAutoUpdate()
        {
            Button check = Find<Button>("btnCheckUpdate");
            Assert.True(TestHost.WaitFor(() => check.Enabled));
            // The tab closes the main window through the delegate FormMain hands it; the run shares
            // that window, so the close is only noted here.
            TabFormUpgrade tab = (TabFormUpgrade)FormMain.SetStartup.Target;
            // The original delegate is kept and put back in finally, because every test shares
            // this tab.
            DelCloseMainForm close = tab.CloseMainForm;
            bool closed = false;
            tab.CloseMainForm = () => closed = true;
            // A higher program version makes the check offer the program's own update, whose
            // message is confirmed with OK.
            Serve("program.version=1.0.0.0", "program.version=9.9.9.9", "program.date=2024/01/15", "program.date=9999/12/31");
            try
            {
                TestHost.Ui(() => check.PerformClick());
                Assert.Contains(FsmText.MESSAGE_UPDATE_ITSSELF, TestHost.CloseModal(DialogResult.OK));
                // After confirming, the tab closes the main window through the swapped delegate
                // and AutoUpdate's log appears in the working folder. The update ini then holds
                // the AutoUpdate state, and the log names the package address built from the
                // server setting.
                Assert.True(TestHost.WaitFor(() => closed && File.Exists("AutoUpdate.log")));
                Assert.Equal("AutoUpdate", IniFileForUpdate.updateState.value);
                Assert.True(TestHost.WaitFor(() => File.ReadAllText("AutoUpdate.log").Contains(
                    "update DataConnection12.exe (DC12) in C:\\Program Files\\Elnozo\\Data Connection For 12 Series\\ to version 9999 from "
                    + IniFile.SelnodorServerName.value + "/dev/splicers/12Series/Update/DataConnection/DC12_1000.selnodor")));
            }
            finally
            {
                tab.CloseMainForm = close;
                Serve();
            }
        }

        [Fact]
        public void StartupCheckBoxMakesAndRemovesTheShortcut()
        {
            CheckBox box = Find<CheckBox>("cbxStartupCheck");
            Assert.True(TestHost.WaitFor(() => box.Enabled));
            // The path comes from the Common Startup value that TestHost wrote to the run's
            // registry.
            string shortcut = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Microsoft\Windows\CurrentVersion\Explorer\User Shell Folders")
                .GetValue("Common Startup") + @"\DataConnectionFor12Series.lnk";
            bool was = TestHost.Ui(() => box.Checked);
            // The box is turned to the opposite state and back, so it ends as it was found. Each
            // change must make or remove the shortcut and store the setting at once.
            foreach (bool on in new[] { !was, was })
            {
                TestHost.Ui(() => box.Checked = on);
                Assert.Equal(on, File.Exists(shortcut));
                Assert.Equal(on, IniFile.startupCheck.value);
            }
        }

        [Fact]
        public void StartedWithStartupCheckClosesWhenNothingIsNew()
        {
            // The running server's address, written into the child program's ini so that it asks
            // the same server.
            string server = TestHost.Ui(() => IniFile.SelnodorServerName.value);
            // The child program runs in a folder of its own, with a copy of the definition file
            // and an ini that names the server and CancelDate.
            string folder = Directory.CreateDirectory("startup-check").FullName;
            File.Copy(XMLTag.FILE_NAME, Path.Combine(folder, XMLTag.FILE_NAME), true);
            File.WriteAllText(Path.Combine(folder, IniFileForUpdate.FILE_NAME),
                "[fsmdc]\r\nServer=" + server + "\r\nCancelDate=9999/12/31\r\n");
            // Started with StartupCheck, the program must exit by itself with code 0. A program
            // still running after 30 seconds is killed so the run does not hang, and the test then
            // fails.
            ProcessStartInfo start = new ProcessStartInfo(Path.Combine(TestFolder, "DataConnection12.exe"), "StartupCheck");
            start.UseShellExecute = false;
            start.WorkingDirectory = folder;
            using (Process program = Process.Start(start))
            {
                bool exited = program.WaitForExit(30000);
                if (!exited)
                    program.Kill();
                Assert.True(exited);
                Assert.Equal(0, program.ExitCode);
            }
        }
    }
}
