// Stand-in for Lib_Common.IniHelper (outside library, not available): reads and writes an INI file
// the way the Windows profile calls do (sections and keys case-insensitive, values trimmed, the
// default when a key is missing, a write creating the file or section), in managed code.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace Lib_Common
{
    public class IniHelper
    {
        private readonly string _path;

        public IniHelper(string path)
        {
            _path = path;
        }

        public string ReadString(string section, string key, string def)
        {
            string[] lines = File.Exists(_path) ? File.ReadAllLines(_path, Encoding.Default) : new string[0];
            string current = null;
            foreach (string raw in lines)
            {
                string line = raw.Trim();
                if (line.StartsWith("[") && line.EndsWith("]"))
                {
                    current = line.Substring(1, line.Length - 2).Trim();
                }
                else if (current != null && string.Equals(current, section, StringComparison.OrdinalIgnoreCase))
                {
                    int eq = line.IndexOf('=');
                    if (eq > 0 && string.Equals(line.Substring(0, eq).Trim(), key, StringComparison.OrdinalIgnoreCase))
                    {
                        return line.Substring(eq + 1).Trim();
                    }
                }
            }
            return def;
        }

        public int ReadInt(string section, string key, int def)
        {
            // As GetPrivateProfileInt: the leading digits of the value, the default when the key is missing.
            string value = ReadString(section, key, null);
            if (value == null) return def;
            int i = 0, n = 0;
            bool neg = value.StartsWith("-");
            if (neg) i = 1;
            for (; i < value.Length && char.IsDigit(value[i]); i++) n = n * 10 + (value[i] - '0');
            return neg ? -n : n;
        }

        public void WriteString(string section, string key, string value)
        {
            List<string> lines = File.Exists(_path) ? new List<string>(File.ReadAllLines(_path, Encoding.Default)) : new List<string>();
            string line = key + "=" + (value ?? "");
            int sectionAt = -1;
            for (int i = 0; i < lines.Count; i++)
            {
                string t = lines[i].Trim();
                if (t.StartsWith("[") && t.EndsWith("]"))
                {
                    if (sectionAt >= 0)
                    {
                        // End of the section without the key: insert it after the section's last entry.
                        int at = i;
                        while (at > sectionAt + 1 && lines[at - 1].Trim() == "") at--;
                        lines.Insert(at, line);
                        File.WriteAllLines(_path, lines, Encoding.Default);
                        return;
                    }
                    if (string.Equals(t.Substring(1, t.Length - 2).Trim(), section, StringComparison.OrdinalIgnoreCase))
                    {
                        sectionAt = i;
                    }
                }
                else if (sectionAt >= 0)
                {
                    int eq = t.IndexOf('=');
                    if (eq > 0 && string.Equals(t.Substring(0, eq).Trim(), key, StringComparison.OrdinalIgnoreCase))
                    {
                        lines[i] = line;
                        File.WriteAllLines(_path, lines, Encoding.Default);
                        return;
                    }
                }
            }
            if (sectionAt < 0)
            {
                lines.Add("[" + section + "]");
            }
            lines.Add(line);
            File.WriteAllLines(_path, lines, Encoding.Default);
        }
    }
}
