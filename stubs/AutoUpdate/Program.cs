// Stand-in for AutoUpdate.exe, the separate program TabFormUpgrade starts to update the program
// itself: it reads the section of the ini file it is given (arguments: ini file, section) and
// records what it was asked to do in AutoUpdate.log beside the ini file. It updates nothing.
using System;
using System.Collections.Generic;
using System.IO;

namespace AutoUpdate
{
    static class Program
    {
        static int Main(string[] args)
        {
            Dictionary<string, string> values = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            string section = null;
            foreach (string line in File.ReadAllLines(args[0]))
            {
                string text = line.Trim();
                if (text.StartsWith("[") && text.EndsWith("]"))
                    section = text.Substring(1, text.Length - 2);
                else if (string.Equals(section, args[1], StringComparison.OrdinalIgnoreCase) && text.Contains("="))
                    values[text.Substring(0, text.IndexOf('=')).Trim()] = text.Substring(text.IndexOf('=') + 1).Trim();
            }

            string record = Value(values, "State") == "AutoUpdate"
                ? string.Format("update {0} ({1}) in {2} to version {3} from {4}{5}{6}", Value(values, "ExecName"), Value(values, "UtilCode"),
                    Value(values, "DirProg"), Value(values, "Version"), Value(values, "Server"), Value(values, "DirRemote"), Value(values, "DownInfo"))
                : "nothing to do: no State=AutoUpdate in [" + args[1] + "]";
            string log = Path.Combine(Path.GetDirectoryName(Path.GetFullPath(args[0])), "AutoUpdate.log");
            File.AppendAllText(log, record + Environment.NewLine);
            return 0;
        }

        static string Value(Dictionary<string, string> values, string name)
        {
            string value;
            return values.TryGetValue(name, out value) ? value : "";
        }
    }
}
