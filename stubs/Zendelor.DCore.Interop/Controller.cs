// Stand-in for the capture engine's DCore runtime interop (Zendelor.DCore.Interop): the Controller every program attaches to,
// with its jobs and queues kept as files (Queues/<queue>/<job>.xml, Queues/_private/<id>/<message>.xml) below the profile's root. With the WOM connector the private queues are the WOM stand-in's queues.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading;
using System.Xml.Linq;
using Zendelor.LibDGraph2.Interop;

namespace Zendelor.DCore.Interop
{
    public partial class _Controller
    {
        internal Profile profile;
        private object listener;
        private readonly Dictionary<string, object> extended = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        private string claimedJobFile;
        internal readonly Dictionary<string, object[]> live = new Dictionary<string, object[]>();
        private static int handles;

        public string Name { get; private set; }
        public string Profile { get { return profile == null ? null : profile.Path; } }
        public string ComponentRole { get { return profile == null ? null : profile.Role; } }
        public object Component { get; private set; }
        public string CoreVersion { get { return "3.0.27.157"; } }
        public bool IsAttached { get { return profile != null; } }
        public bool IsConnected { get { return ConnectionHandle != 0; } }
        public int ConnectionHandle { get; private set; }
        /// <summary>True when not connected, or when a file "disconnect" for this connection (or "disconnect.all") lies in the root.</summary>
        public bool DisconnectRequested
        {
            get
            {
                if (!IsConnected) return true;
                return File.Exists(Path.Combine(profile.Root, "disconnect.all")) || File.Exists(Path.Combine(profile.Root, "disconnect." + profile.Role));
            }
        }
        public Config Config { get; private set; }
        public Connector Connector { get; private set; }
        public ScriptManager ScriptManager { get; private set; }
        public Utilities Utilities { get; private set; }
        public Validator Validator { get; private set; }
        public DocHandler DocHandler { get; private set; }
        public Job CurrentJob { get; private set; }

        /// <summary>Controller properties by name; every licence query answers with no licence.</summary>
        public PropertyIndexer<string, object> ExtendedProperty { get { return new PropertyIndexer<string, object>(get_ExtendedProperty, set_ExtendedProperty); } }
        public object get_ExtendedProperty(string Name)
        {
            if (Name == "GetLcValueList") return new byte[0];   // the list of licensed parameters: empty
            if (Licence.IsLicenceQuery(Name)) return null;
            switch (Name)
            {
                case "ConnectionHandle": return ConnectionHandle;
                case "InterfaceVersion": return (short)11;   // the runtime's scripting interface version
                case "CurrentDbPath": return profile == null ? null : Store.Dir(Path.Combine(profile.Root, "Db"));
                case "ConnectorType": return profile == null ? null : profile.ConnectorType;
                case "ConnectorVersion": return profile == null ? null : profile.ConnectorVersion;
                case "AE::Context": if (!extended.ContainsKey(Name)) extended[Name] = ContextEngine(); break;
            }
            object v; return extended.TryGetValue(Name, out v) ? v : null;
        }
        public void set_ExtendedProperty(string Name, object Value) { if (!Licence.IsLicenceQuery(Name)) extended[Name] = Value; }

        /// <summary>The context engine (050, DContextEngine.Context) the engine hands to the add-ins, connected to this controller up
        /// to its licence check; null where 050 is not beside the program.</summary>
        private object ContextEngine()
        {
            object ctx;
            try { ctx = Microsoft.VisualBasic.Interaction.CreateObject("DContextEngine.Context"); }
            catch (Exception) { return null; }
            try { ctx.GetType().GetMethod("Connect").Invoke(ctx, new object[] { this }); }
            catch (System.Reflection.TargetInvocationException) { }   // refused at its licence check: its licensed members refuse
            return ctx;
        }

        /// <summary>Reads the registry profile; Component is the attaching program's component object, Listener its event sink.</summary>
        public void Attach(string Profile, object Component = null, object Listener = null)
        {
            profile = Interop.Profile.Read(Profile);
            this.Component = Component;
            listener = Listener;
            Name = profile.Name;
            Config = new ConfigClass { owner = this };
            Connector = new Connector { owner = this };
            ScriptManager = new ScriptManager { owner = this };
            Utilities = new UtilitiesClass { owner = this };
            Validator = new ValidatorClass { owner = this };
            DocHandler = new DocHandlerClass { owner = this };
        }

