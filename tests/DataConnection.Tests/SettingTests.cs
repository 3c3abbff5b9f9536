using System.IO;
using System.Linq;
using System.Windows.Forms;
using NPOI.HSSF.UserModel;
using Xunit;

namespace DATACONNECTION.Tests
{
    /// <summary>
    /// The Setting tab (TabFormParameter and its three TabPageParameter pages, as FormMain builds
    /// them) against the simulated splicer; each test plugs in a splicer of its own data file.
    /// </summary>
    public class SettingTests
    {
        internal const string S12 = "INF|MODELNAME=12S|FIRMVER=V1.00|SERNUM=S1|LICENSEDAREA=WORLD\n";
        const string Uty = "UTY|LANGUAGE=ENGLISH|OPENTITLE1=SPLICER|OPENTITLE2=WELCOME|SLEEPTIME=10|BRIGHTNESS=Std|MAINTENANCEDATE=20240101\n";

        // Plugs in a splicer with the given data (kept in file) and waits until the program is connected.
        internal static void Plug(string file, string data)
        {
            File.WriteAllText(file, data);
            File.WriteAllText("splicer.plugged", Path.GetFullPath(file));
            Assert.True(TestHost.WaitFor(() => FsmUSBComm.isReady && !FsmUSBComm.isBusy && FsmParam.modelName != ""));
        }

        // A splicer data file shipped beside the program.
        internal static string Shipped(string name)
        {
            return File.ReadAllText(Path.Combine(Path.GetDirectoryName(typeof(FsmParam).Assembly.Location), name));
        }

        internal static void Unplug()
        {
            File.Delete("splicer.plugged");
            Assert.True(TestHost.WaitFor(() => !FsmUSBComm.isAttached));
        }

        // The Setting tab selected, with the given page of it.
        internal static TabPageParameter Page(int index)
        {
            FormMain main = TestHost.Main;
            return TestHost.Ui(() =>
            {
                TabControl tabs = AgentModeTests.Field<TabControl>(main, "tabControl_");
                tabs.SelectedIndex = 1;
                TabControl pages = tabs.TabPages[1].Controls[0].Controls.OfType<TabControl>().First();
                pages.SelectedIndex = index;
                return (TabPageParameter)pages.TabPages[index];
            });
        }

        internal static TabFormParameter Setting(TabPageParameter page)
        {
            return AgentModeTests.Field<TabFormParameter>(page, "parent_");
        }

        private static volatile bool clicking_;

        // Clicks the button as a user does, once it is shown and enabled; the click may open a modal window.
        internal static void Click(Button button)
        {
            Assert.True(TestHost.WaitFor(() => button.CanSelect), button.Text);
            clicking_ = true;
            TestHost.Post(() => { button.PerformClick(); clicking_ = false; });
        }

        // Waits until the last click's handler has returned and its transfer has ended.
        internal static void Done()
        {
            Assert.True(TestHost.WaitFor(() => !clicking_ && !FsmUSBComm.isBusy, 30000));
        }

        // A page button: 0 Upload, 1 Download.
        internal static void Click(TabPageParameter page, int button)
        {
            Click(AgentModeTests.Field<ButtonPanel>(page, "pnlButtons").buttons_[button]);
        }

        internal static void Range(TabPageParameter page, string start, string end)
        {
            IndexPanel index = AgentModeTests.Field<IndexPanel>(page, "pnlIndex");
            TestHost.Ui(() =>
            {
                AgentModeTests.Field<TextBox>(index, "tbxStart").Text = start;
                AgentModeTests.Field<TextBox>(index, "tbxEnd").Text = end;
            });
        }

        internal static DataGridView Grid(TabPageParameter page)
        {
            return AgentModeTests.Field<DataGridView>(page, "DGridViewSettings");
        }

        // The grid row of a parameter of the page's group for the model.
        internal static int Row(string model, string group, string id)
        {
            ParameterCollection c = (ParameterCollection)(model == "12R" ? FsmParam.parametersTable12R : FsmParam.parametersTable12S)[group];
            return c.parameters.ToList().FindIndex(item => item.definition.identifier == id);
        }

