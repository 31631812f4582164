// Stand-in for the workflow server's (WOM) client interop (Zendelor.WOM.Interop): where the server's state is kept.
// Everything lives below the root the capture runtime uses (registry value HKLM\Software\Zendelor\Jalnevo\WOM\Root, else the
// environment variable ZENDELOR_DCORE_ROOT): WOM/Server.xml (server parameters, application attributes), WOM/Connections,
// WOM/Queues.xml and WOM/Queues/<id>/ (control messages), WOM/GlobalCfg and WOM/CompCfg (index.xml, <id>.bin), WOM/Messages,
// WOM/Statistics, WOM/Documents/<id>.xml; user tables are the runtime's Config/UserTables/<name>.xml (Row/Cell elements).
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Xml.Linq;
using Microsoft.Win32;

namespace Zendelor.WOM.Interop
{
    internal static class WomStore
    {
        public static string Root
        {
            get
            {
                string r = null;
                using (RegistryKey k = Registry.LocalMachine.OpenSubKey(@"Software\Zendelor\Jalnevo\WOM"))
                    if (k != null) r = Convert.ToString(k.GetValue("Root", null));
                if (string.IsNullOrEmpty(r) || r.IndexOf('%') >= 0) r = Environment.GetEnvironmentVariable("ZENDELOR_DCORE_ROOT");
                if (string.IsNullOrEmpty(r)) throw new InvalidOperationException("WOM server not reachable: no root folder (set HKLM\\Software\\Zendelor\\Jalnevo\\WOM\\Root or ZENDELOR_DCORE_ROOT)");
                return Dir(r);
            }
        }

        public static string Dir(params string[] parts)
        {
            string d = parts.Length == 1 ? parts[0] : Path.Combine(parts);
            Directory.CreateDirectory(d);
            return d;
        }

        public static string Wom(params string[] parts) { return Dir(new[] { Root, "WOM" }.Concat(parts).ToArray()); }

        public static XElement Load(string file, string rootName) { return File.Exists(file) ? XElement.Load(file) : new XElement(rootName); }

        /// <summary>Writes a file so that readers in other processes never see half of it.</summary>
        public static void Save(string file, XElement x)
        {
            string tmp = file + "." + Guid.NewGuid().ToString("N") + ".tmp";
            x.Save(tmp);
            if (File.Exists(file)) File.Delete(file);
            File.Move(tmp, file);
        }

        /// <summary>Takes the next free number of a folder by creating the file &lt;n&gt;&lt;ext&gt; (shared by processes).</summary>
        public static int NextId(string dir, string ext)
        {
            int n = Directory.GetFiles(dir, "*" + ext).Select(f => { int i; return int.TryParse(Path.GetFileNameWithoutExtension(f), out i) ? i : 0; }).DefaultIfEmpty(0).Max();
            for (int id = n + 1; ; id++)
            {
                try { using (new FileStream(Path.Combine(dir, id + ext), FileMode.CreateNew)) { } return id; }
                catch (IOException) { }
            }
        }

        public static string SafeName(string s)
        {
            foreach (char c in Path.GetInvalidFileNameChars()) s = s.Replace(c, '_');
            return s;
        }
    }

    /// <summary>Typed values in the server's files (the same layout as the runtime's: Name and Type attributes, text value).</summary>
    internal static class WomValue
    {
        public static XElement ToXml(string tag, string name, object v)
        {
            string type = v == null || v is DBNull ? "null" : v is byte[] ? "bytes" : v is DateTime ? "date" : v is bool ? "bool" : v is int ? "int"
                : v is double || v is float ? "double" : v is decimal ? "decimal" : "string";
            string text = type == "null" ? "" : v is byte[] ? Convert.ToBase64String((byte[])v) : v is DateTime ? ((DateTime)v).ToString("o")
                : Convert.ToString(v, CultureInfo.InvariantCulture);
            return new XElement(tag, new XAttribute("Name", name), new XAttribute("Type", type), text);
        }

        public static object FromXml(XElement e)
        {
            string s = e.Value;
            var inv = CultureInfo.InvariantCulture;
            switch ((string)e.Attribute("Type"))
            {
                case "null": return null;
                case "bytes": return Convert.FromBase64String(s);
                case "date": return DateTime.Parse(s, inv, DateTimeStyles.RoundtripKind);
                case "bool": return bool.Parse(s);
                case "int": return int.Parse(s, inv);
                case "double": return double.Parse(s, inv);
                case "decimal": return decimal.Parse(s, inv);
                default: return s;
            }
        }
    }

    /// <summary>Row filters of the server: "Col=value", "Col&lt;&gt;value", "Col IS NULL", "Col IS NOT NULL", joined by AND; values quoted '...' or numbers.</summary>
    internal static class WomFilter
    {
        public static bool Match(string filter, Func<string, object> get)
        {
            if (string.IsNullOrWhiteSpace(filter)) return true;
            foreach (string raw in Regex.Split(filter, @"\s+AND\s+", RegexOptions.IgnoreCase))
            {
                string c = raw.Trim();
                var m = Regex.Match(c, @"^(\w+)\s+IS\s+(NOT\s+)?NULL$", RegexOptions.IgnoreCase);
                if (m.Success)
                {
                    object v = get(m.Groups[1].Value);
                    bool isNull = v == null || v is DBNull;
                    if (isNull == m.Groups[2].Success) return false;
                    continue;
                }
                m = Regex.Match(c, @"^(\w+)\s*(<>|<=|>=|=|<|>)\s*(.*)$");
                if (!m.Success) throw new ArgumentException("Invalid filter expression: " + c);
                string lit = m.Groups[3].Value.Trim();
                object want = lit.Length >= 2 && lit[0] == '\'' && lit[lit.Length - 1] == '\'' ? lit.Substring(1, lit.Length - 2).Replace("''", "'") : (object)lit;
                object have = get(m.Groups[1].Value);
                if (have == null || have is DBNull) return false;
                int cmp = Compare(have, want);
                bool ok;
                switch (m.Groups[2].Value)
                {
                    case "=": ok = cmp == 0; break;
                    case "<>": ok = cmp != 0; break;
                    case "<": ok = cmp < 0; break;
                    case ">": ok = cmp > 0; break;
                    case "<=": ok = cmp <= 0; break;
                    default: ok = cmp >= 0; break;
                }
                if (!ok) return false;
            }
            return true;
        }

        static int Compare(object a, object b)
        {
            var inv = CultureInfo.InvariantCulture;
            if (a is bool) a = (bool)a ? 1 : 0;
            double x, y;
            if (double.TryParse(Convert.ToString(a, inv), NumberStyles.Float, inv, out x) && double.TryParse(Convert.ToString(b, inv), NumberStyles.Float, inv, out y)) return x.CompareTo(y);
            return string.Compare(Convert.ToString(a, inv), Convert.ToString(b, inv), StringComparison.OrdinalIgnoreCase);
        }
    }
}
