// Stand-in for the workflow server's (WOM) client interop (Zendelor.WOM.Interop): the server objects the callers create
// (by class or through Interaction.CreateObject with their ProgIds), working on the files described in Store.cs.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading;
using System.Xml.Linq;

namespace Zendelor.WOM.Interop
{
    /// <summary>Connections to the server: WOM/Connections/&lt;id&gt;.xml.</summary>
    public class Access
    {
        public bool OpenConnection(string Machine, string Application, string Version, int DomainId, int ProgramId, ref TCONNECTIONINFO ConnectionInfo)
        {
            string dir = WomStore.Wom("Connections");
            int id = WomStore.NextId(dir, ".xml");
            var info = new TCONNECTIONINFO { lId = id, sMachine = Machine, sApplication = Application, sVersion = Version, dtOpened = DateTime.Now };
            WomStore.Save(Path.Combine(dir, id + ".xml"), new XElement("Connection", new XAttribute("Id", id), new XAttribute("Machine", Machine ?? ""),
                new XAttribute("Application", Application ?? ""), new XAttribute("Version", Version ?? ""), new XAttribute("Opened", info.dtOpened.ToString("o"))));
            ConnectionInfo = info;
            return true;
        }

        /// <summary>Closes a connection; a connection opened elsewhere (not listed) is left alone.</summary>
        public void CloseConnection(int ConnectionId)
        {
            string f = Path.Combine(WomStore.Wom("Connections"), ConnectionId + ".xml");
            if (File.Exists(f)) File.Delete(f);
        }
    }
    [ProgId("WOM.Access")]
    public class AccessClass : Access { }

    /// <summary>Server parameters and application attributes (WOM/Server.xml), control messages between queues.</summary>
    public class System
    {
        internal static XElement Server { get { return WomStore.Load(Path.Combine(WomStore.Wom(), "Server.xml"), "Server"); } }

        /// <summary>A Param of Server.xml; without one, InterfaceVersion is this client's (212), Features 0 (single client).</summary>
        public object GetServerParameter(string Name)
        {
            var p = Server.Elements("Param").FirstOrDefault(e => string.Equals((string)e.Attribute("Name"), Name, StringComparison.OrdinalIgnoreCase));
            if (p != null) return WomValue.FromXml(p);
            switch (Name)
            {
                case "InterfaceVersion": return 212;
                case "Features": return 0;
            }
            return null;
        }

        /// <summary>An Attribute of Server.xml (Name, Key = the arguments joined by '|'); the licence key repository answers a licence that grants nothing (an empty key graph).</summary>
        public object GetApplicationAttribute(int ConnectionId, string Name, object Arguments)
        {
            var args = Arguments as global::System.Collections.IEnumerable;
            string key = Arguments == null ? "" : Arguments is string ? (string)Arguments : string.Join("|", args.Cast<object>().Select(Convert.ToString));
            if (string.Equals(Name, "CollPropValue", StringComparison.OrdinalIgnoreCase) && key.StartsWith("LB", StringComparison.OrdinalIgnoreCase))
                return Convert.ToBase64String(new Zendelor.LibDGraph2.Interop.DGraphClass().SaveToBinaryBuffer());
            var a = Server.Elements("Attribute").FirstOrDefault(e => (string)e.Attribute("Name") == Name && ((string)e.Attribute("Key") ?? "") == key);
            return a == null ? null : WomValue.FromXml(a);
        }

        /// <summary>Puts a message into the queue whose internal id is sTargetQueue.</summary>
        public void SendControlMessage(int ConnectionId, ref TCONTROLMESSAGE Message)
        {
            string target = Message.sTargetQueue;
            var q = Queues.All().FirstOrDefault(e => e.sInternalId == target);
            if (q.sInternalId == null) throw new ArgumentException("Queue " + target + " does not exist");
            string dir = Queues.MessageDir(q.lId);
            var x = new XElement("Message", new XAttribute("ResponseQueue", Message.sResponseQueue ?? ""), new XAttribute("TargetQueue", target),
                new XAttribute("ProgId", Message.lProgId), new XAttribute("Sent", DateTime.Now.ToString("o")), WomValue.ToXml("Body", "Body", Message.vBody));
            string name = DateTime.UtcNow.ToString("yyyyMMddHHmmssfffffff") + "_" + Guid.NewGuid().ToString("N");
            WomStore.Save(Path.Combine(dir, name + ".msg"), x);
        }

