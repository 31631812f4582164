// Stand-in for the capture engine's DCore runtime interop (Zendelor.DCore.Interop): the Config of a connected controller.
// Clients, global and client parameters, document levels with their properties, queues and features live in Config/Config.xml
// below the profile's root; user-parameter tables in Config/UserTables/<table>.xml; the CID of client n in Config/CID/<n>.xml.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Zendelor.LibDGraph2.Interop;

namespace Zendelor.DCore.Interop
{
    public partial class _Config
    {
        internal _Controller owner;
        private int clientId = 1;

        public int InstanceId { get; set; }
        public int ConnectionHandle { get { return owner.ConnectionHandle; } }
        public int ClientId { get { return clientId; } }
        public string ClientName { get { return GetClientNameById(clientId); } }
        public bool ClientDbExists { get { return Directory.Exists(Path.Combine(owner.profile.Root, "Db", clientId.ToString())); } }

        private string ConfigFile { get { return Path.Combine(owner.profile.ConfigDirectory, "Config.xml"); } }
        private XElement Load() { return File.Exists(ConfigFile) ? XElement.Load(ConfigFile) : new XElement("Config"); }
        private void Save(XElement x) { Store.WriteAtomic(ConfigFile, x.ToString()); }
        private static XElement Section(XElement root, string name, string attr = null, string val = null)
        {
            var s = root.Elements(name).FirstOrDefault(e => attr == null || (string)e.Attribute(attr) == val);
            if (s == null) { s = new XElement(name); if (attr != null) s.SetAttributeValue(attr, val); root.Add(s); }
            return s;
        }

        internal void SetClient(int id)
        {
            if (id != 0 && GetClientNameById(id) == null) throw new ArgumentException("Client " + id + " does not exist");
            clientId = id;
        }

        // --- clients ----------------------------------------------------------------------------------------------
        /// <summary>object[] of {int Id, string Name}; without a client list the single client 1 "Default".</summary>
        public object GetClientList()
        {
            var cl = Load().Element("Clients");
            if (cl == null || !cl.Elements("Client").Any()) return new object[] { new object[] { 1, "Default" } };
            return cl.Elements("Client").Select(c => (object)new object[] { (int)c.Attribute("Id"), (string)c.Attribute("Name") }).ToArray();
        }
        public string GetClientNameById(int ClientId)
        {
            foreach (object[] c in (object[])GetClientList()) if ((int)c[0] == ClientId) return (string)c[1];
            return null;
        }
        public int GetClientIdByName(string ClientName)
        {
            foreach (object[] c in (object[])GetClientList()) if (string.Equals((string)c[1], ClientName, StringComparison.OrdinalIgnoreCase)) return (int)c[0];
            return -1;
        }

        // --- parameters -------------------------------------------------------------------------------------------
        private static object Get(XElement sec, string name)
        {
            var p = sec == null ? null : sec.Elements("Param").FirstOrDefault(e => (string)e.Attribute("Name") == name);
            return p == null ? null : Value.FromXml(p);
        }
        private void Set(string section, string attr, string val, string name, object value)
        {
            var x = Load();
            var sec = Section(x, section, attr, val);
            sec.Elements("Param").Where(e => (string)e.Attribute("Name") == name).Remove();
            sec.Add(Value.ToXml("Param", name, value));
            Save(x);
        }
        public object GetGlobalParameter(string ParameterName) { return Get(Load().Element("Global"), ParameterName); }
        public void SetGlobalParameter(string ParameterName, object Value) { Set("Global", null, null, ParameterName, Value); }
        public object GetClientParameter(int ClientId, string ParameterName)
        {
            return Get(Load().Elements("ClientParams").FirstOrDefault(e => (string)e.Attribute("Client") == ClientId.ToString()), ParameterName);
        }
        public void SetClientParameter(int ClientId, string ParameterName, object Value) { Set("ClientParams", "Client", ClientId.ToString(), ParameterName, Value); }