        public void Detach(string Reason = "")
        {
            if (IsConnected) Disconnect(Reason);
            profile = null;
        }

        public void Connect(int MapId = -1)
        {
            if (profile == null) throw new InvalidOperationException("Not attached");
            using (var k = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(@"Software\Zendelor\Jalnevo\DCore"))
                if (k != null && Convert.ToInt32(k.GetValue("LicenseMode", 0)) == 7) // licensing by the licence file LicenseFile: refused, as every licence
                    throw new InvalidOperationException("Invalid licence: the licence file " + k.GetValue("LicenseFile", "") + " grants no licence on this runtime");
            ConnectionHandle = Process_Id() * 1000 + Interlocked.Increment(ref handles);
            Config.InstanceId = MapId >= 0 ? MapId : 1;
            var ev = listener as _ICoreEvents2;
            if (ev != null) ev.OnConnect();
        }

        public void Disconnect(string Reason = "")
        {
            if (CurrentJob != null) CancelJob();
            ConnectionHandle = 0;
            var ev = listener as _ICoreEvents2;
            if (ev != null) ev.OnDisconnect();
        }

        private static int Process_Id() { return System.Diagnostics.Process.GetCurrentProcess().Id % 100000; }
        private void CheckConnected() { if (!IsConnected) throw new InvalidOperationException("Invalid connection: not connected"); }

        public bool SwitchClient(int ClientId, object CIDVersion = null, int Options = 0) { Config.SetClient(ClientId); return true; }

        // --- documents -------------------------------------------------------------------------------------------
        /// <summary>A new top-level document (a batch), not yet stored.</summary>
        public SuperDoc CreateSuperDoc()
        {
            CheckConnected();
            var d = new SuperDocClass { owner = this, Id = DocStore.NewTopId(this), Level = Config.DocLevelCount - 1 };
            d.Name = d.Id;
            return d;
        }

        public SuperDoc GetSuperDoc(int DocLevel, string DocId, bool LockIt = false)
        {
            CheckConnected();
            return DocStore.Load(this, DocLevel, DocId, LockIt);
        }

        public bool RemoveSuperDoc(int DocLevel, string DocId)
        {
            CheckConnected();
            var d = DocStore.Load(this, DocLevel, DocId, false);
            if (d == null) return false;
            if (d.Parent == null) return DocStore.Remove(this, d.Id);
            var top = d.Top;
            d.Parent.children.Remove(d);
            DocStore.Save(this, top);
            return true;
        }

        /// <summary>Ids of the stored documents of one level whose user properties match the filter (name, value pairs).</summary>
        public object GetSuperDocList(int DocLevel, object Filter = null, object Sort = null, int MaxCount = -1)
        {
            CheckConnected();
            var ids = new List<string>();
            foreach (var top in DocStore.All(this)) Collect(top, DocLevel, Filter, ids);
            return (MaxCount > 0 ? ids.Take(MaxCount) : ids).ToArray();
        }

        private static void Collect(_SuperDoc d, int level, object filter, List<string> ids)
        {
            if (d.Level == level && Filters.Match(d, filter)) ids.Add(d.Id);
            foreach (var c in d.children) Collect(c, level, filter, ids);
        }

        /// <summary>The document tree as a DGraph: SuperDoc nodes with their attributes and user properties.</summary>
        public DGraph SerializeDocument(SuperDoc CoreDoc, bool Recursive = true, object Properties = null)
        {
            var g = new DGraphClass();
            SerializeInto(g.Root.CreateChild("SuperDoc"), CoreDoc, Recursive);
            return g;
        }