        /// <summary>Takes the oldest message of a queue; false (and an empty message) when there is none.</summary>
        public bool ReceiveControlMessage(int ConnectionId, int QueueId, int ProgId, ref TCONTROLMESSAGE Message)
        {
            string dir = Queues.MessageDir(QueueId);
            foreach (string f in Directory.GetFiles(dir, "*.msg").OrderBy(n => n, StringComparer.Ordinal))
            {
                string taken = f + ".taken" + Guid.NewGuid().ToString("N");
                try { File.Move(f, taken); } catch (IOException) { continue; }
                var x = XElement.Load(taken);
                File.Delete(taken);
                Message = new TCONTROLMESSAGE
                {
                    vBody = WomValue.FromXml(x.Element("Body")), sResponseQueue = (string)x.Attribute("ResponseQueue"), sTargetQueue = (string)x.Attribute("TargetQueue"),
                    lProgId = (int)x.Attribute("ProgId"), dtSent = DateTime.Parse((string)x.Attribute("Sent"), null, global::System.Globalization.DateTimeStyles.RoundtripKind)
                };
                return true;
            }
            Message = new TCONTROLMESSAGE();
            return false;
        }
    }
    [ProgId("WOM.System")]
    public class SystemClass : System { }

    /// <summary>The queue list WOM/Queues.xml; messages of queue n in WOM/Queues/n/.</summary>
    internal static class Queues
    {
        static string File_ { get { return Path.Combine(WomStore.Wom(), "Queues.xml"); } }
        public static string MessageDir(int id)
        {
            if (!All().Any(q => q.lId == id)) throw new ArgumentException("Queue " + id + " does not exist");
            return WomStore.Wom("Queues", id.ToString());
        }
        public static List<TQUEUEINFO> All()
        {
            return WomStore.Load(File_, "Queues").Elements("Queue").Select(e => new TQUEUEINFO
            {
                lId = (int)e.Attribute("Id"), sName = (string)e.Attribute("Name"), sDisplayName = (string)e.Attribute("DisplayName"),
                sInternalId = (string)e.Attribute("InternalId"), eType = (EQUEUETYPE)(int)e.Attribute("Type")
            }).ToList();
        }
        public static int Create(EQUEUETYPE type, string name, string displayName)
        {
            using (var m = new Mutex(false, "Zendelor.WOM.Queues"))
            {
                m.WaitOne();
                try
                {
                    var x = WomStore.Load(File_, "Queues");
                    var old = x.Elements("Queue").FirstOrDefault(e => (string)e.Attribute("Name") == name);
                    if (old != null) return (int)old.Attribute("Id");
                    int id = x.Elements("Queue").Select(e => (int)e.Attribute("Id")).DefaultIfEmpty(0).Max() + 1;
                    x.Add(new XElement("Queue", new XAttribute("Id", id), new XAttribute("Name", name ?? ""), new XAttribute("DisplayName", displayName ?? name ?? ""),
                        new XAttribute("InternalId", "Q" + id + "_" + Guid.NewGuid().ToString("N")), new XAttribute("Type", (int)type)));
                    WomStore.Save(File_, x);
                    return id;
                }
                finally { m.ReleaseMutex(); }
            }
        }
    }

    /// <summary>User tables, queues and configuration blocks of the server.</summary>
    public class ConfigurationRepository
    {
        // --- user tables: the runtime's Config/UserTables/<name>.xml; a table's id is its root's Id attribute ----------------
        static string TableDir { get { return WomStore.Dir(Path.Combine(WomStore.Root, "Config", "UserTables")); } }

        static List<KeyValuePair<int, string>> Tables()
        {
            var list = new List<KeyValuePair<int, string>>();
            var files = Directory.GetFiles(TableDir, "*.xml").OrderBy(f => f, StringComparer.Ordinal).ToList();
            var loaded = files.Select(f => new { f, x = XElement.Load(f) }).ToList();
            int next = loaded.Select(a => (int?)a.x.Attribute("Id") ?? 0).DefaultIfEmpty(0).Max();
            foreach (var a in loaded)
            {
                if (a.x.Attribute("Id") == null) { a.x.SetAttributeValue("Id", ++next); WomStore.Save(a.f, a.x); }
                list.Add(new KeyValuePair<int, string>((int)a.x.Attribute("Id"), a.f));
            }
            return list;
        }

