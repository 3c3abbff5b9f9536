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
            return (T)owner.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance).GetValue(owner);
        }

        [Fact]
        public void AWrongOrEmptyPasswordLeavesTheUserNormal()
        {
            FormMain main = TestHost.Main;
            foreach (string password in new[] { "not the password", "" })
            {
                TestHost.Post(() => typeof(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic | BindingFlags.Instance)
                    .Invoke(main, new object[] { new KeyEventArgs(Keys.P | Keys.Alt | Keys.Shift) }));
                FormPassword form = null;
                Assert.True(TestHost.WaitFor(() => (form = Application.OpenForms.OfType<FormPassword>().FirstOrDefault(f => f.Visible)) != null));
                TestHost.Ui(() =>
                {
                    Field<TextBox>(form, "textBoxPassword").Text = password;
                    Field<Button>(form, "buttonOK").PerformClick();
                });
                Assert.True(TestHost.WaitFor(() => !form.Visible));
                Assert.Equal(CurrentConfig.EnUserType.USER_NORMAL, CurrentConfig.userType_);
                Assert.DoesNotContain(FsmText.TAB_CAPTION_CONFIG_CODE, TestHost.Ui(() => SettingTabs(main)));
            }
        }

        internal static string[] SettingTabs(FormMain main)
        {
            TabControl tabs = (TabControl)Field<TabControl>(main, "tabControl_").TabPages[1].Controls[0].Controls.OfType<TabControl>().First();
            return tabs.TabPages.Cast<TabPage>().Select(page => page.Text).ToArray();
        }
    }
}