        private static void SerializeInto(DNode n, _SuperDoc d, bool recursive)
        {
            n.set_Attribute("Id", d.Id); n.set_Attribute("Name", d.Name ?? ""); n.set_Attribute("Level", d.Level.ToString());
            n.set_Attribute("Kind", ((int)d.Kind).ToString()); n.set_Attribute("State", ((int)d.State).ToString());
            n.set_Attribute("ErrorState", ((int)d.ErrorState).ToString());
            foreach (var p in d.props)
            {
                var pn = n.CreateChild("Property");
                pn.set_Attribute("Name", p.Key);
                pn.SetValueString(Convert.ToString(p.Value, System.Globalization.CultureInfo.InvariantCulture));
            }
            var doc = d.classData as _Document;   // a document's recognition result goes along
            if (doc != null && doc.Result != null) n.CreateChild("Result").SetValueString(Value.Rid(doc.Result));
            if (recursive) foreach (var c in d.children) SerializeInto(n.CreateChild("SuperDoc"), c, true);
        }

        public SuperDoc DeserializeDocument(DGraph DataGraph)
        {
            CheckConnected();
            DNode n = DataGraph.Root.GetDescendant("SuperDoc");
            if (n == null) return null;
            return Deserialize(n, null);
        }

        private SuperDoc Deserialize(DNode n, SuperDoc parent)
        {
            var d = new SuperDocClass
            {
                owner = this, Parent = parent, Id = n.get_Attribute("Id"), Name = n.get_Attribute("Name"), Level = int.Parse(n.get_Attribute("Level")),
                Kind = (EDocKind)int.Parse(n.get_Attribute("Kind")), State = (EDocState)int.Parse(n.get_Attribute("State")),
                ErrorState = (EErrorState)int.Parse(n.get_Attribute("ErrorState"))
            };
            foreach (DNode p in n.GetChildrenOfType("Property")) d.props[p.get_Attribute("Name")] = p.GetValueString();
            foreach (DNode r in n.GetChildrenOfType("Result")) d.classData = new DocumentClass { SuperDoc = d, Result = Value.Rid(r.GetValueString()) };
            foreach (DNode c in n.GetChildrenOfType("SuperDoc")) d.children.Add(Deserialize(c, d));
            return d;
        }

        public void ProcessBatchScanInfo(SuperDoc Batch, string XmlBatchScanInfo)
        {
            Batch.set_UserProperty("BatchScanInfo", XmlBatchScanInfo);
        }

        // --- jobs --------------------------------------------------------------------------------------------------
        /// <summary>Stores the document tree and puts a job for it into the named queue.</summary>
        public bool SendJob(string QueueName, SuperDoc Document, int Command)
        {
            CheckConnected();
            var top = Document.Top;
            DocStore.Save(this, top);
            if (CurrentJob != null && CurrentJob.DocId == top.Id) FinishCurrentJob(false);
            Jobs.Put(profile, QueueName, top.Id, Command, top.Priority, Config.ClientId);
            DocStore.Unlock(this, top);
            return true;
        }

        /// <summary>Takes the oldest job of the profile's input queue; false when there is none.</summary>
        public bool GetJob() { return GetJobEx(null); }

        public bool GetJobEx(object JobId)
        {
            CheckConnected();
            if (CurrentJob != null) throw new InvalidOperationException("A job is already loaded");
            string id = JobId == null || Convert.ToString(JobId) == "-1" ? null : Convert.ToString(JobId);
            foreach (string f in Jobs.List(profile, profile.InputQueue))
            {
                if (id != null && Path.GetFileNameWithoutExtension(f) != id) continue;
                string claimed = f + ".lock" + ConnectionHandle;
                try { File.Move(f, claimed); } catch (IOException) { continue; } catch (UnauthorizedAccessException) { continue; }
                var job = Jobs.Read(claimed);
                var doc = DocStore.Load(this, -1, job.DocId, true);
                if (doc == null) { LogMessage(ELogMsgSource.crMsgSrcController, ELogMsgCategory.crMsgError, "Controller", "GetJobEx", "Job " + job.Id + " dropped: its document " + job.DocId + " does not exist"); File.Delete(claimed); continue; }
                job.SuperDoc = doc;
                CurrentJob = job;
                claimedJobFile = claimed;
                return true;
            }
            return false;
        }