        static string TableFile(int tableId)
        {
            foreach (var t in Tables()) if (t.Key == tableId) return t.Value;
            throw new ArgumentException("User table " + tableId + " does not exist");
        }

        static XElement Row(XElement t, int rowId)
        {
            var r = t.Elements("Row").FirstOrDefault(e => (int)e.Attribute("Id") == rowId);
            if (r == null) throw new ArgumentException("Row " + rowId + " does not exist");
            return r;
        }

        static object Cell(XElement row, string col)
        {
            if (string.Equals(col, "Id", StringComparison.OrdinalIgnoreCase)) return (int)row.Attribute("Id");
            var c = row.Elements("Cell").FirstOrDefault(e => string.Equals((string)e.Attribute("Name"), col, StringComparison.OrdinalIgnoreCase));
            return c == null ? null : WomValue.FromXml(c);
        }

        static void SetCell(XElement row, string col, object v)
        {
            row.Elements("Cell").Where(e => string.Equals((string)e.Attribute("Name"), col, StringComparison.OrdinalIgnoreCase)).Remove();
            row.Add(WomValue.ToXml("Cell", col, v));
        }

        /// <summary>Four parallel object[]: table names, display names, row counts, table ids.</summary>
        public void GetUserTableList(int ConnectionId, ref object TableNames, ref object TableViews, ref object RowCounts, ref object TableIds)
        {
            var t = Tables();
            var x = t.Select(a => XElement.Load(a.Value)).ToList();
            TableNames = t.Select(a => (object)Path.GetFileNameWithoutExtension(a.Value)).ToArray();
            TableViews = x.Select(e => (object)((string)e.Attribute("DisplayName") ?? "")).ToArray();
            RowCounts = x.Select(e => (object)e.Elements("Row").Count()).ToArray();
            TableIds = t.Select(a => (object)a.Key).ToArray();
        }

        /// <summary>Row ids (object[] of int) matching the filter, sorted by the columns named in Sort; false when none match.</summary>
        public bool GetUserTableRowIds(int ConnectionId, int TableId, string Filter, object Sort, ref object RowIds)
        {
            IEnumerable<XElement> rows = XElement.Load(TableFile(TableId)).Elements("Row").Where(r => WomFilter.Match(Filter, c => Cell(r, c)));
            var sort = Sort as global::System.Collections.IEnumerable;
            if (sort != null && !(Sort is string))
                foreach (object s in sort.Cast<object>().Reverse()) { string col = Convert.ToString(s); rows = rows.OrderBy(r => Convert.ToString(Cell(r, col))).ToList(); }
            object[] ids = rows.Select(r => (object)(int)r.Attribute("Id")).ToArray();
            RowIds = ids;
            return ids.Length > 0;
        }

        /// <summary>A cell; DBNull for an empty one.</summary>
        public object GetUserTableValue(int ConnectionId, int TableId, int RowId, string Column)
        {
            return Cell(Row(XElement.Load(TableFile(TableId)), RowId), Column) ?? DBNull.Value;
        }

        public void SetUserTableValue(int ConnectionId, int TableId, int RowId, string Column, object Value)
        {
            string f = TableFile(TableId);
            var t = XElement.Load(f);
            SetCell(Row(t, RowId), Column, Value);
            WomStore.Save(f, t);
        }

        /// <summary>Adds a row from {column, value} pairs; returns its id.</summary>
        public int AddUserTableRow(int ConnectionId, int TableId, object Values)
        {
            string f = TableFile(TableId);
            using (var m = new Mutex(false, "Zendelor.WOM.Table." + TableId))
            {
                m.WaitOne();
                try
                {
                    var t = XElement.Load(f);
                    // ids are never reused: the table keeps the last one given (LastId)
                    int id = Math.Max((int?)t.Attribute("LastId") ?? 0, t.Elements("Row").Select(e => (int)e.Attribute("Id")).DefaultIfEmpty(0).Max()) + 1;
                    t.SetAttributeValue("LastId", id);
                    var r = new XElement("Row", new XAttribute("Id", id));
                    foreach (global::System.Collections.IList p in (global::System.Collections.IEnumerable)Values) SetCell(r, Convert.ToString(p[0]), p[1]);
                    t.Add(r);
                    WomStore.Save(f, t);
                    return id;
                }
                finally { m.ReleaseMutex(); }
            }
        }

