// Stand-in for the capture engine's ComCat2 interop (Zendelor.ComCat2.Interop): the Cat-DB-2 master-data compiler.
// A compile reads the source tables <SrcPath>/<table>.csv (first line the column names, separated by ';', ',' or tab) and
// writes each into <DbPath>/<table>.xml (<Database><Table Name><Row><Col Name>value</Col>...), with the database version
// (a counter) in <DbPath>/version; the compile result is added to the configuration as node CompileResult.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Xml.Linq;

namespace Zendelor.ComCat2.Interop
{
    public interface IGlb
    {
        string GetVersionInfo();
        Config CreateConfig();
        DataBase CreateDatabase();
        void Eval(string Command, Config Parameters);
    }

    /// <summary>The compiler's entry object.</summary>
    public class Glb : IGlb
    {
        /// <summary>Where compiler output goes (command "SetOutputFct", parameter OutputFctPtr: a native callback taking a zero-terminated text).</summary>
        internal static IntPtr OutputFct;

        public string GetVersionInfo()
        {
            var v = typeof(Glb).Assembly.GetName().Version;
            return new XElement("Root", new XElement("CatVersionStr", v.ToString()), new XElement("CatVersionBuild", v.Build)).ToString();
        }
        public Config CreateConfig() { return new ConfigClass(); }
        public DataBase CreateDatabase() { return new DataBaseClass(); }
        public void Eval(string Command, Config Parameters)
        {
            if (Command != "SetOutputFct") throw new ArgumentException("unknown command " + Command);
            OutputFct = new IntPtr(long.Parse(Parameters.Child("OutputFctPtr") ?? "0"));
        }

        [UnmanagedFunctionPointer(CallingConvention.StdCall)]
        private delegate void Output(IntPtr text);

        internal static void Write(string text)
        {
            if (OutputFct == IntPtr.Zero) return;
            IntPtr p = Marshal.StringToHGlobalAnsi(text + "\n");
            try
            {
                // Mono hands back the caller's own delegate for a pointer made from one; its parameter may be a byte*.
                Delegate d = Marshal.GetDelegateForFunctionPointer(OutputFct, typeof(Output));
                var call = new System.Reflection.Emit.DynamicMethod("Output", null, new[] { typeof(Delegate), typeof(IntPtr) }, typeof(Glb).Module, true);
                var il = call.GetILGenerator();
                il.Emit(System.Reflection.Emit.OpCodes.Ldarg_0);
                il.Emit(System.Reflection.Emit.OpCodes.Castclass, d.GetType());
                il.Emit(System.Reflection.Emit.OpCodes.Ldarg_1);
                il.Emit(System.Reflection.Emit.OpCodes.Callvirt, d.GetType().GetMethod("Invoke"));
                il.Emit(System.Reflection.Emit.OpCodes.Ret);
                call.Invoke(null, new object[] { d, p });
            }
            finally { Marshal.FreeHGlobal(p); }
        }
    }
    public class GlbClass : Glb { }

    public interface IConfig
    {
        Config CreateChild(string Name);
        void CreateChildBool(string Name, bool Value);
        void CreateChildInt(string Name, int Value);
        void CreateChildStr(string Name, string Value);
        void LoadFromXMLString(string Xml);
        string GetXMlString();
    }

    /// <summary>A configuration tree of named nodes with values.</summary>
    public class Config : IConfig
    {
        internal XElement Node = new XElement("Config");

        public Config CreateChild(string Name) { var c = new ConfigClass(); c.Node = new XElement(Name); Node.Add(c.Node); return c; }
        public void CreateChildBool(string Name, bool Value) { Node.Add(new XElement(Name, Value ? "1" : "0")); }
        public void CreateChildInt(string Name, int Value) { Node.Add(new XElement(Name, Value)); }
        public void CreateChildStr(string Name, string Value) { Node.Add(new XElement(Name, Value ?? "")); }
        /// <summary>Adds the children of the XML's root element.</summary>
        public void LoadFromXMLString(string Xml) { Node.Add(XElement.Parse(Xml).Elements()); }
        public string GetXMlString() { return Node.ToString(); }