        public bool GetJobByFilter(object Filter, object Sort = null)
        {
            CheckConnected();
            foreach (string f in Jobs.List(profile, profile.InputQueue))
            {
                var job = Jobs.Read(f);
                var doc = DocStore.Load(this, -1, job.DocId, false);
                if (doc != null && Filters.Match(doc, Filter)) return GetJobEx(job.Id);
            }
            return false;
        }

        /// <summary>Stores the current job's document and ends the job.</summary>
        public bool CommitJob()
        {
            if (CurrentJob == null) throw new InvalidOperationException("No job loaded");
            DocStore.Save(this, CurrentJob.SuperDoc.Top);
            FinishCurrentJob(false);
            return true;
        }

        /// <summary>Puts the current job back into its queue unchanged.</summary>
        public bool CancelJob()
        {
            if (CurrentJob == null) return false;
            FinishCurrentJob(true);
            return true;
        }

        private void FinishCurrentJob(bool putBack)
        {
            if (claimedJobFile != null && File.Exists(claimedJobFile))
            {
                if (putBack) File.Move(claimedJobFile, claimedJobFile.Substring(0, claimedJobFile.LastIndexOf(".lock", StringComparison.Ordinal)));
                else File.Delete(claimedJobFile);
            }
            if (CurrentJob.SuperDoc != null) DocStore.Unlock(this, CurrentJob.SuperDoc.Top);
            CurrentJob = null;
            claimedJobFile = null;
        }

        public int GetJobCount(object Filter = null) { return GetJobCountByFilter(Filter); }
        public int GetJobCountByFilter(object Filter)
        {
            CheckConnected();
            return Jobs.List(profile, profile.InputQueue).Count(f => Filter == null || Filters.Match(DocStore.Load(this, -1, Jobs.Read(f).DocId, false), Filter));
        }

        public DGraph GetJobList(object Filter) { return GetJobListByFilter(Filter, null, 0); }

        /// <summary>The waiting jobs of the input queue as a DGraph: Job nodes with the attribute Id and the children Id, DocId, Name, Priority, Command and user properties.</summary>
        public DGraph GetJobListByFilter(object Filter, object Sort, int MaxCount)
        {
            CheckConnected();
            var g = new DGraphClass();
            int n = 0;
            foreach (string f in Jobs.List(profile, profile.InputQueue))
            {
                var job = Jobs.Read(f);
                var doc = DocStore.Load(this, -1, job.DocId, false);
                if (doc == null || !Filters.Match(doc, Filter)) continue;
                DNode jn = g.Root.CreateChild("Job");
                jn.set_Attribute("Id", job.Id);
                jn.CreateChild("Id").SetValueString(job.Id);
                jn.CreateChild("DocId").SetValueString(doc.Id);
                jn.CreateChild("Name").SetValueString(doc.Name ?? "");
                jn.CreateChild("Priority").SetValueInt(job.Priority);
                jn.CreateChild("Command").SetValueInt(job.Command);
                foreach (var p in doc.props) if (!(p.Value is byte[])) jn.CreateChild(p.Key).SetValueString(Convert.ToString(p.Value));
                if (MaxCount > 0 && ++n >= MaxCount) break;
            }
            return g;
        }

        // --- private and named queues ----------------------------------------------------------------------------
        /// <summary>Creates (or opens) a queue for messages; its id is shared by every program on the same root.</summary>
        public int CreatePrivateQueue(string QueueName)
        {
            CheckConnected();
            if (OverWom) { int q = -1; new Zendelor.WOM.Interop.ConfigurationRepositoryClass().CreateQueue(ConnectionHandle, Zendelor.WOM.Interop.EQUEUETYPE.EQ_TYPE_PRIVATE, -1, 0, QueueName, QueueName, null, ref q); return q; }
            string dir = profile.PrivateQueueDirectory;
            foreach (string d in Directory.GetDirectories(dir))
            {
                string nf = Path.Combine(d, "name");
                if (File.Exists(nf) && File.ReadAllText(nf) == QueueName) return int.Parse(Path.GetFileName(d));
            }
            for (int id = 1; ; id++)
            {
                string d = Path.Combine(dir, id.ToString());
                try { Directory.CreateDirectory(d); }
                catch (IOException) { continue; }
                string nf = Path.Combine(d, "name");
                if (File.Exists(nf)) continue;
                try { using (var fs = new FileStream(nf, FileMode.CreateNew)) { var b = System.Text.Encoding.UTF8.GetBytes(QueueName); fs.Write(b, 0, b.Length); } }
                catch (IOException) { continue; }
                return id;
            }
        }

