// Stand-in for the capture engine's DCat interop (Zendelor.DCat.Interop): the interpreter, regular expressions and the master-data database.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using System.Xml.Linq;

namespace Zendelor.DCat.Interop
{
    /// <summary>A master-data database that an interpreter is bound to (060_DCat2 implements it).</summary>
    public interface IDatabase
    {
        int Apply(string fct, object parameters);
        void Bind(Interp Interp);
        void Clear();
        int Init(string sourcefile);
        int ErrorCode { get; }
        string Result { get; }
        string TimeStamp { get; }
        void ReleaseInstance();
        int CheckEntries(string table, object columns, object values);
        int CheckEntry(string table, string column, string value);
        int CheckSlowFullMatch(string table, object columns, object values, object flags, int maxnumber);
        object Completions(string table, string column, string value, int maxnumber);
        object FullMatch(string table, object columns, object values, object flags, int maxnumber);
        object MatchEntries(string table, object columns, object values);
        object MatchEntry(string table, string column, string value);
        string Select(string table, string column, int rawid);
    }

    /// <summary>The lookups callers make on any IDatabase; they need this stand-in's Database behind it.</summary>
    public static class DatabaseLookups
    {
        static Database Db(IDatabase db) { var d = db as Database; if (d == null) throw new NotSupportedException(db.GetType().Name + " offers no table lookups"); return d; }
        public static object FullMatch(this IDatabase db, string table, object columns, object values, object flags, int maxnumber) { return Db(db).FullMatch(table, columns, values, flags, maxnumber); }
        public static object MatchEntries(this IDatabase db, string table, object columns, object values) { return Db(db).MatchEntries(table, columns, values); }
        public static string Select(this IDatabase db, string table, string column, int rawid) { return Db(db).Select(table, column, rawid); }
    }

    /// <summary>CAT list helpers (lists are space-separated, elements with blanks in braces) and function calls into bound databases.
    /// Eval runs the commands of the master-data compiler package "dbm" (Dbm.cs); other CAT script text needs the engine's interpreter, which is not here.</summary>
    public partial class Interp
    {
        private readonly List<IDatabase> bound = new List<IDatabase>();
        public string Result { get; private set; }
        public int DebugMode { get; private set; }
        public string LogPath { get; private set; }
        public int InstanceId { get; private set; }
        internal void Bind(IDatabase db) { if (!bound.Contains(db)) bound.Add(db); }
        public int Eval(string script) { return EvalCommand(script); }
        public void Clear() { Result = null; }
        public object SplitList(string strlist) { return Split(strlist).Cast<object>().ToArray(); }
        public string MergeList(object array) { return string.Join(" ", ((System.Collections.IEnumerable)array).Cast<object>().Select(o => Quote(Convert.ToString(o)))); }
        public string Append(string oldlist, string element) { return string.IsNullOrEmpty(oldlist) ? Quote(element) : oldlist + " " + Quote(element); }
        public string Index(string strlist, int n) { var l = Split(strlist); return n >= 0 && n < l.Count ? l[n] : ""; }
        public int Length(string strlist) { return Split(strlist).Count; }
        /// <summary>Calls a function of the interpreter's rexp objects (Dbm.cs) or of the bound databases; 0 on success with the answer in Result.</summary>
        public int Apply(string fct, object parameters)
        {
            if (rexps != null && rexps.Has(fct))
                try { Result = rexps.Call(fct, ((System.Collections.IEnumerable)parameters).Cast<object>().Select(Convert.ToString).ToList()); return 0; }
                catch (Exception e) { Result = e.Message; return 1; }
            foreach (var db in bound) if (db.Apply(fct, parameters) == 0) { Result = db.Result; return 0; }
            Result = "unknown function " + fct;
            return 1;
        }
        public void SetDebugMode(int activate) { DebugMode = activate; }
        public void SetLogPath(string pathname) { LogPath = pathname; }
        public void SetInstanceID(int id) { InstanceId = id; }

        static string Quote(string s) { return s.IndexOfAny(new[] { ' ', '\t' }) >= 0 || s.Length == 0 ? "{" + s + "}" : s; }
        static List<string> Split(string s)
        {
            var l = new List<string>();
            int i = 0; s = s ?? "";
            while (i < s.Length)
            {
                if (char.IsWhiteSpace(s[i])) { i++; continue; }
                if (s[i] == '{')
                {
                    int depth = 1, j = i + 1;
                    while (j < s.Length && depth > 0) { if (s[j] == '{') depth++; else if (s[j] == '}') depth--; j++; }
                    l.Add(s.Substring(i + 1, j - i - 2)); i = j;
                }
                else { int j = i; while (j < s.Length && !char.IsWhiteSpace(s[j])) j++; l.Add(s.Substring(i, j - i)); i = j; }
            }
            return l;
        }
    }
    public class InterpClass : Interp { }

