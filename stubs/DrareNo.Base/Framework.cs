// Stands in for the connector framework (DrareNo.Base): a connector's configuration of connections, rule sets
// and rules read from its XML, the target wrapper a connection drives, and the two COM faces of a connector.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace DrareNo.Base
{
    /// <summary>
    /// A connector's configuration: <c>&lt;config target="DrareNo.X.dll"&gt;&lt;connection attr=".."&gt;&lt;ruleset type=".."&gt;&lt;rule attr=".."/&gt;</c>,
    /// the connection's and rules' attributes being the names the connector declares.
    /// </summary>
    public abstract class ConfigBase
    {
        public enum OverWrite { Error = 0, Rename = 1, Erase = 2, Existing = 3 }

        public string Name { get; }
        public string Label { get; }
        public List<string> ConnectionAttributes { get; }
        public List<string> RuleAttributes { get; }
        public List<ConnectionBase> Connections { get; } = new List<ConnectionBase>();
        public string TraceFile { get; set; }
        public ICException LastError { get; set; }

        protected ConfigBase(string name, string label, List<string> connectionAttributes, List<string> ruleAttributes)
        {
            Name = name;
            Label = label;
            ConnectionAttributes = connectionAttributes;
            RuleAttributes = ruleAttributes;
        }

        protected abstract ConnectionBase CreateConnection(ConfigBase config);

        /// <summary>A software key bound to this machine's hardware key; the connector computes which keys are valid.</summary>
        public virtual bool CheckSoftwareKey(string key)
        {
            return false;
        }

        /// <summary>This machine's hardware key: a hash of its name.</summary>
        public int GetHardwareKey()
        {
            uint h = 2166136261;
            foreach (char c in Environment.MachineName.ToUpperInvariant()) h = (h ^ c) * 16777619;
            return (int)(h & 0x7fffffff);
        }

        public static uint Lrotl(uint value, int shift) { return (value << shift) | (value >> (32 - shift)); }
        public static uint Lrotr(uint value, int shift) { return (value >> shift) | (value << (32 - shift)); }

        /// <summary>Reads the configuration from its XML text or file.</summary>
        public void Load(string config)
        {
            XElement root = File.Exists(config) ? XElement.Load(config) : XElement.Parse(config);
            Connections.Clear();
            foreach (XElement c in root.Elements("connection"))
            {
                ConnectionBase connection = CreateConnection(this);
                foreach (string a in ConnectionAttributes)
                {
                    XAttribute x = c.Attributes().FirstOrDefault(y => string.Equals(y.Name.LocalName, a, StringComparison.OrdinalIgnoreCase));
                    if (x != null) connection.SetAttribute(a, x.Value);
                }
                foreach (XElement s in c.Elements("ruleset"))
                {
                    RuleSetBase ruleSet = connection.CreateRuleSet();
                    ruleSet.Type = (string)s.Attribute("type") ?? "";
                    foreach (XElement r in s.Elements("rule"))
                    {
                        RuleBase rule = ruleSet.CreateRule();
                        foreach (string a in RuleAttributes)
                            if (r.Attribute(a) != null) rule.SetAttribute(a, (string)r.Attribute(a));
                        ruleSet.Rules.Add(rule);
                    }
                    connection.RuleSets.Add(ruleSet);
                }
                Connections.Add(connection);
            }
        }

        public void Warn(ErrorCode code, string title, string message, Exception inner)
        {
            LastError = new ICException(code, title, message, inner);
            Logger.TraceVerbose("Warning: " + message);
        }

        /// <summary>Records an exported object's address in the trace file: "docIndex;pageIndex;uri" a line.</summary>
        public void SaveTrace(int document, int page, string uri)
        {
            if (!string.IsNullOrEmpty(TraceFile)) File.AppendAllText(TraceFile, document + ";" + page + ";" + uri + Environment.NewLine);
        }
    }

    public abstract class ConnectionBase
    {
        public ConfigBase Config { get; }
        public Wrapper Target { get; protected set; }
        public List<RuleSetBase> RuleSets { get; } = new List<RuleSetBase>();

        protected ConnectionBase(ConfigBase config) { Config = config; }

        protected ConnectionBase(ConnectionBase connection)
        {
            Config = connection.Config;
            foreach (RuleSetBase r in connection.RuleSets) RuleSets.Add(CopyRuleSet(r));
        }

        public abstract RuleSetBase CreateRuleSet();
        protected abstract RuleSetBase CopyRuleSet(RuleSetBase ruleSet);
        protected abstract string GetAttribute(string label);
        public abstract void SetAttribute(string label, string value);

        /// <summary>The connection's attributes as the configuration stores them.</summary>
        public string this[string label] { get { return GetAttribute(label); } }
    }

    public abstract class RuleSetBase
    {
        public ConfigBase Config { get; }
        /// <summary>The type of the objects the rule set exports (empty: every type).</summary>
        public string Type { get; set; } = "";
        /// <summary>The connector's own rules, which the connector reads through its own members.</summary>
        public List<dynamic> Rules { get; } = new List<dynamic>();

        protected RuleSetBase(ConfigBase config) { Config = config; }

        protected RuleSetBase(RuleSetBase ruleSet)
        {
            Config = ruleSet.Config;
            Type = ruleSet.Type;
            foreach (RuleBase r in ruleSet.Rules) Rules.Add(CopyRule(r));
        }

        public abstract RuleBase CreateRule();
        protected abstract RuleBase CopyRule(RuleBase rule);
    }

    public abstract class RuleBase
    {
        public ConfigBase Config { get; }

        protected RuleBase(ConfigBase config) { Config = config; }
        protected RuleBase(RuleBase rule) { Config = rule.Config; }

        protected abstract string GetAttribute(string label);
        public abstract void SetAttribute(string label, string value);

        public string this[string label] { get { return GetAttribute(label); } }
    }

    /// <summary>The target system behind a connection: its parameters, connection state, folders and object types, and the export of objects.</summary>
    public abstract class Wrapper
    {
        public ConfigBase Config { get; }
        public bool Connected { get; set; }
        public bool Logged { get; set; }
        public string ObjectType { get; set; } = "";
        public Dictionary<string, string> Fields { get; } = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);

        protected Wrapper(ConfigBase config) { Config = config; }

        /// <summary>Takes the framework's own parameters (the object type); false for the connector's.</summary>
        public virtual bool SetParameter(string label, string value)
        {
            if (!string.Equals(label, "objectType", StringComparison.OrdinalIgnoreCase)) return false;
            ObjectType = value ?? "";
            return true;
        }

        public virtual string GetParameter(string label) { return ""; }
        public abstract bool Connect();
        protected abstract void Reset();

        public void Disconnect()
        {
            if (Connected) Reset();
            Connected = Logged = false;
        }

        /// <summary>A file's extension without the dot ("pdf").</summary>
        protected static string GetFileExtension(string path)
        {
            return Path.GetExtension(path).TrimStart('.');
        }

        /// <summary>Connects unless connected.</summary>
        public bool Prepare()
        {
            return Connected || Connect();
        }

        /// <summary>The fields set for the object, as configuration XML.</summary>
        public string WriteFields()
        {
            return string.Concat(Fields.Select(f => new XElement("field", new XAttribute("name", f.Key), new XAttribute("value", f.Value ?? "")).ToString()));
        }

        public abstract List<DataContract.Node> GetNodes(string id);
        public abstract List<DataContract.ObjectType> GetObjectTypes(string id);

        /// <summary>Writes the object <paramref name="id"/> of the target into the file <paramref name="path"/>; a connector that imports overrides it.</summary>
        public virtual void Download(string id, string path)
        {
            throw new ICException(ErrorCode.NotSupported, "Not supported", "The connector " + Config.Name + " downloads no objects.");
        }
        public abstract bool AddObject<T>(T ruleSet, Evaluator evaluator, Dictionary<string, string> fields, IEnumerable<string> files) where T : RuleSetBase;
    }

    /// <summary>The connector's face for configuration tools: parameters, connection test, folders and object types of its target.</summary>
    public abstract class ConfigBaseApi
    {
        protected Wrapper Wrapper { get; }

        protected ConfigBaseApi(Wrapper wrapper) { Wrapper = wrapper; }

        public bool SetParameter(string label, string value) { return Wrapper.SetParameter(label, value); }
        public string GetParameter(string label) { return Wrapper.GetParameter(label); }
        public bool Connect() { return Wrapper.Connect(); }
        public void Disconnect() { Wrapper.Disconnect(); }
        public List<DataContract.Node> GetNodes(string id) { return Wrapper.GetNodes(id); }
        public List<DataContract.ObjectType> GetObjectTypes(string id) { return Wrapper.GetObjectTypes(id); }
        public void Download(string id, string path) { Wrapper.Download(id, path); }
    }

    /// <summary>
    /// The connector's face for the output host: Initialize with the configuration, fields of the current object, then
    /// AddObject exports its files by each rule set of its type; errors are kept for GetLastError.
    /// </summary>
    public abstract class OutputBaseApi
    {
        public ConfigBase Config { get; }
        public string Id { get; }
        public bool Registered { get; private set; }
        private readonly Dictionary<string, string> parameters = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        private readonly Dictionary<string, string> fields = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        private bool initialized;

        protected OutputBaseApi(ConfigBase config, string id)
        {
            Config = config;
            Id = id;
        }

        public bool IsInitialized() { return initialized; }

        public virtual bool Setup() { return false; }

        public virtual bool AddSignal(string currentType, string currentName) { return true; }

        /// <summary>"magickey" is the connector's software key, checked against this machine.</summary>
        public virtual bool SetParameter(string label, string value)
        {
            parameters[label] = value;
            if (!string.Equals(label, "magickey", StringComparison.OrdinalIgnoreCase)) return true;
            Registered = Config.CheckSoftwareKey(value);
            if (!Registered) Config.Warn(ErrorCode.InvalidConfiguration, "Invalid key", "The software key is not valid for this machine.", null);
            return Registered;
        }

        public string GetParameter(string label)
        {
            string v;
            return parameters.TryGetValue(label, out v) ? v : null;
        }

        public bool Initialize(string config, string user, string trace)
        {
            try
            {
                Config.Load(config);
                Config.TraceFile = trace;
                initialized = true;
            }
            catch (Exception e)
            {
                Config.LastError = e as ICException ?? new ICException(ErrorCode.InvalidConfiguration, "Invalid configuration", e.Message, e);
            }
            return initialized;
        }

        public void SetField(string name, string value)
        {
            if (value == null) fields.Remove(name); else fields[name] = value;
        }

        public bool AddObject(string type, string name, string file)
        {
            return AddObject(type, name, new[] { file });
        }

        public bool AddObject(string type, string name, string[] files)
        {
            try
            {
                if (!initialized) throw new ICException(ErrorCode.InvalidConfiguration, "Not initialized", "The connector is not initialized.");
                if (parameters.ContainsKey("magickey") && !Registered) throw new ICException(ErrorCode.InvalidConfiguration, "Not registered", "The software key is not valid for this machine.");
                foreach (ConnectionBase c in Config.Connections)
                    foreach (RuleSetBase r in c.RuleSets.Where(r => r.Type.Length == 0 || string.Equals(r.Type, type, StringComparison.OrdinalIgnoreCase)))
                    {
                        var evaluator = new Evaluator();
                        evaluator.Variables["name"] = name;
                        evaluator.Variables["type"] = type;
                        c.Target.Prepare();
                        c.Target.AddObject(r, evaluator, new Dictionary<string, string>(fields), files);
                    }
                return true;
            }
            catch (Exception e)
            {
                Config.LastError = e as ICException ?? new ICException(ErrorCode.Unknown, "Error", e.Message, e);
                return false;
            }
        }

        public ICException GetLastError() { return Config.LastError; }

        public void Terminate()
        {
            foreach (ConnectionBase c in Config.Connections) c.Target.Disconnect();
        }
    }
}
