// Stands in for the connector framework's configuration host (DrareNo.Api): loads a connector DLL's configuration face
// (ConfigBaseApi) by file name, hands it the connection of a configuration, and lists, compares and downloads the objects
// of a folder of the target (the import side of the IPSx connector plug-in, 065).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Xml.Linq;
using DrareNo.Base;

namespace DrareNo.Api
{
    public class Core
    {
        private ConfigBaseApi api;
        private readonly Dictionary<string, string> parameters = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        private ICException lastError;

        /// <summary>Loads the connector from the "baseDirectory" parameter's folder, else the program's own.</summary>
        public bool Load(string target)
        {
            return Try(() =>
            {
                string dir;
                if (!parameters.TryGetValue("baseDirectory", out dir)) dir = AppDomain.CurrentDomain.BaseDirectory;
                string path = Path.Combine(dir, target ?? "");
                if (string.IsNullOrEmpty(target) || !File.Exists(path))
                    throw new ICException(ErrorCode.FileNotFound, "Connector not found", "The connector " + path + " does not exist.");
                Type type = Assembly.LoadFrom(path).GetExportedTypes().FirstOrDefault(t => typeof(ConfigBaseApi).IsAssignableFrom(t) && !t.IsAbstract);
                if (type == null)
                    throw new ICException(ErrorCode.InvalidConfiguration, "No connector", target + " holds no connector.");
                api = (ConfigBaseApi)Activator.CreateInstance(type);
                foreach (var p in parameters) api.SetParameter(p.Key, p.Value);
                return true;
            }, false);
        }

        public bool SetParameter(string label, string value)
        {
            parameters[label] = value;
            return api == null || api.SetParameter(label, value);
        }

        /// <summary>Hands the first connection of the configuration (XML text or file) to the connector, its password decrypted.</summary>
        public bool Initialize(string config)
        {
            return Try(() =>
            {
                XElement root = File.Exists(config) ? XElement.Load(config) : XElement.Parse(config);
                XElement connection = root.Elements("connection").FirstOrDefault();
                if (connection == null) return true;
                foreach (XAttribute a in connection.Attributes())
                    Api.SetParameter(a.Name.LocalName, string.Equals(a.Name.LocalName, "password", StringComparison.OrdinalIgnoreCase) ? Crypto.Decrypt(a.Value) : a.Value);
                return true;
            }, false);
        }

        public bool Connect() { return Try(() => Api.Connect(), false); }

        public void Disconnect() { if (api != null) api.Disconnect(); }

        /// <summary>The objects of the folder <paramref name="id"/>; none when the connector fails (see GetLastError).</summary>
        public Node[] GetNodes(string id)
        {
            return Try(() => Api.GetNodes(id).Select(n => new Node { Id = n.Id, Name = n.Name, Type = n.Type, Path = n.Id }).ToArray(), new Node[0]);
        }

        /// <summary>
        /// The objects of the folder that the state file (parameter "diffPath") does not hold yet, which are added to it;
        /// without a state file, every object.
        /// </summary>
        public Node[] Diff(string id)
        {
            Node[] nodes = GetNodes(id);
            string state;
            if (lastError != null || !parameters.TryGetValue("diffPath", out state) || string.IsNullOrEmpty(state)) return nodes;
            return Try(() =>
            {
                var known = new HashSet<string>(File.Exists(state) ? File.ReadAllLines(state) : new string[0]);
                Node[] changed = nodes.Where(n => !known.Contains(n.Id)).ToArray();
                File.AppendAllLines(state, changed.Select(n => n.Id));
                return changed;
            }, new Node[0]);
        }

        /// <summary>Writes the object <paramref name="id"/> into the file <paramref name="path"/>.</summary>
        public bool Download(string id, string path)
        {
            return Try(() => { Api.Download(id, path); return true; }, false);
        }

        /// <summary>The error of the last call, or a message with code Ok.</summary>
        public ErrorMessage GetLastError()
        {
            if (lastError == null) return new ErrorMessage { Code = ErrorCode.Ok };
            return new ErrorMessage { Code = lastError.Code, Title = lastError.Title, Message = lastError.Message, Exception = lastError };
        }

        private ConfigBaseApi Api
        {
            get { if (api == null) throw new ICException(ErrorCode.InvalidConfiguration, "Not loaded", "No connector is loaded."); return api; }
        }

        private T Try<T>(Func<T> call, T failed)
        {
            lastError = null;
            try
            {
                return call();
            }
            catch (Exception e)
            {
                lastError = e as ICException ?? new ICException(ErrorCode.Unknown, "Error", e.Message, e);
                Logger.TraceException(e);
                return failed;
            }
        }
    }
}
