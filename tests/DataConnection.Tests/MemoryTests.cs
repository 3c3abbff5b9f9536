using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Xunit;

namespace DATACONNECTION.Tests
{
    /// <summary>The Memory tab's Splice Result and Camera Image pages with the simulated splicer.</summary>
    public class MemoryTests
    {
        // The first control of type T under root, depth first, that matches.
        internal static T Find<T>(Control root, Func<T, bool> match) where T : Control
        {
            foreach (Control control in root.Controls)
            {
                T found = control as T;
                if (found == null || !match(found))
                    found = Find(control, match);
                if (found != null)
                    return found;
            }
            return null;
        }

        // The splicer of the given data file plugged in, and the program ready for it.
        internal static void Plug(string dataFile)
        {
            File.WriteAllText("splicer.plugged", dataFile);
            Assert.True(TestHost.WaitFor(() => FsmUSBComm.isReady, 30000));
        }

        // A page of the Memory tab, shown as a user shows it.
        private static T Page<T>(string caption) where T : TabPage
        {
            FormMain main = TestHost.Main;
            return TestHost.Ui(() =>
            {
                TabControl tabs = main.Controls.OfType<TabControl>().First();
                tabs.SelectedIndex = 0;
                T page = Find<T>(tabs, p => p.Text == caption);
                ((TabControl)page.Parent).SelectedTab = page;
                return page;
            });
        }

        // The Camera Image page with its image number box and download button, the 12S plugged in.
        private static TabPageCameraImage CameraImagePage(out TextBox numbers, out Button download)
        {
            TabPageCameraImage page = Page<TabPageCameraImage>(FsmText.TAB_CAPTION_CAMERA_IMAGE);
            numbers = TestHost.Ui(() => Find<TextBox>(page, t => true));
            download = TestHost.Ui(() => Find<Button>(page, b => b.Text == FsmText.BUTTON_IMAGE_DOWNLOAD));
            Plug("splicer.txt");
            return page;
        }

        [Theory]
        [InlineData("splicer.txt", 3, 2, "0.35 dB|Large Angle|Large Loss", "0.35 dB")]
        [InlineData("splicer-12r.txt", 8, 7, "4|0.01 dB|Large Loss", "0.01 dB")]
        public void SpliceResultsDownloadARowARecordOrFiber(string dataFile, int rows, int row, string cells, string red)
        {
            TabPageParameter page = Page<TabPageParameter>(FsmText.TAB_CAPTION_SPLICE_RESULT);
            DataGridView grid = TestHost.Ui(() => Find<DataGridView>(page, g => true));
            Plug(dataFile);
            try
            {
                TestHost.Ui(() => Find<Button>(page, b => b.Text == FsmText.BUTTON_DOWNLOAD_ALL_MEMORY).PerformClick());
                Assert.True(TestHost.WaitFor(() => !FsmUSBComm.isBusy && grid.RowCount == rows));
                string shown = TestHost.Ui(() => string.Join("|", grid.Rows[row].Cells.Cast<DataGridViewCell>()
                    .Select(c => (string)c.Value).Where(v => cells.Split('|').Contains(v))));
                Assert.Equal(cells, shown);
                // The loss of a splice with error E03 is red; a record's first row is headed with its number.
                Assert.Equal(DCVisual.GridCell.COLOR_FORE_MEM_ERR, TestHost.Ui(() =>
                    grid.Rows[row].Cells.Cast<DataGridViewCell>().First(c => (string)c.Value == red).Style.ForeColor));
                Assert.Equal("No.1", TestHost.Ui(() => grid.Rows[0].HeaderCell.Value));
            }
            finally
            {
                SettingTests.Unplug();
            }
        }