        public void DeleteUserTableRow(int ConnectionId, int TableId, int RowId)
        {
            string f = TableFile(TableId);
            var t = XElement.Load(f);
            Row(t, RowId).Remove();
            WomStore.Save(f, t);
        }

        // --- queues ---------------------------------------------------------------------------------------------------------
        /// <summary>Creates a queue (or finds the one of that name) and returns its id.</summary>
        public bool CreateQueue(int ConnectionId, EQUEUETYPE Type, int Signal, int SignalMode, string Name, string DisplayName, object Options, ref int QueueId)
        {
            QueueId = Queues.Create(Type, Name, DisplayName);
            return true;
        }

        public bool GetQueueList(int ConnectionId, ref TQUEUEINFO[] Queues_)
        {
            Queues_ = Queues.All().ToArray();
            return true;
        }

        // --- configuration blocks: WOM/GlobalCfg and WOM/CompCfg, index.xml (Cfg Id, Name, CategoryId, BlobId, Comment) and <id>.bin ----
        static XElement Index(string kind) { return WomStore.Load(Path.Combine(WomStore.Wom(kind), "index.xml"), "Cfgs"); }

        static TCOMPCFGINFO[] List(string kind, string filter)
        {
            return Index(kind).Elements("Cfg").Where(e => WomFilter.Match(filter, c => (string)e.Attribute(c))).Select(e => new TCOMPCFGINFO
            {
                lId = (int)e.Attribute("Id"), sName = (string)e.Attribute("Name"), lCategoryId = (int?)e.Attribute("CategoryId") ?? 0,
                lBlobId = (int?)e.Attribute("BlobId") ?? 0, sComment = (string)e.Attribute("Comment") ?? ""
            }).ToArray();
        }

        static byte[] Data(string kind, int id)
        {
            if (!Index(kind).Elements("Cfg").Any(e => (int)e.Attribute("Id") == id)) throw new ArgumentException("Configuration " + id + " does not exist");
            string f = Path.Combine(WomStore.Wom(kind), id + ".bin");
            return File.Exists(f) ? File.ReadAllBytes(f) : new byte[0];
        }

        /// <summary>Global configurations matching the filter (e.g. "CategoryId=5"); false when none.</summary>
        public bool GetGlobalCfgList(int ConnectionId, string Filter, ref TCOMPCFGINFO[] CfgList)
        {
            CfgList = List("GlobalCfg", Filter);
            return CfgList.Length > 0;
        }

        public void GetGlobalCfgBlockData(int ConnectionId, int CfgId, ref byte[] Data_) { Data_ = Data("GlobalCfg", CfgId); }

        public bool GetCompCfgList(int ConnectionId, ref TCOMPCFGINFO[] CfgList)
        {
            CfgList = List("CompCfg", null);
            return CfgList.Length > 0;
        }

        public void GetCompCfgBlockData(int ConnectionId, int CfgId, ref byte[] Data_) { Data_ = Data("CompCfg", CfgId); }

        /// <summary>Replaces a component configuration's data; the blob gets a new id.</summary>
        public void SetCompCfgBlockData(int ConnectionId, int CfgId, string Comment, int BlobId, ref byte[] Data_)
        {
            string dir = WomStore.Wom("CompCfg");
            var x = Index("CompCfg");
            var e = x.Elements("Cfg").FirstOrDefault(c => (int)c.Attribute("Id") == CfgId);
            if (e == null) throw new ArgumentException("Configuration " + CfgId + " does not exist");
            File.WriteAllBytes(Path.Combine(dir, CfgId + ".bin"), Data_ ?? new byte[0]);
            e.SetAttributeValue("BlobId", ((int?)e.Attribute("BlobId") ?? 0) + 1);
            e.SetAttributeValue("Comment", Comment ?? "");
            WomStore.Save(Path.Combine(dir, "index.xml"), x);
        }
    }
    [ProgId("WOM.ConfigurationRepository")]
    public class ConfigurationRepositoryClass : ConfigurationRepository { }