        public int GetPrivateQueueId(string QueueName)
        {
            if (OverWom) return WomQueues().Where(q => q.sName == QueueName).Select(q => q.lId).DefaultIfEmpty(-1).First();
            foreach (string d in Directory.GetDirectories(profile.PrivateQueueDirectory))
            {
                string nf = Path.Combine(d, "name");
                if (File.Exists(nf) && File.ReadAllText(nf) == QueueName) return int.Parse(Path.GetFileName(d));
            }
            return -1;
        }

        public string SendQueueMessage(int TargetQueueId, int SendQueueId, string CorrelationId, int Priority, object Data)
        {
            CheckConnected();
            if (OverWom)
            {
                var m = new Zendelor.WOM.Interop.TCONTROLMESSAGE { vBody = Data, sTargetQueue = WomQueueInternalId(TargetQueueId), sResponseQueue = WomQueueInternalId(SendQueueId) };
                new Zendelor.WOM.Interop.SystemClass().SendControlMessage(ConnectionHandle, ref m);
                return Store.NewId();
            }
            string d = Path.Combine(profile.PrivateQueueDirectory, TargetQueueId.ToString());
            if (!Directory.Exists(d)) throw new ArgumentException("Queue " + TargetQueueId + " does not exist");
            var x = new XElement("Message", new XAttribute("Sender", SendQueueId), new XAttribute("CorrelationId", CorrelationId ?? ""),
                new XAttribute("Priority", Priority), new XAttribute("Sent", DateTime.Now.ToString("o")), Value.ToXml("Data", "Data", Data));
            string id = Store.NewId();
            Store.WriteAtomic(Path.Combine(d, id + ".msg"), x.ToString());
            return id;
        }

        /// <summary>Takes the oldest message of a queue, waiting up to TimeOut milliseconds; false when there is none.</summary>
        public bool ReceiveQueueMessage(int QueueId, int TimeOut, ref int SendQueueId, ref string CorrelationId, ref string Note, ref DateTime Sent, ref object Data)
        {
            CheckConnected();
            string d = OverWom ? null : Path.Combine(profile.PrivateQueueDirectory, QueueId.ToString());
            if (d != null && !Directory.Exists(d)) throw new ArgumentException("Queue " + QueueId + " does not exist");
            DateTime until = DateTime.Now.AddMilliseconds(Math.Max(0, TimeOut));
            do
            {
                var m = new Zendelor.WOM.Interop.TCONTROLMESSAGE();
                if (d == null && new Zendelor.WOM.Interop.SystemClass().ReceiveControlMessage(ConnectionHandle, QueueId, 0, ref m))
                {
                    SendQueueId = WomQueues().Where(q => q.sInternalId == m.sResponseQueue).Select(q => q.lId).DefaultIfEmpty(-1).First();
                    CorrelationId = ""; Note = ""; Sent = m.dtSent; Data = m.vBody;
                    return true;
                }
                if (d == null) { if (DateTime.Now < until) Thread.Sleep(50); continue; }
                foreach (string f in Directory.GetFiles(d, "*.msg").OrderBy(x => x, StringComparer.Ordinal))
                {
                    string claimed = f + ".taken" + ConnectionHandle;
                    try { File.Move(f, claimed); } catch (IOException) { continue; }
                    var x = XElement.Load(claimed);
                    File.Delete(claimed);
                    SendQueueId = (int)x.Attribute("Sender");
                    CorrelationId = (string)x.Attribute("CorrelationId");
                    Note = "";
                    Sent = DateTime.Parse((string)x.Attribute("Sent"), null, System.Globalization.DateTimeStyles.RoundtripKind);
                    Data = Value.FromXml(x.Element("Data"));
                    return true;
                }
                if (DateTime.Now < until) Thread.Sleep(50);
            } while (DateTime.Now < until);
            return false;
        }