        // --- document levels and properties ------------------------------------------------------------------------
        public int DocLevelCount
        {
            get
            {
                var dl = Load().Element("DocLevels");
                return dl != null && dl.Attribute("Count") != null ? (int)dl.Attribute("Count") : owner.profile.DocLevelCount;
            }
        }
        private XElement PropertyDef(int level, string name)
        {
            var dl = Load().Element("DocLevels");
            if (dl == null) return null;
            var l = dl.Elements("Level").FirstOrDefault(e => (int)e.Attribute("Index") == level);
            return l == null ? null : l.Elements("Property").FirstOrDefault(e => string.Equals((string)e.Attribute("Name"), name, StringComparison.OrdinalIgnoreCase));
        }
        public bool DocPropertyExists(int DocLevel, string PropertyName) { return PropertyDef(DocLevel, PropertyName) != null; }
        public bool DocPropertyExists(EDocKind DocLevel, string PropertyName) { return DocPropertyExists((int)DocLevel, PropertyName); }
        public int DocPropertyMaxSize(int DocLevel, string PropertyName)
        {
            var p = PropertyDef(DocLevel, PropertyName);
            if (p == null) throw new ArgumentException("Document property " + PropertyName + " is not defined on level " + DocLevel);
            return p.Attribute("MaxSize") == null ? int.MaxValue : (int)p.Attribute("MaxSize");
        }
        public int DocPropertyMaxSize(EDocKind DocLevel, string PropertyName) { return DocPropertyMaxSize((int)DocLevel, PropertyName); }
        /// <summary>The VB variant type of a property (8 = string when not given; 8209, byte array, for the runtime's own sheet and result data).</summary>
        public dynamic DocPropertyType(int DocLevel, string PropertyName)
        {
            var p = PropertyDef(DocLevel, PropertyName);
            bool own = PropertyName == "Result" || PropertyName.StartsWith("Sheet.", StringComparison.Ordinal); // the runtime's results and page images, binary
            if (p == null && !own) throw new ArgumentException("Document property " + PropertyName + " is not defined on level " + DocLevel);
            int vt = own ? 8209 : p.Attribute("VarType") == null ? 8 : (int)p.Attribute("VarType");
            Type t = Type.GetType("Zendelor.MSVBVM60.Interop.VbVarType, Zendelor.MSVBVM60.Interop", false);
            return t == null ? (object)vt : Enum.ToObject(t, vt);
        }
        /// <summary>The level definitions as the root of a graph: LEVEL children in the order of their Index (LEVEL[n] is level n), with their
        /// attributes, and PROPERTY children with their attributes and the NAME and TYPE (VB variant type, 8 = string) nodes.</summary>
        public DNode DocLevelInfo
        {
            get
            {
                var g = new DGraphClass();
                DNode root = g.Root;
                var dl = Load().Element("DocLevels");
                if (dl != null)
                {
                    var levels = dl.Elements("Level").ToList();
                    int count = levels.Count == 0 ? 0 : levels.Max(l => (int?)l.Attribute("Index") ?? 0) + 1;
                    for (int i = 0; i < count; i++)
                    {
                        DNode ln = root.CreateChild("LEVEL");
                        var l = levels.FirstOrDefault(e => ((int?)e.Attribute("Index") ?? 0) == i);
                        if (l == null) continue;
                        foreach (var a in l.Attributes()) ln.set_Attribute(a.Name.LocalName, a.Value);
                        foreach (var p in l.Elements("Property"))
                        {
                            DNode pn = ln.CreateChild("PROPERTY");
                            foreach (var a in p.Attributes()) pn.set_Attribute(a.Name.LocalName, a.Value);
                            pn.CreateChild("NAME").Value = (string)p.Attribute("Name");
                            pn.CreateChild("TYPE").Value = p.Attribute("VarType") == null ? 8 : (int)p.Attribute("VarType");
                        }
                    }
                }
                return root;
            }
        }

