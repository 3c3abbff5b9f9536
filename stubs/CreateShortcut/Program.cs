// Stand-in for CreateShortcut.exe, which TabFormUpgrade starts to put the program into, or take
// it out of, the folder of programs started with the system. Arguments: folder, file name (joined
// as the caller joins them), the program's path, "true" to create or "false" to delete. The
// shortcut it makes is a small text file naming the program.
using System.IO;

namespace CreateShortcut
{
    static class Program
    {
        static int Main(string[] args)
        {
            string shortcut = args[0] + args[1];
            if (args[3] == "true")
                File.WriteAllText(shortcut, args[2] + "\n");
            else
                File.Delete(shortcut);
            return 0;
        }
    }
}