    /// <summary>The server's message log: WOM/Messages/&lt;id&gt;.xml.</summary>
    public class MessageRepository
    {
        public bool SendMessage(int ConnectionId, int Type, DateTime Time, string Text, string Source, int DocumentId, int QueueId, string User, int Reserved, ref int MessageId)
        {
            string dir = WomStore.Wom("Messages");
            MessageId = WomStore.NextId(dir, ".xml");
            WomStore.Save(Path.Combine(dir, MessageId + ".xml"), new XElement("Message", new XAttribute("Id", MessageId), new XAttribute("Type", Type),
                new XAttribute("Time", Time.ToString("o")), new XAttribute("Source", Source ?? ""), new XAttribute("Connection", ConnectionId),
                new XAttribute("DocumentId", DocumentId), new XAttribute("QueueId", QueueId), new XAttribute("User", User ?? ""), Text ?? ""));
            return true;
        }
    }
    [ProgId("XWOM.MessageRepository")]
    public class MessageRepositoryClass : MessageRepository { }

    /// <summary>The statistics engine: operation packs are kept as WOM/Statistics/&lt;date&gt;/&lt;n&gt;.xml.</summary>
    public class Statistics
    {
        /// <summary>The Param "StatisticsEnabled" of Server.xml; the engine is on without one.</summary>
        public bool GetStatisticsEnabled()
        {
            object v = new SystemClass().GetServerParameter("StatisticsEnabled");
            return v == null || Convert.ToBoolean(v);
        }

        public void ProcessStatOpPack(int ConnectionId, ref byte[] Buffer)
        {
            if (Buffer == null || Buffer.Length == 0) throw new ArgumentException("Empty statistics pack");
            string dir = WomStore.Wom("Statistics", DateTime.Now.ToString("yyyyMMdd"));
            int n = WomStore.NextId(dir, ".xml");
            File.WriteAllBytes(Path.Combine(dir, n + ".xml"), Buffer);
        }
    }
    [ProgId("WOM.Statistics")]
    public class StatisticsClass : Statistics { }

    /// <summary>Documents of the server (WOM/Documents/&lt;id&gt;.xml: Document Id, Level, ParentId, State, Error, Property children)
    /// and their property definitions (the runtime's Config/Config.xml, DocLevels/Level Index = level - 1, Property Name, VarType, MaxSize, View).</summary>
    public class DocumentRepository
    {
        public bool GetDocumentProperties(int ConnectionId, int Level, ref TDOCPROPERTYINFO[] Properties)
        {
            string f = Path.Combine(WomStore.Root, "Config", "Config.xml");
            var dl = File.Exists(f) ? XElement.Load(f).Element("DocLevels") : null;
            var l = dl == null ? null : dl.Elements("Level").FirstOrDefault(e => (int)e.Attribute("Index") == Level - 1);
            Properties = l == null ? new TDOCPROPERTYINFO[0] : l.Elements("Property").Select(p => new TDOCPROPERTYINFO
            {
                sName = (string)p.Attribute("Name"), lVarType = (int?)p.Attribute("VarType") ?? 8, lMaxSize = (int?)p.Attribute("MaxSize") ?? int.MaxValue,
                eViewPriority = (EDOCPROPVIEW)((int?)p.Attribute("View") ?? 0)
            }).ToArray();
            return Properties.Length > 0;
        }

        /// <summary>Ids of the documents of a level matching the filter (e.g. "ParentId=7"); false when none.</summary>
        public bool GetDocumentList(int ConnectionId, int Level, string Filter, object Sort, ref int[] DocIds)
        {
            var ids = new List<int>();
            foreach (string f in Directory.GetFiles(WomStore.Wom("Documents"), "*.xml"))
            {
                XElement x;
                try { x = XElement.Load(f); } catch (global::System.Xml.XmlException) { continue; }
                if ((int)x.Attribute("Level") != Level) continue;
                if (!WomFilter.Match(Filter, c => x.Attribute(c) != null ? (object)(string)x.Attribute(c)
                    : x.Elements("Property").Where(p => (string)p.Attribute("Name") == c).Select(WomValue.FromXml).FirstOrDefault())) continue;
                ids.Add((int)x.Attribute("Id"));
            }
            ids.Sort();
            DocIds = ids.ToArray();
            return DocIds.Length > 0;
        }
    }
    [ProgId("WOM.DocumentRepository")]
    public class DocumentRepositoryClass : DocumentRepository { }
}