        [Fact]
        public void CameraImagesComeInNumberOrderWithNoImageWhereTheSplicerHasNone()
        {
            TextBox numbers;
            Button download;
            TabPageCameraImage page = CameraImagePage(out numbers, out download);
            try
            {
                // Twice, as a user loads again: the second download shows what the first did.
                for (int i = 0; i < 2; i++)
                {
                    TestHost.Ui(() => { numbers.Text = "3,1-2,2"; download.PerformClick(); });
                    Assert.True(TestHost.WaitFor(() => !page.IsTransferring));
                }
                TabPageCameraImage.PicturePanel[] panels = TestHost.Ui(() => page.pnlPicture.Controls.Cast<TabPageCameraImage.PicturePanel>().ToArray());
                Assert.Equal(new[] { "No 1", "No 2", "No 3" }, TestHost.Ui(() => panels.Select(p => p.lblNo.Text).ToArray()));
                Assert.Equal("2024.05.01  10:21:04", TestHost.Ui(() => panels[1].lblDay.Text));
                Assert.Equal(new object[] { "E02" }, TestHost.Ui(() => panels[1].lsbErr.Items.Cast<object>().ToArray()));
                Assert.True(TestHost.Ui(() => panels[1].pbX.Image != null && panels[1].pbY.Image != null && !panels[1].lblNoImage.Visible));
                Assert.True(TestHost.Ui(() => panels[2].pbX.Image == null && panels[2].lblNoImage.Visible));

                // The cable pulled as a download starts: the missing reply is reported and the transfer ends.
                TestHost.Ui(() => { download.PerformClick(); File.Delete("splicer.plugged"); System.Threading.Thread.Sleep(500); });
                Assert.EndsWith(FsmText.ERROR_SPLICER_NOT_READY, TestHost.CloseModal());
                Assert.True(TestHost.WaitFor(() => !page.IsTransferring));
            }
            finally
            {
                SettingTests.Unplug();
            }
        }

        [Fact]
        public void WrongImageNumbersAreReported()
        {
            TextBox numbers;
            Button download;
            TabPageCameraImage page = CameraImagePage(out numbers, out download);
            try
            {
                // A character other than digits, '-' and ','; a reversed, an out-of-range, a three-part range; an empty part.
                foreach (string input in new[] { "1;2", "3-1", "0", "2-101", "1-2-3", "1,,2" })
                {
                    TestHost.Post(() => { numbers.Text = input; download.PerformClick(); });
                    Assert.EndsWith(input == "1;2" ? FsmText.ERROR_CANNOT_INPUT + "\";\"" : FsmText.ERROR_INPUT, TestHost.CloseModal());
                    Assert.False(TestHost.Ui(() => page.IsTransferring));
                }
            }
            finally
            {
                SettingTests.Unplug();
            }
        }

        [Fact]
        public void AMassMemoryIsSavedWholeAndAnExportThatCannotWriteIsReported()
        {
            TabPageParameter page = Page<TabPageParameter>(FsmText.TAB_CAPTION_SPLICE_RESULT);
            // A last record of eight fibers spreads over more than four rows.
            SettingTests.Plug("mass.txt", SettingTests.Shipped("splicer-12r.txt") + "MEM|DATE=2024/06/11|TIME=09:00:00|FIBERTYPE=SM8|SLEEVETYPE=40MMR|"
                + string.Join("|", new[] { "LOSS", "ANGLEL", "ANGLER", "GAP", "OFFSET", "ARCPOWER", "ERR" }.Select(k => k + "=" + string.Join(",", Enumerable.Repeat(k == "ERR" ? "E02" : "0", 8)))) + "\n");
            try
            {
                SettingTests.Click(page, 1);
                SettingTests.Done();
                File.Delete("mass.12r");
                SettingTests.Click(page, 3);
                TestHost.AnswerFileDialog(Path.GetFullPath("mass.12r"));
                SettingTests.Done();
                byte[] text = new byte[10240000];
                Assert.False(Compress.GZipDecompress(File.ReadAllBytes("mass.12r"), ref text));
                Assert.Contains("|SN=1|EN=3", System.Text.Encoding.ASCII.GetString(text));

                // An export to a file held open elsewhere writes nothing and says so.
                using (File.Open("held.xls", FileMode.Create, FileAccess.ReadWrite, FileShare.None))
                {
                    SettingTests.Click(page, 4);
                    TestHost.AnswerFileDialog(Path.GetFullPath("held.xls"));
                    Assert.Contains(FsmText.MESSAGE_OVERWRITE_FILE, TestHost.CloseModal());
                    Assert.Contains(FsmText.MESSAGE_FAILURE, TestHost.CloseModal());
                    SettingTests.Done();
                }
            }
            finally
            {
                SettingTests.Unplug();
            }
        }
    }
}
