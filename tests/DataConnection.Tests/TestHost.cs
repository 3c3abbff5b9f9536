using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace DATACONNECTION.Tests
{
    /// <summary>
    /// One working folder and one UI thread for the whole run, as the program has them: the
    /// program's forms are made and driven on that thread, and the test thread waits on them.
    /// </summary>
    static class TestHost
    {
        private static Control context_;

        static TestHost()
        {
            string folder = Path.Combine(Path.GetTempPath(), "dc-tests-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            Environment.CurrentDirectory = folder;
            // Mono's registry for the run, as start.sh seeds it: the Upgrade tab reads Common Startup.
            Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(folder, "registry"));
            // Closed, so that Mono writes it out for the programs the tests start as well.
            using (Microsoft.Win32.RegistryKey key = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(@"SOFTWARE\Microsoft\Windows\CurrentVersion\Explorer\User Shell Folders"))
                key.SetValue("Common Startup", Directory.CreateDirectory(Path.Combine(folder, "Startup")).FullName);
            string definition = Path.Combine(Path.GetDirectoryName(typeof(TestHost).Assembly.Location), "definition.xml");
            if (File.Exists(definition))
                File.Copy(definition, XMLTag.FILE_NAME, true);

            ManualResetEvent ready = new ManualResetEvent(false);
            // The thread must not touch TestHost's static fields while this constructor waits for it.
            Control context = null;
            Thread thread = new Thread(() =>
            {
                try
                {
                    context = new Control();
                    context.CreateControl();
                }
                finally
                {
                    ready.Set();
                }
                Application.Run();
            });
            thread.SetApartmentState(ApartmentState.STA);
            thread.IsBackground = true;
            thread.Start();
            ready.WaitOne();
            if (context == null)
                throw new InvalidOperationException("No window for the tests: is an X display (DISPLAY) open?");
            context_ = context;

            // The update server stand-in for the run; fsmdc.ini names it before any window asks it,
            // and CancelDate has the user pass over what it lists, so no offer opens at start.
            File.Copy(Path.Combine(Path.GetDirectoryName(typeof(TestHost).Assembly.Location), "UpdateServer.txt"), ServerData, true);
            StartServer();
            AppDomain.CurrentDomain.ProcessExit += (sender, e) => StopServer();
            IniFile.SelnodorServerName.value = "http://127.0.0.1:" + serverPort_;
            IniFile.cancelDate.value = "9999/12/31";
        }

        /// <summary>The update server stand-in's data file, read at every request.</summary>
        public const string ServerData = "UpdateServer.txt";

        private static int serverPort_;
        private static System.Diagnostics.Process server_;

        /// <summary>Starts the update server stand-in on a free loopback port, or again on the one it had.</summary>
        public static void StartServer()
        {
            System.Diagnostics.ProcessStartInfo start = new System.Diagnostics.ProcessStartInfo(
                Path.Combine(Path.GetDirectoryName(typeof(TestHost).Assembly.Location), "UpdateServer.exe"), serverPort_ + " " + ServerData);
            start.UseShellExecute = false;
            start.RedirectStandardOutput = true;
            start.RedirectStandardError = true;
            server_ = System.Diagnostics.Process.Start(start);
            serverPort_ = new Uri(server_.StandardOutput.ReadLine().Substring("listening on ".Length)).Port;
        }

        public static void StopServer()
        {
            if (!server_.HasExited)
                server_.Kill();
            server_.WaitForExit();
        }

        private static FormMain main_;

        public static System.Windows.Forms.Timer VersionTimer;

        /// <summary>
        /// The program's main window, made and shown once for the run as Program does; the static
        /// events of FsmUSBComm and the others stay bound to it.
        /// </summary>
        public static FormMain Main
        {
            get
            {
                if (main_ == null)
                {
                    Post(() => { FormMain main = new FormMain(); main.Show(); main_ = main; });
                    if (!WaitFor(() => main_ != null, 60000))
                        throw new InvalidOperationException("The main window did not open: " + CloseModal());
                    // The upgrade tab's version timer offers the upgrade to a splicer older than the
                    // server's firmware once it attaches; held back (an hour) but for a test that sets it.
                    VersionTimer = (System.Windows.Forms.Timer)typeof(TabFormUpgrade).GetField("tmrCheckSpicerVersion",
                        System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(FormMain.SetStartup.Target);
                    Ui(() => VersionTimer.Interval = 3600000);
                }
                return main_;
            }
        }

        /// <summary>Runs on the UI thread and waits for the result.</summary>
        public static T Ui<T>(Func<T> work)
        {
            return (T)context_.Invoke(work);
        }

        public static void Ui(Action work)
        {
            context_.Invoke(work);
        }

        /// <summary>Starts work on the UI thread without waiting, for work that opens a modal window.</summary>
        public static void Post(Action work)
        {
            context_.BeginInvoke(work);
        }

        /// <summary>Polls the condition (on the UI thread) until it holds or the time is up.</summary>
        public static bool WaitFor(Func<bool> condition, int milliseconds = 15000)
        {
            DateTime end = DateTime.Now.AddMilliseconds(milliseconds);
            while (DateTime.Now < end)
            {
                if (Ui(condition))
                    return true;
                Thread.Sleep(50);
            }
            return false;
        }

        /// <summary>
        /// Waits for a modal window (a message box or a dialog) other than the given ones to open,
        /// closes it with the given result and returns its text; null when none opened.
        /// </summary>
        public static string CloseModal(DialogResult result = DialogResult.OK, int milliseconds = 15000)
        {
            Form found = null;
            WaitFor(() =>
            {
                foreach (Form form in Application.OpenForms)
                    if (form.Modal && form.Visible)
                        found = form;
                return found != null;
            }, milliseconds);
            if (found == null)
                return null;
            return Ui(() =>
            {
                string text = found.Text + "\n" + MessageText(found);
                found.DialogResult = result;
                found.Close();
                return text;
            });
        }

        /// <summary>
        /// Waits for a file dialog (Open or Save), types the path into its file name box and presses
        /// its Open or Save button.
        /// </summary>
        public static void AnswerFileDialog(string path)
        {
            ComboBox name = null;
            if (!WaitFor(() => (name = Application.OpenForms.Cast<Form>().Where(form => form.Modal && form.Visible && form.AcceptButton != null)
                    .SelectMany(FileNameBoxes).FirstOrDefault()) != null))
                throw new InvalidOperationException("No file dialog opened: " + CloseModal(DialogResult.Cancel, 100));
            Ui(() =>
            {
                name.Text = path;
                ((Button)name.FindForm().AcceptButton).PerformClick();
            });
        }

        // Mono's file dialog names the file in its one plain combo box that can be typed in.
        private static IEnumerable<ComboBox> FileNameBoxes(Control control)
        {
            foreach (Control child in control.Controls)
            {
                if (child.GetType() == typeof(ComboBox) && ((ComboBox)child).DropDownStyle == ComboBoxStyle.DropDown)
                    yield return (ComboBox)child;
                foreach (ComboBox box in FileNameBoxes(child))
                    yield return box;
            }
        }

        // A message box keeps its message in a field of its own; other windows have none.
        private static string MessageText(Form form)
        {
            System.Reflection.FieldInfo field = form.GetType().GetField("msgbox_text",
                System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance);
            return field == null ? "" : (string)field.GetValue(form);
        }
    }
}
