// Stand-in for the capture engine's DCat interop (Zendelor.DCat.Interop): the interpreter's commands of the master-data
// compiler package "dbm" (Cat-DB-1), which the DB manager drives: source tables are CSV files <table>.csv (first line the
// column names, separated by ';', ',' or tab) in the source path; they compile into <destpath>/Database.xml, the file format
// Database.Init loads. Besides, the interpreter's version test and its regular-expression objects (cat_create rexp).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml.Linq;

namespace Zendelor.DCat.Interop
{
    public partial class Interp
    {
        // a Tcl interpreter's predefined variable: the version of the Tcl command language its scripts are written in
        private readonly Dictionary<string, string> vars = new Dictionary<string, string> { { "tcl_version", "8.6" } };
        private readonly HashSet<string> packages = new HashSet<string>();
        private readonly Dictionary<string, string> paths = new Dictionary<string, string>();
        private List<string[]> layout = new List<string[]>();
        private string srcDb;
        // the engine release whose rexp objects take -nocase, as this interpreter's do
        private const string CatVersion = "1.1.3-17";
        private RexpObjects rexps;

        /// <summary>Runs one command line; 0 on success with the answer in Result, 1 with the error text in Result.</summary>
        private int EvalCommand(string script)
        {
            try { Result = Command(Words(script)); return 0; }
            catch (Exception e) { Result = "ERROR: " + e.Message; return 1; }
        }

        private string Command(List<string> w)
        {
            if (w.Count == 0) return "";
            string cmd = w[0];
            if (cmd == "set")
            {
                if (w.Count > 2) vars[w[1]] = w[2];
                string v;
                if (!vars.TryGetValue(w[1], out v)) throw new ArgumentException("can't read \"" + w[1] + "\": no such variable");
                return v;
            }
            if (cmd == "cat_version")
            {
                if (w.Count == 1) return CatVersion;
                if (w.Count != 3 || w[1] != ">=") throw new ArgumentException("wrong # args: should be \"cat_version ?>= version?\"");
                return CompareVersions(CatVersion, w[2]) >= 0 ? "1" : "0";
            }
            if (cmd == "cat_create" && w.Count == 3 && w[1] == "rexp")
            {
                if (rexps == null) rexps = new RexpObjects();
                rexps.Create(w[2]);
                return w[2];
            }
            if (rexps != null && rexps.Has(cmd)) return rexps.Call(cmd, w.Skip(1).ToList());
            if (cmd == "cat_package")
            {
                if (w[1] != "dbm") throw new ArgumentException("can't find package " + w[1]);
                packages.Add(w[1]);
                return "";
            }
            if (cmd == srcDb && w.Count > 1 && w[1] == "delete") { srcDb = null; return ""; }
            if (!cmd.StartsWith("dbm_") || !packages.Contains("dbm")) throw new ArgumentException("invalid command name \"" + cmd + "\"");
            switch (cmd)
            {
                case "dbm_set_sourcepath": case "dbm_set_destpath": case "dbm_set_tmppath":
                    paths[cmd.Substring(8, cmd.Length - 12)] = w[1];
                    return "";
                case "dbm_create_src_db":
                    if (!Directory.Exists(Path_("source"))) throw new DirectoryNotFoundException("source path " + Path_("source") + " not found");
                    srcDb = "db";
                    return srcDb;
                case "dbm_check_src":
                    layout = Split(w[1]).Select(t => Split(t).ToArray()).ToList();
                    foreach (string[] t in layout)
                    {
                        string[] head = Csv.Header(Csv.File(Path_("source"), t[0]));
                        var missing = t.Skip(1).Where(c => !head.Contains(c, StringComparer.OrdinalIgnoreCase)).ToList();
                        if (missing.Count > 0) throw new ArgumentException("table " + t[0] + " lacks the columns " + string.Join(" ", missing));
                    }
                    return "";
                case "dbm_run_update":
                    if (w[1] != srcDb) throw new ArgumentException("invalid source database " + w[1]);
                    return RunUpdate(w.Count > 2 && w[2] == "1");
            }
            throw new ArgumentException("invalid command name \"" + cmd + "\"");
        }