        /// <summary>With the WOM connector the private queues are the workflow server's queues, shared with its other clients.</summary>
        private bool OverWom { get { return profile.ConnectorType == "WOM"; } }
        private static Zendelor.WOM.Interop.TQUEUEINFO[] WomQueues() { Zendelor.WOM.Interop.TQUEUEINFO[] q = null; new Zendelor.WOM.Interop.ConfigurationRepositoryClass().GetQueueList(0, ref q); return q; }
        private static string WomQueueInternalId(int Id)
        {
            foreach (var q in WomQueues()) if (q.lId == Id) return q.sInternalId;
            throw new ArgumentException("Queue " + Id + " does not exist");
        }

        // --- log and statistics ------------------------------------------------------------------------------------
        /// <summary>Appends a line to Log/&lt;profile&gt;.log below the root (and to the trace).</summary>
        public void LogMessage(ELogMsgSource Source, ELogMsgCategory Category, string Module, string Function, string Message, object Extra = null)
        {
            // The source by its own name (the enum's other spellings share its values); a component's lines name the program's role.
            string src = Source == ELogMsgSource.crMsgSrcComponent && profile != null ? profile.Role
                : typeof(ELogMsgSource).GetFields().Where(f => f.IsLiteral && f.Name.StartsWith("crMsgSrc", StringComparison.Ordinal) && (int)f.GetValue(null) == (int)Source).Select(f => f.Name).DefaultIfEmpty(((int)Source).ToString()).First();
            string line = string.Format("{0:yyyy-MM-dd HH:mm:ss.fff}\t{1}\t{2}\t{3}\t{4}\t{5}", DateTime.Now, src, Category, Module, Function, Message);
            System.Diagnostics.Trace.WriteLine(line);
            if (profile == null) return;
            string file = Path.Combine(profile.LogDirectory, Store.SafeName(profile.Role + "_" + profile.Name) + ".log");
            for (int i = 0; i < 5; i++)
            {
                try { File.AppendAllText(file, line + Environment.NewLine); return; }
                catch (IOException) { Thread.Sleep(20); }
            }
        }

        public void AddCounterValue(string CounterName, int Increment) { Statistic("Counter", CounterName, Increment.ToString()); }

        public void ReportCustomStatisticEntry(EStatisticEntity Entity, string EntityId, int IntValue1, int IntValue2, int IntValue3, int IntValue4,
            string StringValue1, string StringValue2, string StringValue3, string StringValue4 = null, object SuperDoc = null)
        {
            Statistic("Custom" + Entity, EntityId, string.Join(";", IntValue1, IntValue2, IntValue3, IntValue4, StringValue1, StringValue2, StringValue3, StringValue4));
        }

        internal void Statistic(string kind, string id, string data)
        {
            if (profile == null) return;
            string file = Path.Combine(Store.Dir(Path.Combine(profile.Root, "Statistics")), DateTime.Now.ToString("yyyyMMdd") + ".txt");
            try { File.AppendAllText(file, string.Join("\t", DateTime.Now.ToString("o"), profile.Role, kind, id, data) + Environment.NewLine); }
            catch (IOException) { }
        }

        /// <summary>Percent of the data space used: the store is a folder, so its space is the drive that holds the root.</summary>
        public int GetDataSpaceUsage()
        {
            var drive = new DriveInfo(Path.GetPathRoot(Path.GetFullPath(profile.Root)));
            return drive.TotalSize == 0 ? 0 : (int)((drive.TotalSize - drive.AvailableFreeSpace) * 100 / drive.TotalSize);
        }
    }

    public partial class _Job
    {
        public string Id { get; internal set; }
        public string DocId { get; internal set; }
        public string Queue { get; internal set; }
        public int Command { get; set; }
        public int Result { get; set; }
        public int Priority { get; set; }
        public SuperDoc SuperDoc { get; internal set; }
    }