        // --- queues, features, role --------------------------------------------------------------------------------
        /// <summary>object[] of {int Id, string Name, string DisplayName}: the queue folders below the queue directory.</summary>
        public object GetQueueList()
        {
            var dirs = Directory.GetDirectories(owner.profile.QueueDirectory).Select(Path.GetFileName).Where(n => !n.StartsWith("_")).OrderBy(n => n, StringComparer.Ordinal).ToList();
            return dirs.Select((n, i) => (object)new object[] { i + 1, n, n }).ToArray();
        }
        /// <summary>The profile's input queue as {int Id, string Name, string DisplayName}, null without one.</summary>
        public object GetQueueInfo()
        {
            string q = owner.profile.InputQueue;
            if (string.IsNullOrEmpty(q)) return null;
            Store.Dir(Path.Combine(owner.profile.QueueDirectory, q));
            foreach (object[] e in (object[])GetQueueList()) if ((string)e[1] == q) return e;
            return null;
        }
        public string GetComponentRoleDisplayName() { return owner.profile.Role; }
        /// <summary>Features named in Config.xml (Features/Feature Name=...); none grants a licence.</summary>
        public bool IsFeatureSupported(string FeatureName)
        {
            if (Licence.IsLicenceQuery(FeatureName)) return false;
            var f = Load().Element("Features");
            return f != null && f.Elements("Feature").Any(e => string.Equals((string)e.Attribute("Name"), FeatureName, StringComparison.OrdinalIgnoreCase));
        }
        public bool SupportsFeature(ECoreFeature RequestedFeature)
        {
            switch (RequestedFeature)
            {
                case ECoreFeature.crFeatureConnectorFS: return owner.profile.ConnectorType == "FS";
                case ECoreFeature.crFeatureConnectorWOM: return owner.profile.ConnectorType == "WOM";
                case ECoreFeature.crFeatureUserTables: case ECoreFeature.crFeatureDocPropertySize: case ECoreFeature.crFeatureDocSerializing:
                case ECoreFeature.crFeaturePrivateQueues: case ECoreFeature.crFeatureStatistics: case ECoreFeature.crFeatureDecimalField:
                    return true;
                case ECoreFeature.crFeatureLicensing22: return false;
            }
            return IsFeatureSupported(RequestedFeature.ToString());
        }