        /// <summary>Compares versions such as 1.1.3-17 number by number.</summary>
        private static int CompareVersions(string a, string b)
        {
            int[] x = a.Split('.', '-').Select(int.Parse).ToArray(), y = b.Split('.', '-').Select(int.Parse).ToArray();
            for (int i = 0; i < Math.Max(x.Length, y.Length); i++)
            {
                int c = (i < x.Length ? x[i] : 0).CompareTo(i < y.Length ? y[i] : 0);
                if (c != 0) return c;
            }
            return 0;
        }

        private string Path_(string which)
        {
            string p;
            if (!paths.TryGetValue(which, out p) || p == "") throw new ArgumentException(which + " path not set");
            return p;
        }

        /// <summary>Compiles every table of the checked layout when one of its CSV files is newer than the output (or on rebuild).</summary>
        private string RunUpdate(bool rebuild)
        {
            string dst = Path_("dest");
            Directory.CreateDirectory(dst);
            Directory.CreateDirectory(Path_("tmp"));
            string outFile = Path.Combine(dst, "Database.xml");
            DateTime built = File.Exists(outFile) ? File.GetLastWriteTimeUtc(outFile) : DateTime.MinValue;
            if (!rebuild && layout.All(t => File.GetLastWriteTimeUtc(Csv.File(Path_("source"), t[0])) <= built))
                return "no table changed";
            var db = new XElement("Database");
            var summary = new List<string>();
            foreach (string[] t in layout)
            {
                int errors;
                db.Add(Csv.Compile(Csv.File(Path_("source"), t[0]), t[0], t.Skip(1).ToArray(), out errors));
                summary.Add(errors > 0 ? string.Format("{0} ({1} errors)", t[0], errors) : t[0]);
            }
            string tmp = Path.Combine(Path_("tmp"), "Database.xml");
            db.Save(tmp);
            if (File.Exists(outFile)) File.Delete(outFile);
            File.Move(tmp, outFile);
            vars["dbm_globals(summary)"] = string.Join(" ", summary);
            return "updated tables: " + string.Join(" ", layout.Select(t => t[0]));
        }

        /// <summary>Words of a command line: blanks separate, braces group, a backslash escapes the next character.</summary>
        private static List<string> Words(string s)
        {
            var l = new List<string>();
            int i = 0;
            while (i < s.Length)
            {
                if (char.IsWhiteSpace(s[i])) { i++; continue; }
                var b = new StringBuilder();
                if (s[i] == '{')
                {
                    int depth = 1; i++;
                    // a backslash keeps the next character (an escaped brace counts for no depth); both stay in the word
                    for (; i < s.Length && (depth > 1 || s[i] != '}'); i++) { if (s[i] == '\\' && i + 1 < s.Length) b.Append(s[i++]); else if (s[i] == '{') depth++; else if (s[i] == '}') depth--; b.Append(s[i]); }
                    if (i >= s.Length) throw new ArgumentException("missing close-brace");
                    i++;
                }
                else if (s[i] == '[')
                {
                    // [list a b ...] builds a list of its (braced) words
                    int depth = 0, j = i;
                    for (; j < s.Length; j++) { if (s[j] == '[') depth++; else if (s[j] == ']' && --depth == 0) break; }
                    var inner = Words(s.Substring(i + 1, j - i - 1));
                    if (inner.Count == 0 || inner[0] != "list") throw new ArgumentException("invalid command name \"" + (inner.Count > 0 ? inner[0] : "") + "\"");
                    b.Append(string.Join(" ", inner.Skip(1).Select(x => "{" + x + "}")));
                    i = j + 1;
                }
                else
                    for (; i < s.Length && !char.IsWhiteSpace(s[i]); i++)
                    {
                        if (s[i] == '\\' && i + 1 < s.Length) { i++; b.Append(s[i] == 'n' ? '\n' : s[i] == 't' ? '\t' : s[i] == 'r' ? '\r' : s[i]); }
                        else b.Append(s[i]);
                    }
                l.Add(b.ToString());
            }
            return l;
        }
    }