    internal static class Jobs
    {
        public static void Put(Profile p, string queue, string docId, int command, int priority, int client)
        {
            string dir = Store.Dir(Path.Combine(p.QueueDirectory, Store.SafeName(queue)));
            string id = Store.NewId();
            var x = new XElement("Job", new XAttribute("Id", id), new XAttribute("DocId", docId), new XAttribute("Command", command),
                new XAttribute("Result", command), new XAttribute("Priority", priority), new XAttribute("ClientId", client), new XAttribute("Queue", queue));
            string tmp = Path.Combine(dir, id + ".tmp");
            File.WriteAllText(tmp, x.ToString());
            File.Move(tmp, Path.Combine(dir, id + ".xml"));
        }

        /// <summary>Job files of a queue, highest priority first, then oldest first.</summary>
        public static List<string> List(Profile p, string queue)
        {
            if (string.IsNullOrEmpty(queue)) throw new InvalidOperationException("The profile names no input queue (ConnectorProfile\\Queue)");
            string dir = Store.Dir(Path.Combine(p.QueueDirectory, Store.SafeName(queue)));
            return Directory.GetFiles(dir, "*.xml").Select(f => new { f, j = TryRead(f) }).Where(a => a.j != null)
                .OrderByDescending(a => a.j.Priority).ThenBy(a => Path.GetFileName(a.f), StringComparer.Ordinal).Select(a => a.f).ToList();
        }

        static Job TryRead(string f) { try { return Read(f); } catch (IOException) { return null; } catch (System.Xml.XmlException) { return null; } }

        public static Job Read(string f)
        {
            var x = XElement.Load(f);
            return new JobClass
            {
                Id = (string)x.Attribute("Id"), DocId = (string)x.Attribute("DocId"), Queue = (string)x.Attribute("Queue"),
                Command = (int)x.Attribute("Command"), Result = (int)x.Attribute("Result"), Priority = (int)x.Attribute("Priority")
            };
        }
    }

    /// <summary>Filters: object[] of {operand, operator ("=", "<>", ">", "<", ">=", "<="), value}, or a dictionary of name/value pairs.</summary>
    internal static class Filters
    {
        public static bool Match(_SuperDoc d, object filter)
        {
            if (d == null) return false;
            return Test(filter, name => name == "Id" ? d.Id : name == "Name" ? d.Name : name == "State" ? (object)(int)d.State : name == "Priority" ? (object)d.Priority : d.get_UserProperty(name));
        }

        public static bool MatchRow(XElement row, object filter) { return Test(filter, name => name == "Id" ? (object)(int)row.Attribute("Id") : Cell(row, name)); }

        public static object Cell(XElement row, string name)
        {
            var c = row.Elements("Cell").FirstOrDefault(e => string.Equals((string)e.Attribute("Name"), name, StringComparison.OrdinalIgnoreCase));
            if (c == null && string.Equals(name, "Id", StringComparison.OrdinalIgnoreCase)) return (int?)row.Attribute("Id");   // the row id reads as column Id
            return c == null ? null : Value.FromXml(c);
        }

        static bool Test(object filter, Func<string, object> get)
        {
            if (filter == null) return true;
            var dict = filter as System.Collections.IDictionary;
            if (dict != null)
            {
                foreach (System.Collections.DictionaryEntry e in dict) if (Compare(get(Convert.ToString(e.Key)), e.Value) != 0) return false;
                return true;
            }
            foreach (object entry in (System.Collections.IEnumerable)filter)
            {
                var e = (System.Collections.IList)entry;
                int c = Compare(get(Convert.ToString(e[0])), e[2]);
                bool ok;
                switch (Convert.ToString(e[1]))
                {
                    case "=": ok = c == 0; break;
                    case "<>": ok = c != 0; break;
                    case ">": ok = c > 0; break;
                    case "<": ok = c < 0; break;
                    case ">=": ok = c >= 0; break;
                    case "<=": ok = c <= 0; break;
                    default: throw new ArgumentException("Unknown filter operator " + e[1]);
                }
                if (!ok) return false;
            }
            return true;
        }

