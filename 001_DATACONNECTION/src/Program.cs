/*
 * Entry point that keeps one instance per executable. It takes a named mutex without waiting, and
 * the instance that gets it runs the main form. A later instance instead finds the running process
 * with the same executable path and brings that window forward.
 */
using System;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Diagnostics;
using System.Threading;

namespace DATACONNECTION
{
    static class Program
    {
        const string APP_NAME = "DataConnectionForFsm70Application";
        const int SW_RESTORE = 9;

        static Mutex mutexObject;

        [DllImport("user32.dll")]
        private static extern bool SetForegroundWindow(IntPtr hWnd);
        [DllImport("user32.dll")]
        static extern bool ShowWindowAsync(IntPtr hWnd, int nCmdShow);
        [DllImport("user32.dll")]
        static extern bool IsIconic(IntPtr hWnd);

        /// <summary>
        /// アプリケーションのメイン エントリ ポイントです。
        /// </summary>
        [STAThread]
        static void Main()
        {
            // Every instance uses the same mutex name, so only the first WaitOne succeeds.
            mutexObject = new Mutex(false, APP_NAME);
            // A zero timeout returns at once instead of blocking the second instance.
            if (mutexObject.WaitOne(0, false))
            {
                //primary app instance
                Application.EnableVisualStyles();
                Application.SetCompatibleTextRenderingDefault(false);
                Application.Run(new FormMain());
                // Runs after the main form closes, since Application.Run blocks until then.
                mutexObject.ReleaseMutex();
            }
            else
            {
                Process previousProcess = GetPreviousProcess();
                // If no match is found, or the match has no main window yet, this instance just
                // exits.
                if (previousProcess != null)
                    if (previousProcess.MainWindowHandle != IntPtr.Zero)
                        WakeupWindow(previousProcess.MainWindowHandle);
            }
            mutexObject.Close();
        }
        public static void WakeupWindow(IntPtr hWnd)
        {
            // A minimized window is restored first; bringing it forward alone would leave it
            // minimized.
            if (IsIconic(hWnd))
                ShowWindowAsync(hWnd, SW_RESTORE);
            SetForegroundWindow(hWnd);
        }
        
        public static Process GetPreviousProcess()
        {
            Process current = Process.GetCurrentProcess();
            Process[] processes = Process.GetProcessesByName(current.ProcessName);
            foreach (Process process in processes)
            {
                // A matching process name is not enough: the full executable path must also match,
                // compared case-insensitively. The current process is skipped.
                if (process.Id != current.Id)
                    if (string.Compare(process.MainModule.FileName,
                            current.MainModule.FileName, true) == 0)
                        return process;
            }
            return null;
        }
    }
}
