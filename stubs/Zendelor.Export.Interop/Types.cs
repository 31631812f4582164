// Stand-in for the export step's script-library interop (Zendelor.Export.Interop): the export object handed to export scripts,
// its variable lists, signal list, rollback and custom lists, and utilities. Enum arguments arrive as the callers' own enums
// (taken by number); the state that processes share is kept by Store.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;

namespace Zendelor.Export.Interop
{
    /// <summary>Result of an export script function.</summary>
    public enum EEXPORTSCRIPTRESULT { esuccess = 0, eRetryLater = 1, eFailed = 2, eSendToSupervisor = 101, eSendToTrash = 102 }

    public interface Export
    {
        string AppPath { get; }
        GlobalVariables GlobalVariables { get; }
        ClientVariables ClientVariables { get; }
        Utils Utils { get; }
        SignalList SignalList { get; }
        List RollbackList { get; }
        bool CheckBatchState { get; set; }
        int RetryTimeout { get; set; }
        object JobFilter { get; set; }
        object JobSort { get; set; }
        object get_ExtendedProperty(string PropertyName);
        void set_ExtendedProperty(string PropertyName, object Value);
        List GetCustomList(string Name, bool bGlobal);
        void SendLogMessage(string sMessageText, object MsgCategory = null, string sFunctionName = null);
        bool HasGUI();
        Zendelor.DRID.Interop.RID ProcessDocumentResult(ref object SuperDoc);
        Image CreateImageControl();
    }

    public class ExportClass : Export
    {
        private readonly Dictionary<string, object> extended = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        private readonly GlobalVariablesClass globals = new GlobalVariablesClass();
        private readonly ClientVariablesClass clients = new ClientVariablesClass();
        private readonly UtilsClass utils = new UtilsClass();
        private readonly SignalListClass signals = new SignalListClass();
        private readonly ListClass rollback = new ListClass("rollback");

        /// <summary>Folder of the calling export process.</summary>
        public string AppPath { get { return AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar); } }
        public GlobalVariables GlobalVariables { get { return globals; } }
        public ClientVariables ClientVariables { get { return clients; } }
        public Utils Utils { get { return utils; } }
        public SignalList SignalList { get { return signals; } }
        public List RollbackList { get { return rollback; } }
        public bool CheckBatchState { get; set; }
        public int RetryTimeout { get; set; }
        public object JobFilter { get; set; } = new object[0];
        public object JobSort { get; set; } = new object[0];
        public object get_ExtendedProperty(string PropertyName) { object v; return extended.TryGetValue(PropertyName, out v) ? v : null; }
        public void set_ExtendedProperty(string PropertyName, object Value) { extended[PropertyName] = Value; }
        public List GetCustomList(string Name, bool bGlobal) { return string.IsNullOrEmpty(Name) ? null : new ListClass((bGlobal ? "globallist_" : "list_") + Name.ToUpperInvariant()); }

        /// <summary>Appends the message to the project's shared message log (Messages.log) and traces it.</summary>
        public void SendLogMessage(string sMessageText, object MsgCategory = null, string sFunctionName = null)
        {
            string line = string.Format("{0:yyyy-MM-dd HH:mm:ss}\t{1}\t{2}\t{3}\t{4}", DateTime.Now, Process.GetCurrentProcess().Id, MsgCategory == null ? "0" : Convert.ToInt32(MsgCategory).ToString(), sFunctionName ?? "", sMessageText);
            Trace.WriteLine(line);
            Store.Update("Messages", t => { File.AppendAllText(Path.Combine(Store.Root, "Messages.log"), line + Environment.NewLine); return 0; }, false);
        }

        /// <summary>True when the control file SRCONTRL.FILE in the shared folder has GUI_ACTIVE=1 in section Trusted.</summary>
        public bool HasGUI() { return utils.GetIniString("Trusted", "GUI_ACTIVE", "0", Path.Combine(Store.Root, "SRCONTRL.FILE")).Trim() == "1"; }

        /// <summary>The document result (RID) kept with the super-document.</summary>
        public Zendelor.DRID.Interop.RID ProcessDocumentResult(ref object SuperDoc)
        {
            if (SuperDoc == null) throw new ArgumentNullException("SuperDoc");
            object result = ((dynamic)SuperDoc).ClassData.Result;
            return result as Zendelor.DRID.Interop.RID;
        }

