/*
 * Tests for the password gate of agent mode and for the Config Code tab it shows, with every UI
 * step run on FormMain's thread through TestHost. The first test opens the password dialog with
 * Alt+Shift+P and checks that both a wrong and an empty password leave the user normal, with no
 * Config Code tab. The second sets the agent user type directly and shows the tab. It then checks
 * the 40-character keyword rule, changes eight configuration blocks, sends them and downloads
 * again to compare. Its finally block returns the window to a normal user, so later tests start
 * from the same state.
 */
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

namespace DATACONNECTION.Tests
{
    /// <summary>Agent mode (Alt+Shift+P, FormPassword) and the Config Code tab it shows.</summary>
    public class AgentModeTests
    {
        internal static T Field<T>(object owner, string name)
        {
            // Only instance fields, public or not, are looked up. A name that does not exist makes
            // GetField return null, and GetValue then throws NullReferenceException, which fails
            // the test.
            return (T)owner.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance).GetValue(owner);
        }

        [Fact]
        public void AWrongOrEmptyPasswordLeavesTheUserNormal()
        {
            FormMain main = TestHost.Main;
            foreach (string password in new[] { "not the password", "" })
            {
                // OnKeyDown is protected, so it is invoked by reflection. The call is posted so
                // that the test thread can go on to wait for the password form while the key is
                // handled.
                TestHost.Post(() => typeof(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic | BindingFlags.Instance)
                    .Invoke(main, new object[] { new KeyEventArgs(Keys.P | Keys.Alt | Keys.Shift) }));
                FormPassword form = null;
                // Only a visible FormPassword counts, so a hidden one from the previous pass that
                // is still in OpenForms is not taken.
                Assert.True(TestHost.WaitFor(() => (form = Application.OpenForms.OfType<FormPassword>().FirstOrDefault(f => f.Visible)) != null));
                TestHost.Ui(() =>
                {
                    Field<TextBox>(form, "textBoxPassword").Text = password;
                    Field<Button>(form, "buttonOK").PerformClick();
                });
                // The test waits for the dialog to close before it checks the user type.
                Assert.True(TestHost.WaitFor(() => !form.Visible));
                Assert.Equal(CurrentConfig.EnUserType.USER_NORMAL, CurrentConfig.userType_);
                Assert.DoesNotContain(FsmText.TAB_CAPTION_CONFIG_CODE, TestHost.Ui(() => SettingTabs(main)));
            }
        }

        [Fact]
        public void BehindTheGateTheKeywordUnlocksAndTheConfigurationIsSentAndReadBack()
        {
            TabPageParameter spl = SettingTests.Page(0);
            TabFormParameter setting = SettingTests.Setting(spl);
            TabpageConfig config = Field<TabpageConfig>(setting, "FrmConfig");
            SettingTests.Plug("agent.txt", SettingTests.S12);
            try
            {
                // The user type is set directly, skipping the dialog the first test covers. After
                // ShowSecret the Config Code tab must be listed.
                CurrentConfig.userType_ = CurrentConfig.EnUserType.USER_AGENT;
                TestHost.Ui(() => FormMain.ShowSecret());
                Assert.Contains(FsmText.TAB_CAPTION_CONFIG_CODE, TestHost.Ui(() => SettingTabs(TestHost.Main)));
                TestHost.Ui(() => ((TabControl)config.Parent).SelectedTab = config);

                // The keyword must be 40 characters; the splicer ACKs it.
                TextBox keyword = Field<TextBox>(config, "txtBoxPW");
                TestHost.Ui(() => keyword.Text = new string('K', 39));
                SettingTests.Click(Field<Button>(config, "btnUnlock"));
                // A 39-character keyword must bring up a message box with ERROR_INPUT, and
                // CloseModal gives its text.
                Assert.Contains(FsmText.ERROR_INPUT, TestHost.CloseModal());
                TestHost.Ui(() => keyword.Text = new string('K', 40));
                SettingTests.Click(Field<Button>(config, "btnUnlock"));
                // With 40 characters no message box may appear within 1000 ms, so CloseModal gives
                // null.
                Assert.Null(TestHost.CloseModal(DialogResult.OK, 1000));

                // The eight blocks of Download All, changed, are sent back and read again.
                SettingTests.Click(Field<Button>(setting, "btnDownloadAll"));
                // Download All counts as finished once btnConfig is enabled again, waiting up to
                // 30 s.
                Assert.True(TestHost.WaitFor(() => config.btnConfig.Enabled, 30000));
                byte[][] blocks = { FsmParam.SecretBytBuf, FsmParam.FluidBytBuf, FsmParam.LensCompXMBytBuf, FsmParam.LensCompXLBytBuf,
                    FsmParam.LensCompXHBytBuf, FsmParam.LensCompYMBytBuf, FsmParam.LensCompYLBytBuf, FsmParam.LensCompYHBytBuf };
                // Every bit of the last byte of each block is flipped in place. The blocks then
                // differ from what the splicer holds, and these arrays are the values expected
                // back.
                foreach (byte[] block in blocks)
                    block[block.Length - 1] ^= 0xFF;
                SettingTests.Click(config.btnConfig);
                Assert.True(TestHost.WaitFor(() => !config.IsTransferring && config.btnConfig.Enabled, 30000));
                SettingTests.Click(Field<Button>(setting, "btnDownloadAll"));
                // A finished download puts new arrays in place, so reference inequality with
                // blocks[0] shows that the read-back has happened. Assert.Equal then compares the
                // eight blocks element by element.
                Assert.True(TestHost.WaitFor(() => FsmParam.SecretBytBuf != blocks[0] && config.btnConfig.Enabled, 30000));
                Assert.Equal(blocks, new[] { FsmParam.SecretBytBuf, FsmParam.FluidBytBuf, FsmParam.LensCompXMBytBuf, FsmParam.LensCompXLBytBuf,
                    FsmParam.LensCompXHBytBuf, FsmParam.LensCompYMBytBuf, FsmParam.LensCompYLBytBuf, FsmParam.LensCompYHBytBuf });
            }
            finally
            {
                // The window as it was for the other tests: a normal user, no Config Code tab.
                CurrentConfig.userType_ = CurrentConfig.EnUserType.USER_NORMAL;
                // The tab is removed only if it still has a parent, so a failure before ShowSecret
                // does not break the cleanup.
                TestHost.Ui(() => { if (config.Parent != null) ((TabControl)config.Parent).TabPages.Remove(config); });
                FsmParam.ResetConfig();
                SettingTests.Unplug();
            }
        }

        internal static string[] SettingTabs(FormMain main)
        {
            // The setting tabs are found as the TabControl inside the first control of FormMain's
            // second tab page. An index out of range or no TabControl there throws.
            TabControl tabs = Field<TabControl>(main, "tabControl_").TabPages[1].Controls[0].Controls.OfType<TabControl>().First();
            return tabs.TabPages.Cast<TabPage>().Select(page => page.Text).ToArray();
        }
    }
}