    /// <summary>The interpreter's regular-expression objects, matching through .NET's Regex: "&lt;name&gt; define &lt;expression&gt;", then
    /// "&lt;name&gt; match &lt;value&gt; ?-nocase 0|1? ?-subexpr N? ?-correction N? ?-firsterror 0|1?", which matches the whole value (its
    /// backslash escapes read: \\ a backslash, \{ a brace) and answers "0 {&lt;nocase&gt; {{&lt;start&gt; &lt;end&gt;} &lt;corrections&gt;}}" for the
    /// subexpression (zero-based start, exclusive end; a number beyond the expression's groups takes the whole match), or
    /// "0 {&lt;nocase&gt;}" when nothing matches. The match is exact: it needs no corrections, so -correction and -firsterror change nothing.
    /// The interpreter's Apply(&lt;name&gt;, {define|match, ...}) reaches them ahead of its bound databases.</summary>
    internal sealed class RexpObjects
    {
        private readonly Dictionary<string, string> objects = new Dictionary<string, string>();
        public void Create(string name) { objects[name] = null; }
        public bool Has(string name) { return objects.ContainsKey(name); }

        public string Call(string name, List<string> a)
        {
            if (a.Count == 2 && a[0] == "define") { new Regex(a[1]); objects[name] = a[1]; return ""; }
            if (a.Count < 2 || a.Count % 2 != 0 || a[0] != "match") throw new ArgumentException("wrong # args: should be \"" + name + " define expression\" or \"" + name + " match value ?-option value ...?\"");
            if (objects[name] == null) throw new ArgumentException(name + ": no expression defined");
            int nocase = 0, subexpr = 0;
            for (int i = 2; i < a.Count; i += 2)
            {
                int v = int.Parse(a[i + 1]);
                if (a[i] == "-nocase") nocase = v;
                else if (a[i] == "-subexpr") subexpr = v;
                else if (a[i] != "-correction" && a[i] != "-firsterror") throw new ArgumentException("bad option \"" + a[i] + "\"");
            }
            string value = Regex.Replace(a[1], @"\\(.)", "$1", RegexOptions.Singleline);
            // as in the engine's (Tcl) expressions, "." takes a line break too
            Match m = Regex.Match(value, @"\A(?:" + objects[name] + @")\z", RegexOptions.Singleline | RegexOptions.CultureInvariant | (nocase != 0 ? RegexOptions.IgnoreCase : RegexOptions.None));
            Group g = !m.Success ? null : subexpr < m.Groups.Count ? m.Groups[subexpr] : m.Groups[0];
            return "0 {" + nocase + (g != null && g.Success ? " {{" + g.Index + " " + (g.Index + g.Length) + "} 0}" : "") + "}";
        }
    }

    /// <summary>Master-data source tables as CSV files.</summary>
    internal static class Csv
    {
        public static string File(string dir, string table)
        {
            string f = Path.Combine(dir, table + ".csv");
            if (!System.IO.File.Exists(f)) throw new FileNotFoundException("missing source file for table " + table, f);
            return f;
        }

        public static char Separator(string line) { return line.IndexOf(';') >= 0 ? ';' : line.IndexOf('\t') >= 0 ? '\t' : ','; }

        public static string[] Header(string file)
        {
            string line = System.IO.File.ReadLines(file).FirstOrDefault() ?? "";
            return line.Split(Separator(line)).Select(c => c.Trim()).ToArray();
        }

        /// <summary>The table as &lt;Table Name&gt;&lt;Row&gt;&lt;Col Name&gt;; a row whose field count differs from the header's is an error and left out.</summary>
        public static XElement Compile(string file, string table, string[] columns, out int errors)
        {
            string[] lines = System.IO.File.ReadAllLines(file, Encoding.UTF8);
            char sep = Separator(lines.Length > 0 ? lines[0] : "");
            string[] head = Header(file);
            var x = new XElement("Table", new XAttribute("Name", table));
            errors = 0;
            foreach (string line in lines.Skip(1).Where(l => l.Trim().Length > 0))
            {
                string[] f = line.Split(sep);
                if (f.Length != head.Length) { errors++; continue; }
                x.Add(new XElement("Row", columns.Select(c => new XElement("Col", new XAttribute("Name", c), f[Array.FindIndex(head, h => string.Equals(h, c, StringComparison.OrdinalIgnoreCase))]))));
            }
            return x;
        }
    }
}