        public Image CreateImageControl() { return new ImageClass(); }
    }

    public interface GlobalVariables
    {
        object GetValue(string sValueName);
        void SetValue(string sValueName, object ValueContent);
        void RemoveValue(string sValueName);
    }

    /// <summary>Variables shared by all processes of the project; a missing one reads as null.</summary>
    public class GlobalVariablesClass : GlobalVariables
    {
        public object GetValue(string sValueName) { return Store.Read("GlobalVariables", t => t[sValueName.ToUpperInvariant()]); }
        public void SetValue(string sValueName, object ValueContent) { Store.Update("GlobalVariables", t => t[sValueName.ToUpperInvariant()] = ValueContent); }
        public void RemoveValue(string sValueName) { Store.Update("GlobalVariables", t => { t.Remove(sValueName.ToUpperInvariant()); return 0; }); }
    }

    public interface ClientVariables
    {
        object GetValue(string sValueName, int lClientID = -1);
        void SetValue(string sValueName, object ValueContent, int lClientID = -1);
        void RemoveValue(string sValueName, int lClientID = -1);
    }

    /// <summary>Variables per client; a value stored for client -1 is seen by every client that has none of its own.</summary>
    public class ClientVariablesClass : ClientVariables
    {
        private static string Key(string name, int client) { return client + "|" + name.ToUpperInvariant(); }
        public object GetValue(string sValueName, int lClientID = -1)
        {
            return Store.Read("ClientVariables", t => t.ContainsKey(Key(sValueName, lClientID)) ? t[Key(sValueName, lClientID)] : t[Key(sValueName, -1)]);
        }
        public void SetValue(string sValueName, object ValueContent, int lClientID = -1) { Store.Update("ClientVariables", t => t[Key(sValueName, lClientID)] = ValueContent); }
        public void RemoveValue(string sValueName, int lClientID = -1) { Store.Update("ClientVariables", t => { t.Remove(Key(sValueName, lClientID)); return 0; }); }
    }

    /// <summary>Field numbers of list and signal items (as the callers' EFieldName / ESignalAttribute give them).</summary>
    internal static class Fields
    {
        public const int Id = 0, CreationDate = 1, LastModified = 2, State = 3, SParam1 = 4, SParam2 = 5, LParam1 = 6, LParam2 = 7,
            Description = 8, ClientID = 9, Action = 20, BatchId = 30, BatchName = 31, BLOB = 32;
        private static readonly Dictionary<string, int> names = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase)
        {
            { "Id", Id }, { "CreationDate", CreationDate }, { "LastModified", LastModified }, { "State", State }, { "SParam1", SParam1 },
            { "SParam2", SParam2 }, { "LParam1", LParam1 }, { "LParam2", LParam2 }, { "Description", Description }, { "ClientID", ClientID },
            { "Action", Action }, { "BatchId", BatchId }, { "BatchName", BatchName }, { "BLOB", BLOB },
        };
        /// <summary>A field given by number, by the callers' enum or by name (with or without the eExp prefix).</summary>
        public static int Of(object field)
        {
            var s = field as string;
            if (s == null) return Convert.ToInt32(field);
            if (s.StartsWith("eExp", StringComparison.OrdinalIgnoreCase)) s = s.Substring(4);
            int id;
            if (names.TryGetValue(s, out id) || int.TryParse(s, out id)) return id;
            throw new ArgumentException("Unknown field: " + field);
        }
        public static bool Matches(Hashtable row, object filter)
        {
            foreach (object[] f in (object[])filter ?? new object[0])
                if (!Store.Compare(row[Of(f[0])], Convert.ToString(f[1]), f[2])) return false;
            return true;
        }
    }

    public interface List
    {
        int AddItem(int Action = -1, int State = -1, string sParam1 = null, string sParam2 = null, int lParam1 = -1, int lParam2 = -1, string Description = null, int ClientID = -1);
        void SetValues(int RowId, int State = -1, int Action = -1, string sParam1 = null, string sParam2 = null, int lParam1 = -1, int lParam2 = -1, string Description = null, int ClientID = -1);
        void DeleteItem(int RowId);
        void SetValue(int RowId, object eParamName, object eParamValue);
        object GetValue(int RowId, object eParamName);
        object Find(object Filter);
        int GetListCount(int ClientID = -1);
    }

    /// <summary>A shared list of items (rows with numbered fields), e.g. the rollback list.</summary>
    public class ListClass : List
    {
        private readonly string table;
        public ListClass() : this("list") { }
        internal ListClass(string table) { this.table = table; }

        private static Hashtable Row(Hashtable t, int rowId)
        {
            var row = t[rowId] as Hashtable;
            if (row == null) throw new ArgumentException("No list item with RowId " + rowId);
            return row;
        }
        private static void Put(Hashtable row, int field, object value) { row[field] = value; row[Fields.LastModified] = DateTime.Now; }

        public int AddItem(int Action = -1, int State = -1, string sParam1 = null, string sParam2 = null, int lParam1 = -1, int lParam2 = -1, string Description = null, int ClientID = -1)
        {
            return Store.Update(table, t =>
            {
                int id = (t["#next"] as int? ?? 0) + 1; t["#next"] = id;
                var now = DateTime.Now;
                t[id] = new Hashtable
                {
                    { Fields.Id, id }, { Fields.CreationDate, now }, { Fields.LastModified, now }, { Fields.Action, Action }, { Fields.State, State },
                    { Fields.SParam1, sParam1 ?? "" }, { Fields.SParam2, sParam2 ?? "" }, { Fields.LParam1, lParam1 }, { Fields.LParam2, lParam2 },
                    { Fields.Description, Description ?? "" }, { Fields.ClientID, ClientID },
                };
                return id;
            });
        }
        /// <summary>Sets the given values; -1 and null leave a value as it is.</summary>
        public void SetValues(int RowId, int State = -1, int Action = -1, string sParam1 = null, string sParam2 = null, int lParam1 = -1, int lParam2 = -1, string Description = null, int ClientID = -1)
        {
            Store.Update(table, t =>
            {
                var row = Row(t, RowId);
                if (State != -1) Put(row, Fields.State, State);
                if (Action != -1) Put(row, Fields.Action, Action);
                if (sParam1 != null) Put(row, Fields.SParam1, sParam1);
                if (sParam2 != null) Put(row, Fields.SParam2, sParam2);
                if (lParam1 != -1) Put(row, Fields.LParam1, lParam1);
                if (lParam2 != -1) Put(row, Fields.LParam2, lParam2);
                if (Description != null) Put(row, Fields.Description, Description);
                if (ClientID != -1) Put(row, Fields.ClientID, ClientID);
                return 0;
            });
        }
        public void DeleteItem(int RowId) { Store.Update(table, t => { Row(t, RowId); t.Remove(RowId); return 0; }); }
        public void SetValue(int RowId, object eParamName, object eParamValue)
        {
            int field = Fields.Of(eParamName);
            if (field == Fields.Id || field == Fields.CreationDate) throw new ArgumentException("Field " + field + " is read-only");
            Store.Update(table, t => { Put(Row(t, RowId), field, eParamValue); return 0; });
        }
        public object GetValue(int RowId, object eParamName) { int field = Fields.Of(eParamName); return Store.Read(table, t => Row(t, RowId)[field]); }
        /// <summary>RowIds of the items that meet every filter condition {field, operator, value}, in the order of their creation.</summary>
        public object Find(object Filter)
        {
            return Store.Read(table, t => t.Keys.OfType<int>().OrderBy(k => k).Where(k => Fields.Matches((Hashtable)t[k], Filter)).Cast<object>().ToArray());
        }
        public int GetListCount(int ClientID = -1)
        {
            return Store.Read(table, t => t.Keys.OfType<int>().Count(k => ClientID == -1 || Convert.ToInt32(((Hashtable)t[k])[Fields.ClientID]) == ClientID));
        }
    }

    public interface SignalList
    {
        int CreateItem(string BatchId, object SignalState = null, string BatchName = null, string sParam1 = null, string sParam2 = null, int lParam1 = 0, int lParam2 = 0, string Description = null, object BLOB = null);
        void SetValues(string BatchId, object SignalState = null, string BatchName = null, string sParam1 = null, string sParam2 = null, int lParam1 = 0, int lParam2 = 0, string Description = null, object BLOB = null);
        dynamic GetState(string BatchId);
        void SetState(string BatchId, object SignalState);
        void SetValue(string BatchId, object eParamName, object ParamValue);
        object GetValue(string BatchId, object eParamName);
        void RemoveItem(string BatchId);
        int GetListCount();
        object Find(object Filter);
    }

    /// <summary>The export signal list: one item per batch, keyed by BatchId, shared by the export processes.</summary>
    public class SignalListClass : SignalList
    {
        private const string Table = "SignalList";
        private static Hashtable Item(Hashtable t, string batchId)
        {
            var row = t["B|" + batchId] as Hashtable;
            if (row == null) throw new ArgumentException("No signal item for BatchId " + batchId);
            return row;
        }
        /// <summary>States are kept as numbers; the enum type a caller passed is kept so that GetState hands the same type back.</summary>
        private static void PutState(Hashtable t, Hashtable row, object state)
        {
            if (state is Enum) t["#statetype"] = state.GetType().AssemblyQualifiedName;
            row[Fields.State] = state == null ? 0 : Convert.ToInt32(state);
        }
        private static void Fill(Hashtable row, string batchName, string s1, string s2, int l1, int l2, string description, object blob)
        {
            row[Fields.BatchName] = batchName ?? ""; row[Fields.SParam1] = s1 ?? ""; row[Fields.SParam2] = s2 ?? "";
            row[Fields.LParam1] = l1; row[Fields.LParam2] = l2; row[Fields.Description] = description ?? ""; row[Fields.BLOB] = blob;
            row[Fields.LastModified] = DateTime.Now;
        }

        public int CreateItem(string BatchId, object SignalState = null, string BatchName = null, string sParam1 = null, string sParam2 = null, int lParam1 = 0, int lParam2 = 0, string Description = null, object BLOB = null)
        {
            if (string.IsNullOrEmpty(BatchId)) throw new ArgumentException("BatchId is empty");
            return Store.Update(Table, t =>
            {
                if (t.ContainsKey("B|" + BatchId)) throw new InvalidOperationException("Signal item exists for BatchId " + BatchId);
                int id = (t["#next"] as int? ?? 0) + 1; t["#next"] = id;
                var row = new Hashtable { { Fields.Id, id }, { Fields.CreationDate, DateTime.Now }, { Fields.BatchId, BatchId }, { Fields.ClientID, -1 } };
                PutState(t, row, SignalState);
                Fill(row, BatchName, sParam1, sParam2, lParam1, lParam2, Description, BLOB);
                t["B|" + BatchId] = row;
                return id;
            });
        }
        public void SetValues(string BatchId, object SignalState = null, string BatchName = null, string sParam1 = null, string sParam2 = null, int lParam1 = 0, int lParam2 = 0, string Description = null, object BLOB = null)
        {
            Store.Update(Table, t => { var row = Item(t, BatchId); PutState(t, row, SignalState); Fill(row, BatchName, sParam1, sParam2, lParam1, lParam2, Description, BLOB); return 0; });
        }
        public dynamic GetState(string BatchId)
        {
            return Store.Read(Table, t =>
            {
                int state = Convert.ToInt32(Item(t, BatchId)[Fields.State]);
                Type type = t["#statetype"] == null ? null : Type.GetType((string)t["#statetype"], false);
                return type == null ? (object)state : Enum.ToObject(type, state);
            });
        }
        public void SetState(string BatchId, object SignalState) { Store.Update(Table, t => { var row = Item(t, BatchId); PutState(t, row, SignalState); row[Fields.LastModified] = DateTime.Now; return 0; }); }
        public void SetValue(string BatchId, object eParamName, object ParamValue)
        {
            int field = Fields.Of(eParamName);
            if (field == Fields.Id || field == Fields.CreationDate || field == Fields.BatchId) throw new ArgumentException("Field " + field + " is read-only");
            Store.Update(Table, t =>
            {
                var row = Item(t, BatchId);
                if (field == Fields.State) PutState(t, row, ParamValue); else row[field] = ParamValue;
                row[Fields.LastModified] = DateTime.Now;
                return 0;
            });
        }
        public object GetValue(string BatchId, object eParamName) { int field = Fields.Of(eParamName); return Store.Read(Table, t => Item(t, BatchId)[field]); }
        public void RemoveItem(string BatchId) { Store.Update(Table, t => { Item(t, BatchId); t.Remove("B|" + BatchId); return 0; }); }
        public int GetListCount() { return Store.Read(Table, t => t.Keys.OfType<string>().Count(k => k.StartsWith("B|"))); }
        /// <summary>BatchIds of the items that meet every filter condition, in the order the items were signalled.</summary>
        public object Find(object Filter)
        {
            return Store.Read(Table, t => t.Keys.OfType<string>().Where(k => k.StartsWith("B|")).Select(k => (Hashtable)t[k])
                .OrderBy(r => (int)r[Fields.Id]).Where(r => Fields.Matches(r, Filter)).Select(r => r[Fields.BatchId]).ToArray());
        }
    }

    public interface Utils
    {
        int GetImageFormatInfo(string FileName);
        short GetImagePageCount(string FileName);
        string GetIniString(string Section, string key, string DEFAULT, string INIFile);
        string WriteIniString(string Section, string key, string Value, string INIFile);
    }

    public class UtilsClass : Utils
    {
        /// <summary>Bits per pixel of the image file, -1 if it is no readable image.</summary>
        public int GetImageFormatInfo(string FileName)
        {
            try { var p = ImageClass.Pages(File.ReadAllBytes(FileName), 0, 1)[0]; p.Key.Dispose(); return p.Value; }
            catch (Exception) { return -1; }
        }
        /// <summary>Number of pages of the image file, -1 if it is no readable image.</summary>
        public short GetImagePageCount(string FileName)
        {
            try { return (short)ImageClass.PageCount(File.ReadAllBytes(FileName)); }
            catch (Exception) { return -1; }
        }

        private static List<string> ReadLines(string file) { return File.Exists(file) ? File.ReadAllLines(file).ToList() : new List<string>(); }
        private static int SectionStart(List<string> lines, string section)
        {
            return lines.FindIndex(l => l.Trim().StartsWith("[") && string.Equals(l.Trim().TrimStart('[').TrimEnd(']').Trim(), section, StringComparison.OrdinalIgnoreCase));
        }
        private static int KeyLine(List<string> lines, int start, string key)
        {
            for (int i = start + 1; i < lines.Count && !lines[i].Trim().StartsWith("["); i++)
            {
                int eq = lines[i].IndexOf('=');
                if (eq > 0 && string.Equals(lines[i].Substring(0, eq).Trim(), key, StringComparison.OrdinalIgnoreCase)) return i;
            }
            return -1;
        }
        /// <summary>The value of key in [Section] of an ini file, DEFAULT if there is none.</summary>
        public string GetIniString(string Section, string key, string DEFAULT, string INIFile)
        {
            var lines = ReadLines(INIFile);
            int s = SectionStart(lines, Section);
            int k = s < 0 ? -1 : KeyLine(lines, s, key);
            return k < 0 ? DEFAULT : lines[k].Substring(lines[k].IndexOf('=') + 1).Trim();
        }
        /// <summary>Writes key=Value into [Section] of an ini file (made if missing); returns Value, or "" on failure.</summary>
        public string WriteIniString(string Section, string key, string Value, string INIFile)
        {
            try
            {
                var lines = ReadLines(INIFile);
                int s = SectionStart(lines, Section);
                if (s < 0) { lines.Add("[" + Section + "]"); s = lines.Count - 1; }
                int k = KeyLine(lines, s, key);
                if (k >= 0) lines[k] = key + "=" + Value;
                else
                {
                    int end = s + 1;
                    while (end < lines.Count && !lines[end].Trim().StartsWith("[")) end++;
                    while (end > s + 1 && lines[end - 1].Trim() == "") end--;
                    lines.Insert(end, key + "=" + Value);
                }
                File.WriteAllLines(INIFile, lines);
                return Value;
            }
            catch (Exception) { return ""; }
        }
    }
}