        public static int Compare(object a, object b)
        {
            if (a == null || b == null) return a == null ? (b == null ? 0 : -1) : 1;
            double x, y;
            var inv = System.Globalization.CultureInfo.InvariantCulture;
            if (double.TryParse(Convert.ToString(a, inv), System.Globalization.NumberStyles.Float, inv, out x) &&
                double.TryParse(Convert.ToString(b, inv), System.Globalization.NumberStyles.Float, inv, out y)) return x.CompareTo(y);
            if (a is DateTime && b is DateTime) return ((DateTime)a).CompareTo((DateTime)b);
            return string.Compare(Convert.ToString(a, inv), Convert.ToString(b, inv), StringComparison.OrdinalIgnoreCase);
        }

        public sealed class ValueComparer : IComparer<object> { public int Compare(object a, object b) { return Filters.Compare(a, b); } }
    }

    /// <summary>Licence names: no licence is granted here.</summary>
    internal static class Licence
    {
        public static bool IsLicenceQuery(string name)
        {
            return name != null && (name.IndexOf("Lc", StringComparison.Ordinal) >= 0 || name.IndexOf("Licen", StringComparison.OrdinalIgnoreCase) >= 0);
        }
    }

    /// <summary>The connector of the attached profile: type, version and connection handle.</summary>
    public partial class Connector
    {
        internal _Controller owner;
        public int ConnectionHandle { get { return owner.ConnectionHandle; } }
        /// <summary>EConnectorFeatures flags of the file connector.</summary>
        public int ConnectorFeatures { get { return (int)(EConnectorFeatures.crcfMultiClient | EConnectorFeatures.crcfCounters | EConnectorFeatures.crcfSdSerialization | EConnectorFeatures.crcfProfileParams | EConnectorFeatures.crcfStatistics | EConnectorFeatures.eSupportQueueApi); } }
        public object this[string Name] { get { return get_ExtendedProperty(Name); } set { set_ExtendedProperty(Name, value); } }
        public PropertyIndexer<string, object> ExtendedProperty { get { return new PropertyIndexer<string, object>(get_ExtendedProperty, set_ExtendedProperty); } }
        public object get_ExtendedProperty(string Name) { return owner.get_ExtendedProperty(Name); }
        public void set_ExtendedProperty(string Name, object Value) { owner.set_ExtendedProperty(Name, Value); }

        /// <summary>Removes a document tree from the store.</summary>
        public void DeleteDocument(SuperDoc Document)
        {
            var top = Document.Top;
            DocStore.Remove(owner, top.Id);
        }
    }

    /// <summary>The script manager: keeps its settings by name.</summary>
    public partial class ScriptManager
    {
        private readonly Dictionary<string, object> values = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        public PropertyIndexer<string, object> ExtendedProperty { get { return new PropertyIndexer<string, object>(get_ExtendedProperty, set_ExtendedProperty); } }
        public object get_ExtendedProperty(string Name) { object v; return values.TryGetValue(Name, out v) ? v : null; }
        public void set_ExtendedProperty(string Name, object Value) { values[Name] = Value; if (Name == "Comp::ReloadImportVstaAddins") ReloadImportAddIns(); }
        private readonly Dictionary<string, Func<object[], object>> handlers = new Dictionary<string, Func<object[], object>>(StringComparer.OrdinalIgnoreCase);
        /// <summary>Registers a component-event handler (the scripts' part in the engine).</summary>
        public void SetCompEventHandler(string EventName, Func<object[], object> Handler) { handlers[EventName] = Handler; }
        public bool CompEventHandlerExists(string EventName) { return handlers.ContainsKey(EventName) || AddInEventExists(EventName); }
        public bool FireCompEvent(string EventName, ref object Result, ref object[] Parameters)
        {
            object p = Parameters;
            bool fired = FireCompEvent(EventName, ref Result, ref p);
            Parameters = p as object[] ?? Parameters;
            return fired;
        }
        public bool FireCompEvent(string EventName, ref object Result, ref object Parameters)
        {
            Func<object[], object> h;
            if (!handlers.TryGetValue(EventName, out h)) return FireAddInEvent(EventName, ref Result, ref Parameters);
            Result = h(Parameters as object[] ?? new[] { Parameters });
            return true;
        }
    }
}