        internal string Child(string name) { var e = Node.Element(name); return e == null ? null : e.Value; }
    }
    public class ConfigClass : Config { }

    /// <summary>Compiles the configured tables.</summary>
    public class DataBase
    {
        /// <summary>
        /// Parameters: SrcPath, DbPath, Update (1: only tables whose source is newer than the compiled one), NoThrowSrc (a missing
        /// source is reported, not thrown), Tab {Name, Col...}. Result node CompileResult: Compiled {Tab, ErrCnt, ErrFile},
        /// MissingFile {Tab}, MissingCols {Tab, Col...}, or CompileError.
        /// </summary>
        public void Compile(Config Parameters)
        {
            var res = new XElement("CompileResult");
            Parameters.Node.Add(res);
            try
            {
                string src = Parameters.Child("SrcPath"), db = Parameters.Child("DbPath");
                bool update = Parameters.Child("Update") == "1", noThrow = Parameters.Child("NoThrowSrc") == "1";
                Directory.CreateDirectory(db);
                bool changed = false;
                foreach (var tab in Parameters.Node.Elements("Tab"))
                {
                    string name = (string)tab.Element("Name");
                    string[] cols = tab.Elements("Col").Select(c => c.Value).ToArray();
                    string file = Path.Combine(src, name + ".csv");
                    if (!File.Exists(file))
                    {
                        if (!noThrow) throw new FileNotFoundException("missing source file for table " + name, file);
                        res.Add(new XElement("MissingFile", new XElement("Tab", name)));
                        continue;
                    }
                    string[] lines = File.ReadAllLines(file, Encoding.UTF8);
                    char sep = lines.Length == 0 ? ';' : lines[0].IndexOf(';') >= 0 ? ';' : lines[0].IndexOf('\t') >= 0 ? '\t' : ',';
                    string[] head = lines.Length == 0 ? new string[0] : lines[0].Split(sep).Select(h => h.Trim()).ToArray();
                    var missing = cols.Where(c => !head.Contains(c, StringComparer.OrdinalIgnoreCase)).ToList();
                    if (missing.Count > 0)
                    {
                        res.Add(new XElement("MissingCols", new XElement("Tab", name), missing.Select(c => new XElement("Col", c))));
                        continue;
                    }
                    string dst = Path.Combine(db, name + ".xml");
                    if (update && File.Exists(dst) && File.GetLastWriteTimeUtc(dst) >= File.GetLastWriteTimeUtc(file)) continue;
                    var table = new XElement("Table", new XAttribute("Name", name));
                    var bad = new List<string>();
                    foreach (string line in lines.Skip(1).Where(l => l.Trim().Length > 0))
                    {
                        string[] f = line.Split(sep);
                        if (f.Length != head.Length) { bad.Add(line); continue; }
                        table.Add(new XElement("Row", cols.Select(c => new XElement("Col", new XAttribute("Name", c), f[Array.FindIndex(head, h => string.Equals(h, c, StringComparison.OrdinalIgnoreCase))]))));
                    }
                    new XElement("Database", table).Save(dst);
                    changed = true;
                    var compiled = new XElement("Compiled", new XElement("Tab", name), new XElement("ErrCnt", bad.Count));
                    if (bad.Count > 0)
                    {
                        string err = Path.Combine(db, name + ".err");
                        File.WriteAllLines(err, bad);
                        compiled.Add(new XElement("ErrFile", err));
                    }
                    res.Add(compiled);
                    Glb.Write("compiled table " + name + ": " + (table.Elements().Count()) + " rows, " + bad.Count + " errors");
                }
                if (changed) File.WriteAllText(Path.Combine(db, "version"), (Version(db) + 1).ToString());
            }
            catch (Exception e)
            {
                res.Add(new XElement("CompileError", e.Message));
            }
        }

        /// <summary>The version of the database at that path: the number of compiles that changed it (0 when none).</summary>
        public long Version(string DbPath)
        {
            string f = Path.Combine(DbPath, "version");
            return File.Exists(f) ? long.Parse(File.ReadAllText(f).Trim()) : 0;
        }
    }
    public class DataBaseClass : DataBase { }
}