        internal static string Cell(TabPageParameter page, string group, string id, int column)
        {
            return TestHost.Ui(() => (string)Grid(page)[column, Row(page.modelName, group, id)].Value);
        }

        // A left click on a grid cell, as the grid gets it; it may open a dialog.
        internal static void ClickCell(DataGridView grid, int column, int row)
        {
            TestHost.Post(() =>
            {
                System.Drawing.Rectangle r = grid.GetCellDisplayRectangle(column, row, false);
                MouseEventArgs at = new MouseEventArgs(MouseButtons.Left, 1, r.X + 5, r.Y + 5, 0);
                foreach (string name in new[] { "OnMouseDown", "OnMouseUp" })
                    typeof(Control).GetMethod(name, System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(grid, new object[] { at });
            });
        }

        [Fact]
        public void APageIsDownloadedEditedByListAndSliderUploadedAndReadBack()
        {
            TabPageParameter page = Page(1);
            Plug("page.txt", Shipped("splicer.txt"));
            try
            {
                Range(page, "1", "3");
                Click(page, 1);
                Done();
                Assert.Equal(new[] { "60mmS", "40mmS", "BLANK" }, Enumerable.Range(0, 3).Select(c => Cell(page, "HEAT", "SLEEVETYPE", c)));
                Assert.Equal("45", Cell(page, "HEAT", "HEATTIME", 1));
                // A BLANK mode's rows are hidden: read-only, written in the back color.
                DataGridViewCell hidden = TestHost.Ui(() => Grid(page)[2, Row("12S", "HEAT", "HEATTIME")]);
                Assert.True(hidden.ReadOnly);
                Assert.Equal(DCVisual.GridCell.COLOR_BACK_DISABLE, TestHost.Ui(() => hidden.InheritedStyle.ForeColor));

                // A click on a list cell opens its list; another sleeve resets the mode to its initial values.
                DataGridView grid = Grid(page);
                ClickCell(grid, 0, Row("12S", "HEAT", "SLEEVETYPE"));
                ComboBox list = null;
                Assert.True(TestHost.WaitFor(() => (list = grid.EditingControl as ComboBox) != null && list.DroppedDown));
                TestHost.Post(() => { list.SelectedItem = "40mmS"; list.DroppedDown = false; });
                Assert.Contains(FsmText.MESSAGE_RESET_ALL_PARAMETER, TestHost.CloseModal(DialogResult.Yes));
                Assert.True(TestHost.WaitFor(() => Cell(page, "HEAT", "HEATTIME", 0) == "45"));
                Assert.Equal(new[] { "ON", "ON", "" }, Enumerable.Range(0, 3).Select(c => Cell(page, "HEAT", "COOLING", c)));

                // A title longer than a heater mode takes is refused; the cell keeps the old one.
                TestHost.Post(() =>
                {
                    grid.CurrentCell = grid[1, Row("12S", "HEAT", "MODETITLE1")];
                    grid.BeginEdit(true);
                    grid.EditingControl.Text = "TOO LONG";
                    grid.EndEdit();
                });
                Assert.Contains(FsmText.ERROR_STRING_LENGTH(7), TestHost.CloseModal());
                Assert.True(TestHost.WaitFor(() => Cell(page, "HEAT", "MODETITLE1", 1) == "40mm"));

                // A click on a numeric cell opens the slider; one step up is a second more.
                ClickCell(grid, 1, Row("12S", "HEAT", "HEATTIME"));
                FormSliderInput slider = null;
                Assert.True(TestHost.WaitFor(() => (slider = Application.OpenForms.OfType<FormSliderInput>().FirstOrDefault(f => f.Visible)) != null));
                TestHost.Ui(() =>
                {
                    AgentModeTests.Field<TrackBar>(slider, "trbValue").Value++;
                    AgentModeTests.Field<Button>(slider, "btnOK").PerformClick();
                });
                Assert.True(TestHost.WaitFor(() => Cell(page, "HEAT", "HEATTIME", 1) == "46"));

                // Only mode 2 is uploaded; it keeps its own sleeve.
                Range(page, "2", "2");
                Click(page, 0);
                Assert.Contains(FsmText.MESSAGE_OVERWRITE_SPLICER_SETTINGS, TestHost.CloseModal());
                Done();
                TestHost.Ui(page.ClearGrid);
                Range(page, "1", "3");
                Click(page, 1);
                Done();
                Assert.Equal("46", Cell(page, "HEAT", "HEATTIME", 1));
                Assert.Equal("40mmS", Cell(page, "HEAT", "SLEEVETYPE", 1));
            }
            finally
            {
                Unplug();
            }
        }

        [Fact]
        public void AllPagesAtOnceAreDownloadedSavedOpenedExportedAndUploaded()
        {
            TabPageParameter spl = Page(0), heat = Page(1), uty = Page(2);
            TabFormParameter setting = Setting(spl);
            Plug("all.txt", Shipped("splicer.txt"));
            try
            {
                Click(AgentModeTests.Field<Button>(setting, "btnDownloadAll"));
                Assert.True(TestHost.WaitFor(() => FsmParam.ConfigCheck() && !FsmUSBComm.isBusy, 30000));
                Assert.Equal(100, TestHost.Ui(() => Grid(spl).ColumnCount));
                Assert.Equal(30, TestHost.Ui(() => Grid(heat).ColumnCount));
                Assert.Equal("WELCOME", Cell(uty, "UTY", "OPENTITLE2", 0));
                byte[] lens = FsmParam.LensCompYHBytBuf;

                // Save All with the heater modes narrowed to 2-3, then a changed cell and blocks are put back by Open All.
                Range(heat, "2", "3");
                Click(AgentModeTests.Field<Button>(setting, "btnSaveAll"));
                TestHost.AnswerFileDialog(Path.GetFullPath("all.12s"));
                Assert.Contains(FsmText.MESSAGE_SUCCESS, TestHost.CloseModal());
                TestHost.Ui(() => Grid(heat)[1, Row("12S", "HEAT", "MODETITLE2")].Value = "CHANGED");
                FsmParam.ResetConfig();
                Click(AgentModeTests.Field<Button>(setting, "btnLoadAll"));
                TestHost.AnswerFileDialog(Path.GetFullPath("all.12s"));
                Assert.Contains(FsmText.MESSAGE_SUCCESS, TestHost.CloseModal());
                Assert.Equal("SLIM", Cell(heat, "HEAT", "MODETITLE2", 0));
                Assert.Equal(new[] { "No.2", "No.3" }, TestHost.Ui(() => Grid(heat).Columns.Cast<DataGridViewColumn>().Select(c => c.HeaderText).ToArray()));
                Assert.Equal(new[] { "40mmS", "BLANK" }, Enumerable.Range(0, 2).Select(c => Cell(heat, "HEAT", "SLEEVETYPE", c)));
                Assert.Equal(lens, FsmParam.LensCompYHBytBuf);

                // Excel All: one workbook, a sheet a page; hidden rows are left empty.
                Click(AgentModeTests.Field<Button>(setting, "btnExcelAll"));
                TestHost.AnswerFileDialog(Path.GetFullPath("all.xls"));
                Done();
                using (FileStream xls = File.OpenRead("all.xls"))
                {
                    HSSFWorkbook book = new HSSFWorkbook(xls);
                    Assert.Equal(new[] { FsmText.TAB_CAPTION_SPLICE_MODE, FsmText.TAB_CAPTION_HEAT_MODE, FsmText.TAB_CAPTION_UTILITY },
                        Enumerable.Range(0, book.NumberOfSheets).Select(book.GetSheetName));
                    NPOI.SS.UserModel.ISheet sheet = book.GetSheetAt(0);
                    Assert.Equal("No.3", sheet.GetRow(1).GetCell(4).StringCellValue);
                    Assert.Equal("1500", sheet.GetRow(Row("12S", "SPL", "ARCTIME") + 2).GetCell(4).StringCellValue);
                    Assert.Equal("", sheet.GetRow(Row("12S", "SPL", "PREFUSETIME") + 2).GetCell(4).StringCellValue);
                }

                // Upload All writes all three pages back.
                TestHost.Ui(() => Grid(uty)[0, Row("12S", "UTY", "OPENTITLE2")].Value = "HELLO");
                Click(AgentModeTests.Field<Button>(setting, "btnUploadAll"));
                Assert.Contains(FsmText.MESSAGE_OVERWRITE_SPLICER_SETTINGS, TestHost.CloseModal());
                Done();
                Assert.Equal("%UTY|OPENTITLE2=HELLO", FsmUSBComm.SendTextAndReceiveText("%UTY|OPENTITLE2", 1000));

                // A file whose config block is not hex is not opened.
                byte[] text = new byte[10240000], damaged = null;
                Assert.False(Compress.GZipDecompress(File.ReadAllBytes("all.12s"), ref text));
                Compress.GZipCompress(System.Text.Encoding.ASCII.GetBytes(System.Text.Encoding.ASCII.GetString(text).TrimEnd('\0')
                    .Replace("\0Secret\0Info\0Info\0Value", "\0Secret\0Info\0Info\0ValueZZ")), ref damaged);
                File.WriteAllBytes("damaged.12s", damaged);
                Click(AgentModeTests.Field<Button>(setting, "btnLoadAll"));
                TestHost.AnswerFileDialog(Path.GetFullPath("damaged.12s"));
                Assert.Contains(FsmText.MESSAGE_FAILURE, TestHost.CloseModal());
                Done();

                // A normal user saves and exports only with all eight config blocks whole; an agent without them.
                FsmParam.LensCompYHBytBuf = new byte[10239];
                TestHost.Ui(() => setting.ButtonEnableOfParent(true));
                Assert.False(AgentModeTests.Field<Button>(setting, "btnSaveAll").Enabled || AgentModeTests.Field<Button>(setting, "btnExcelAll").Enabled);
                CurrentConfig.userType_ = CurrentConfig.EnUserType.USER_AGENT;
                TestHost.Ui(() => setting.ButtonEnableOfParent(true));
                Assert.True(AgentModeTests.Field<Button>(setting, "btnSaveAll").Enabled && AgentModeTests.Field<Button>(setting, "btnExcelAll").Enabled);
            }
            finally
            {
                CurrentConfig.userType_ = CurrentConfig.EnUserType.USER_NORMAL;
                FsmParam.ResetConfig();
                Unplug();
            }
        }

        [Fact]
        public void ValuesAreTakenByNameAndA12RAddsItsFiberCountAndInitialValues()
        {
            TabPageParameter page = Page(0);
            ParameterCollection uty = (ParameterCollection)FsmParam.parametersTable12S["UTY"];
            Assert.False(uty.SetValues("%UTY|opentitle1= A=B |SLEEPTIME=5"));
            Assert.False(uty.SetValues("%UTY|opentitle1= A=B "));
            Assert.Equal("A=B", uty[Row("12S", "UTY", "OPENTITLE1")].value);
            Assert.Null(uty[Row("12S", "UTY", "SLEEPTIME")].value);
            Assert.True(uty.SetValues(""));

            Plug("r12.txt", Shipped("splicer-12r.txt") + "SPLINITIAL-MM-4|ARCTIME=1234\nSPLINITIAL-GI-4|ARCTIME=3333\nSPL-3|FIBERTYPE=SM|FIBERCOUNT=12|MODETITLE1=SM12\n");
            ParameterCollection spl = (ParameterCollection)FsmParam.parametersTable12R["SPL"];
            try
            {
                // The fiber count joins the fiber type on the way in and leaves it on the way out.
                Range(page, "1", "3");
                Click(page, 1);
                Done();
                Assert.Equal(new[] { "SM4", "SM8", "SM12" }, Enumerable.Range(0, 3).Select(c => Cell(page, "SPL", "FIBERTYPE", c)));
                Click(page, 0);
                TestHost.CloseModal();
                Done();
                Assert.Equal("%SPL-2|FIBERTYPE=SM|FIBERCOUNT=8", FsmUSBComm.SendTextAndReceiveText("%SPL-2|FIBERTYPE|FIBERCOUNT", 1000));
                Assert.Equal("%SPL-3|FIBERTYPE=SM|FIBERCOUNT=12", FsmUSBComm.SendTextAndReceiveText("%SPL-3|FIBERTYPE|FIBERCOUNT", 1000));

                // Initial values of each fiber type (SM4 asked as SM-4); a JAPAN splicer has no MM types.
                Assert.False(spl.UpdateInitialValue());
                ParameterDefinition arc = spl[Row("12R", "SPL", "ARCTIME")].definition;
                Assert.Equal(new[] { "2500", "3333", "1500" }, new[] { "SM4", "GI4", "MM4" }.Select(arc.GetInitial));
                Unplug();
                Assert.True(spl.UpdateInitialValue());
            }
            finally
            {
                Unplug();
                FsmParam.DefineAllParametersFromFile();
            }
        }

        [Fact]
        public void MistakesAreReported()
        {
            Plug("mistakes.txt", S12 + Uty);
            try
            {
                foreach (string[] mistake in new[] {
                    new[] { "0", "x", "3", FsmText.ERROR_NOT_NUMERIC }, new[] { "0", "0", "3", "Selected No : 1 - 100" }, new[] { "1", "1", "31", "Selected No : 1 - 30" } })
                {
                    TabPageParameter page = Page(int.Parse(mistake[0]));
                    Range(page, mistake[1], mistake[2]);
                    Click(page, 1);
                    Assert.Contains(mistake[3], TestHost.CloseModal());
                    Done();
                }

                // A file that is not a settings file is not opened.
                File.WriteAllText("junk.12s", "not a settings file");
                Click(AgentModeTests.Field<Button>(Setting(Page(0)), "btnLoadAll"));
                TestHost.AnswerFileDialog(Path.GetFullPath("junk.12s"));
                Assert.Contains(FsmText.ERROR_FILE_OPEN, TestHost.CloseModal());
                Done();

                // This splicer has no heater modes: it refuses to write one.
                TabPageParameter heat = Page(1);
                Range(heat, "1", "1");
                Click(heat, 1);
                Done();
                Click(heat, 0);
                TestHost.CloseModal();
                Assert.Contains(FsmText.ERROR_SPLICER_NOT_READY, TestHost.CloseModal());
                Done();

                // Upload All stops at the refused page: the utility page is not written after it.
                TestHost.Ui(Page(0).ClearGrid);
                TabPageParameter uty = Page(2);
                Click(uty, 1);
                Done();
                TestHost.Ui(() => Grid(uty)[0, Row("12S", "UTY", "OPENTITLE2")].Value = "HELLO");
                Click(AgentModeTests.Field<Button>(Setting(uty), "btnUploadAll"));
                TestHost.CloseModal();
                Assert.Contains(FsmText.ERROR_SPLICER_NOT_READY, TestHost.CloseModal());
                Done();
                Assert.Equal("%UTY|OPENTITLE2=WELCOME", FsmUSBComm.SendTextAndReceiveText("%UTY|OPENTITLE2", 1000));

                // Modes read from a 12R are not written to a 12S, page by page or all at once.
                Unplug();
                TabPageParameter spl = Page(0);
                Plug("other-12r.txt", Shipped("splicer-12r.txt"));
                Range(spl, "1", "1");
                Click(spl, 1);
                Done();
                Unplug();
                Plug("mistakes.txt", S12);
                Click(spl, 0);
                Assert.Contains(FsmText.ERROR_DIFFERENT_MODEL, TestHost.CloseModal());
                Done();
                Click(AgentModeTests.Field<Button>(Setting(spl), "btnUploadAll"));
                Assert.Contains(FsmText.ERROR_DIFFERENT_MODEL, TestHost.CloseModal());
                Done();
            }
            finally
            {
                Unplug();
            }
        }
    }
}