    /// <summary>Regular expressions (.NET syntax); CAT booleans are ints (1 true, 0 false).</summary>
    public partial class Rexp
    {
        public int Match(string regexp, string teststr) { return Regex.IsMatch(teststr ?? "", "^(?:" + regexp + ")$") ? 1 : 0; }
        public int Find(string regexp, string teststr) { return Regex.IsMatch(teststr ?? "", regexp) ? 1 : 0; }
        /// <summary>Length of the longest prefix of teststr that still can match, -1 when all of it matches.</summary>
        public int FirstError(string regexp, string teststr)
        {
            if (Match(regexp, teststr) == 1) return -1;
            for (int n = teststr.Length; n > 0; n--) if (Regex.IsMatch(teststr.Substring(0, n), "^(?:" + regexp + ")")) return n;
            return 0;
        }
        /// <summary>Edit distance; flag 1 ignores case.</summary>
        public int Levenshtein(string a, string b, int flags)
        {
            if ((flags & 1) != 0) { a = a.ToUpperInvariant(); b = b.ToUpperInvariant(); }
            var d = new int[a.Length + 1, b.Length + 1];
            for (int i = 0; i <= a.Length; i++) d[i, 0] = i;
            for (int j = 0; j <= b.Length; j++) d[0, j] = j;
            for (int i = 1; i <= a.Length; i++)
                for (int j = 1; j <= b.Length; j++)
                    d[i, j] = Math.Min(Math.Min(d[i - 1, j] + 1, d[i, j - 1] + 1), d[i - 1, j - 1] + (a[i - 1] == b[j - 1] ? 0 : 1));
            return d[a.Length, b.Length];
        }
    }
    public class RexpClass : Rexp { }

