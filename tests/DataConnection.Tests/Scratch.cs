using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Windows.Forms;
using Xunit;

namespace DATACONNECTION.Tests
{
    public class Scratch
    {
        static void Log(string s){ File.AppendAllText("/tmp/upx/scratch.log", s + "\n"); }
        static Process server; static int port;
        static void Start(string data) {
            File.WriteAllText("server.txt", data);
            var psi = new ProcessStartInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "UpdateServer.exe"), port + " server.txt") { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true };
            server = Process.Start(psi);
            Log(server.StandardOutput.ReadLine());
        }
        [Fact]
        public void Explore()
        {
            TestHost.Ui(() => {});
            Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.GetFullPath("registry"));
            string key = "registry/LocalMachine/software/microsoft/windows/currentversion/explorer/user shell folders";
            Directory.CreateDirectory(key); Directory.CreateDirectory("Startup");
            File.WriteAllText(key + "/values.xml", "<values>\n<value name=\"Common Startup\"\ntype=\"string\">" + Path.GetFullPath("Startup") + "</value>\n</values>\n");
            TcpListener l = new TcpListener(IPAddress.Loopback, 0); l.Start(); port = ((IPEndPoint)l.LocalEndpoint).Port; l.Stop();
            string data = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "UpdateServer.txt"));
            Start(data);
            IniFile.Create();
            IniFile.SelnodorServerName.value = "http://127.0.0.1:" + port;
            IniFile.cancelDate.value = "9999/12/31";
            bool closed = false;
            try {
            TabFormUpgrade form = TestHost.Ui(() => { var f = new TabFormUpgrade(t => { }, () => closed = true); f.Show(); return f; });
            Log("after show: " + TestHost.Ui(() => Dump(form)));
            Log("modal1: " + TestHost.CloseModal(DialogResult.Cancel, 3000));
            Button check = (Button)form.Controls.Find("btnCheckUpdate", true)[0];
            CheckBox box = (CheckBox)form.Controls.Find("cbxStartupCheck", true)[0];
            File.WriteAllText("server.txt", data.Replace("V1.20", "V1.30"));
            TestHost.Ui(() => check.PerformClick());
            Log("modal2: " + TestHost.CloseModal(DialogResult.Cancel, 3000));
            Log("A: " + TestHost.Ui(() => Dump(form)));
            server.Kill(); server.WaitForExit();
            TestHost.Ui(() => check.PerformClick());
            Log("B modal: " + TestHost.CloseModal(DialogResult.OK, 5000));
            Log("B: " + TestHost.Ui(() => Dump(form)));
            Start(data.Replace("program.version=1.0.0.0", "program.version=9.0").Replace("program.date=2024/01/15", "program.date=2025/01/01"));
            TestHost.Ui(() => check.PerformClick());
            Log("C modal: " + TestHost.CloseModal(DialogResult.OK, 5000));
            Log("C modal2: " + TestHost.CloseModal(DialogResult.OK, 3000));
            System.Threading.Thread.Sleep(2000);
            Log("C: closed " + closed + " " + TestHost.Ui(() => Dump(form)));
            Log(File.ReadAllText(@"C:\Elnozo\12Series\DataConnection\fsmdc.ini"));
            Log(string.Join(",", Directory.GetFiles(".")));
            if (File.Exists("AutoUpdate.log")) Log(File.ReadAllText("AutoUpdate.log"));
            Log("D before: " + box.Checked + " " + File.Exists(Path.GetFullPath("Startup") + @"\DataConnectionFor12Series.lnk"));
            TestHost.Ui(() => box.Checked = false);
            Log("D unchecked: " + File.Exists(Path.GetFullPath("Startup") + @"\DataConnectionFor12Series.lnk") + " ini " + IniFile.startupCheck.value);
            TestHost.Ui(() => box.Checked = true);
            Log("D checked: " + File.Exists(Path.GetFullPath("Startup") + @"\DataConnectionFor12Series.lnk") + " ini " + IniFile.startupCheck.value);
            } finally { server.Kill(); }
        }
        static string Dump(Control c){ string s=""; foreach (Control x in c.Controls) { if (x.Text != "" && x.Name.StartsWith("lbl") && !x.Name.Contains("Notice") && !x.Name.Contains("Upgrade") && !x.Name.Contains("Update")) s += x.Name + "=" + x.Text + "; "; if (x is ButtonBase) s+= x.Name + (x.Enabled?"+":"-") + "; "; s += Dump(x);} return s; }
    }
}