        // --- user-parameter tables ---------------------------------------------------------------------------------
        private string TableFile(string table) { return Path.Combine(Store.Dir(Path.Combine(owner.profile.ConfigDirectory, "UserTables")), Store.SafeName(table) + ".xml"); }
        private XElement LoadTable(string table)
        {
            string f = TableFile(table);
            if (!File.Exists(f)) throw new ArgumentException("User parameter table " + table + " does not exist");
            return XElement.Load(f);
        }
        private XElement Row(XElement t, int rowId)
        {
            var r = t.Elements("Row").FirstOrDefault(e => (int)e.Attribute("Id") == rowId);
            if (r == null) throw new ArgumentException("Row " + rowId + " does not exist");
            return r;
        }
        public object GetUserParameterTableList()
        {
            return Directory.GetFiles(Store.Dir(Path.Combine(owner.profile.ConfigDirectory, "UserTables")), "*.xml").Select(Path.GetFileNameWithoutExtension).ToArray();
        }
        /// <summary>object[] of {string Name, int VarType} from the table's Column elements.</summary>
        public object GetUserParameterTableLayout(string TableName)
        {
            return LoadTable(TableName).Elements("Column").Select(c => (object)new object[] { (string)c.Attribute("Name"), c.Attribute("VarType") == null ? 8 : (int)c.Attribute("VarType") }).ToArray();
        }
        /// <summary>Row ids matching the filter (entries {column, operator, value}), sorted (entries {column, "asc"/"desc"});
        /// null when no row matches. A missing (Type.Missing) filter or MaxRows reads as none given.</summary>
        public object GetUserParameterRowList(string TableName, object Filter = null, object Sort = null, object MaxRows = null)
        {
            IEnumerable<XElement> rows = LoadTable(TableName).Elements("Row").Where(r => Filters.MatchRow(r, Filter is System.Reflection.Missing ? null : Filter));
            var sort = Sort as object[];
            if (sort != null && sort.Length > 0)
            {
                IOrderedEnumerable<XElement> o = null;
                foreach (object s in sort)
                {
                    var e = (System.Collections.IList)s;
                    string col = Convert.ToString(e[0]);
                    bool desc = string.Equals(Convert.ToString(e[1]), "desc", StringComparison.OrdinalIgnoreCase);
                    Func<XElement, object> key = r => Filters.Cell(r, col);
                    var cmp = new Filters.ValueComparer();
                    o = o == null ? (desc ? rows.OrderByDescending(key, cmp) : rows.OrderBy(key, cmp)) : (desc ? o.ThenByDescending(key, cmp) : o.ThenBy(key, cmp));
                }
                rows = o;
            }
            var ids = rows.Select(r => (int)r.Attribute("Id"));
            int max = MaxRows == null || MaxRows is System.Reflection.Missing ? -1 : Convert.ToInt32(MaxRows);
            if (max > 0) ids = ids.Take(max);
            int[] found = ids.ToArray();
            return found.Length == 0 ? null : found;
        }
        public object GetUserParameter(string TableName, int RowId, string ParameterName) { return Filters.Cell(Row(LoadTable(TableName), RowId), ParameterName); }
        public object GetUserParameters(string TableName, int RowId, object Parameters)
        {
            var r = Row(LoadTable(TableName), RowId);
            return ((System.Collections.IEnumerable)Parameters).Cast<object>().Select(p => Filters.Cell(r, Convert.ToString(p))).ToArray();
        }
        public int SetUserParameter(string TableName, int RowId, string ParameterName, object Value)
        {
            var t = LoadTable(TableName);
            SetCell(Row(t, RowId), ParameterName, Value);
            Store.WriteAtomic(TableFile(TableName), t.ToString());
            return RowId;
        }
        /// <summary>Parameters: object[] of {string column, object value}.</summary>
        public void SetUserParameters(string TableName, int RowId, object Parameters)
        {
            var t = LoadTable(TableName);
            var r = Row(t, RowId);
            foreach (System.Collections.IList p in (object[])Parameters) SetCell(r, Convert.ToString(p[0]), p[1]);
            Store.WriteAtomic(TableFile(TableName), t.ToString());
        }
        public int AddUserParameterTableRow(string TableName, object Parameters)
        {
            var t = LoadTable(TableName);
            int id = Math.Max((int?)t.Attribute("LastId") ?? 0, t.Elements("Row").Select(e => (int)e.Attribute("Id")).DefaultIfEmpty(0).Max()) + 1; // never reused
            t.SetAttributeValue("LastId", id);
            var r = new XElement("Row", new XAttribute("Id", id));
            t.Add(r);
            if (Parameters != null) foreach (System.Collections.IList p in (object[])Parameters) SetCell(r, Convert.ToString(p[0]), p[1]);
            Store.WriteAtomic(TableFile(TableName), t.ToString());
            return id;
        }
        public void DeleteUserParameterTableRow(string TableName, int RowId)
        {
            var t = LoadTable(TableName);
            Row(t, RowId).Remove();
            Store.WriteAtomic(TableFile(TableName), t.ToString());
        }
        // --- configuration data blobs: Config/Data/<kind>/<name>.bin ---------------------------------------------------
        private string DataFile(string kind, string name) { return Path.Combine(Store.Dir(Path.Combine(owner.profile.ConfigDirectory, "Data", kind)), Store.SafeName(name) + ".bin"); }
        private object ReadData(string kind, string name) { string f = DataFile(kind, name); return File.Exists(f) ? File.ReadAllBytes(f) : null; }
        private void WriteData(string kind, string name, object data)
        {
            byte[] b = data as byte[] ?? System.Text.Encoding.UTF8.GetBytes(Convert.ToString(data) ?? "");
            File.WriteAllBytes(DataFile(kind, name), b);
        }
        public object GetLocalConfigData() { return ReadData("Local", owner.profile.Role + "_" + owner.profile.Name); }
        public void SetLocalConfigData(object Data, object Options = null) { WriteData("Local", owner.profile.Role + "_" + owner.profile.Name, Data); }
        /// <summary>Stores the local configuration data (Format names its kind, e.g. "DGraph"); null removes it.</summary>
        public void SetLocalConfigData(string Format, object Data) { WriteOrRemove("Local", owner.profile.Role + "_" + owner.profile.Name, Data); }
        public void SetPrivateConfigData(string Name, string Format, object Data) { WriteOrRemove("Private", Name, Data); }
        private void WriteOrRemove(string kind, string name, object data)
        {
            if (data != null) { WriteData(kind, name, data); return; }
            string f = DataFile(kind, name);
            if (File.Exists(f)) File.Delete(f);
        }
        public object GetPrivateConfigData(string Name) { return ReadData("Private", Name); }
        public void SetPrivateConfigData(string Name, object Data, object Options = null) { WriteData("Private", Name, Data); }
        /// <summary>
        /// The stored XConfig object of that name: the configuration saved with the XFS provider in Config/XConfig/&lt;name&gt; (for
        /// "Classify" the project's classification universe), loaded through the configuration library (Zendelor.Configuration.XClassify)
        /// and handed over in its ConfigRootWrapper; null when none is stored.
        /// </summary>
        public object GetXConfigObject(string Name, int Version)
        {
            string dir = Path.Combine(owner.profile.ConfigDirectory, "XConfig", Store.SafeName(Name));
            if (!Directory.Exists(dir)) return null;
            var lib = System.Reflection.Assembly.Load("Zendelor.Configuration.XClassify");
            Type manager = lib.GetType("Zendelor.Configuration.XClassify.CManager", true);
            object sm = Activator.CreateInstance(manager);
            manager.GetMethod("OpenStorage").Invoke(sm, new object[] { "XFS", new object[0] });
            manager.GetMethod("SetRepositoryRoot").Invoke(sm, new object[] { dir });
            object root = Activator.CreateInstance(lib.GetType("Zendelor.Configuration.XClassify.DDRoot", true), dir, sm);
            return Activator.CreateInstance(lib.GetType("Zendelor.Configuration.XClassify.ConfigRootWrapper", true), root);
        }
        private string Tenant(int tenant) { return "Tenant" + tenant; }
        public object GetTenantComponentConfigurationData(int TenantId, string Name) { return ReadData(Tenant(TenantId), Name); }
        public void SetTenantComponentConfigurationData(int TenantId, string Name, string Description, object Data) { WriteData(Tenant(TenantId), Name, Data); }
        public bool DeleteTenantComponentConfiguration(int TenantId, string Name)
        {
            string f = DataFile(Tenant(TenantId), Name);
            if (!File.Exists(f)) return false;
            File.Delete(f);
            return true;
        }
        /// <summary>object[] of one entry per stored configuration: { name, description, creation time, size, modification time }.</summary>
        public object GetTenantComponentConfigurationList(int TenantId)
        {
            return Directory.GetFiles(Path.GetDirectoryName(DataFile(Tenant(TenantId), "x")), "*.bin").Select(f => (object)new object[] { Path.GetFileNameWithoutExtension(f), "", File.GetCreationTime(f), (int)new FileInfo(f).Length, File.GetLastWriteTime(f) }).ToArray();
        }

        private static void SetCell(XElement r, string col, object v)
        {
            r.Elements("Cell").Where(e => (string)e.Attribute("Name") == col).Remove();
            r.Add(Value.ToXml("Cell", col, v));
        }
    }

}