    /// <summary>Master data tables read from an XML file: &lt;Database&gt;&lt;Table Name=".."&gt;&lt;Row&gt;&lt;Col Name=".."&gt;value&lt;/Col&gt;...</summary>
    public partial class Database : IDatabase
    {
        private Dictionary<string, List<Dictionary<string, string>>> tables = new Dictionary<string, List<Dictionary<string, string>>>(StringComparer.OrdinalIgnoreCase);
        public int ErrorCode { get; private set; }
        public string Result { get; private set; }
        public string TimeStamp { get; private set; }
        public void Bind(Interp Interp) { if (Interp != null) Interp.Bind(this); }
        public void Clear() { tables.Clear(); Result = null; ErrorCode = 0; }
        public void ReleaseInstance() { Clear(); }
        public int Init(string sourcefile)
        {
            try
            {
                Clear();
                foreach (var t in XElement.Load(sourcefile).Elements("Table"))
                    tables[(string)t.Attribute("Name")] = t.Elements("Row").Select(r => r.Elements("Col").ToDictionary(c => (string)c.Attribute("Name"), c => c.Value, StringComparer.OrdinalIgnoreCase)).ToList();
                TimeStamp = System.IO.File.GetLastWriteTimeUtc(sourcefile).ToString("o");
                baseDirectory = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(sourcefile)), "x4d_db");
                return 0;
            }
            catch (Exception e) { ErrorCode = 1; Result = e.Message; return 1; }
        }
        private string baseDirectory;
        /// <summary>Functions: "load" {file}; "tables"; "fields" {table}; "Select" {table, column, rowid}; "GetBaseDirectory": the compiled (Cat-DB-2) dump beside the source file, &lt;dir&gt;/x4d_db.</summary>
        public int Apply(string fct, object parameters)
        {
            if (fct == "GetBaseDirectory") { if (baseDirectory == null) { ErrorCode = 1; Result = "no database loaded"; return 1; } Result = baseDirectory; return 0; }
            if (fct == "tables") { Result = string.Join(" ", tables.Keys); return 0; }   // the table names, as the Tcl list the callers split
            if (fct == "fields") { Result = string.Join(" ", Rows(Strings(parameters)[0]).SelectMany(r => r.Keys).Distinct(StringComparer.OrdinalIgnoreCase)); return 0; }   // a table's columns
            if (fct == "load") return Init(parameters as string ?? Strings(parameters)[0]);   // a database file, as Init reads it
            var p = ((System.Collections.IEnumerable)parameters).Cast<object>().Select(Convert.ToString).ToArray();
            if (fct == "Select" && p.Length == 3) { Result = Select(p[0], p[1], int.Parse(p[2])); return 0; }
            ErrorCode = 1; Result = "unknown function " + fct;
            return 1;
        }
        List<Dictionary<string, string>> Rows(string table)
        {
            List<Dictionary<string, string>> t;
            if (!tables.TryGetValue(table, out t)) throw new ArgumentException("Table " + table + " does not exist");
            return t;
        }
        static string Cell(Dictionary<string, string> r, string c) { string v; return r.TryGetValue(c, out v) ? v : ""; }
        static string[] Strings(object o) { return o is string ? new[] { (string)o } : ((System.Collections.IEnumerable)o).Cast<object>().Select(Convert.ToString).ToArray(); }
        public string Select(string table, string column, int rawid) { var t = Rows(table); return rawid >= 0 && rawid < t.Count ? Cell(t[rawid], column) : ""; }
        public object MatchEntry(string table, string column, string value) { return MatchEntries(table, column, value); }
        public object MatchEntries(string table, object columns, object values)
        {
            string[] c = Strings(columns), v = Strings(values);
            var t = Rows(table);
            return Enumerable.Range(0, t.Count).Where(i => c.Select((col, k) => string.Equals(Cell(t[i], col), v[k], StringComparison.OrdinalIgnoreCase)).All(x => x)).Cast<object>().ToArray();
        }
        public int CheckEntry(string table, string column, string value) { return ((object[])MatchEntry(table, column, value)).Length > 0 ? 1 : 0; }
        public int CheckEntries(string table, object columns, object values) { return ((object[])MatchEntries(table, columns, values)).Length > 0 ? 1 : 0; }
        /// <summary>Rows whose columns contain the values (case-insensitive), or equal them where the column's flag has bit 0x1 (equal), or fit them as wildcard patterns where it has bit 0x8 (globbing) or the value holds a wildcard (* or ?) and bit 0x1 is off, from the cell's start only (its end open), with or without wildcards, where it has bit 0x4 (completion), at most maxnumber (0: all); the other search modes are not told apart.</summary>
        public object FullMatch(string table, object columns, object values, object flags, int maxnumber)
        {
            string[] c = Strings(columns), v = Strings(values);
            object[] f = flags is System.Collections.IEnumerable && !(flags is string) ? ((System.Collections.IEnumerable)flags).Cast<object>().ToArray() : new[] { flags };
            Func<int, int, bool> flag = (k, bit) => f.Length > 0 && f[Math.Min(k, f.Length - 1)] != null && (Convert.ToInt32(f[Math.Min(k, f.Length - 1)]) & bit) != 0;   // the column's flag has that bit
            Func<int, bool> equal = k => flag(k, 1);
            Func<int, string> value = k => v[Math.Min(k, v.Length - 1)];   // the column's value (the last for the columns beyond)
            var t = Rows(table);
            Func<int, bool> glob = k => flag(k, 8) || (!equal(k) && value(k).IndexOfAny(new[] { '*', '?' }) >= 0);   // * and ? wildcards
            var hits = Enumerable.Range(0, t.Count).Where(i => c.Select((col, k) => glob(k)
                ? System.Text.RegularExpressions.Regex.IsMatch(Cell(t[i], col), "^" + System.Text.RegularExpressions.Regex.Escape(value(k)).Replace("\\*", ".*").Replace("\\?", ".") + (flag(k, 4) ? "" : "$"), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                : equal(k)
                ? string.Equals(Cell(t[i], col), value(k), StringComparison.OrdinalIgnoreCase)
                : flag(k, 4)
                ? Cell(t[i], col).StartsWith(value(k), StringComparison.OrdinalIgnoreCase)
                : Cell(t[i], col).IndexOf(value(k), StringComparison.OrdinalIgnoreCase) >= 0).All(x => x));
            if (maxnumber > 0) hits = hits.Take(maxnumber);
            return hits.Cast<object>().ToArray();
        }
        public int CheckSlowFullMatch(string table, object columns, object values, object flags, int maxnumber) { return ((object[])FullMatch(table, columns, values, flags, maxnumber)).Length > 0 ? 1 : 0; }
        public object Completions(string table, string column, string value, int maxnumber)
        {
            var r = Rows(table).Select(x => Cell(x, column)).Where(s => s.StartsWith(value ?? "", StringComparison.OrdinalIgnoreCase)).Distinct();
            if (maxnumber > 0) r = r.Take(maxnumber);
            return r.Cast<object>().ToArray();
        }
    }
    public class DatabaseClass : Database { }
}
