// Stands in for the connector framework's output host (DrareNo.Api): loads a connector DLL (DrareNo.<X>.dll) by file
// name, creates its output class and hands the host's calls on to it.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using DrareNo.Base;

namespace DrareNo.Api
{
    public partial class Output
    {
        private OutputBaseApi api;
        private readonly Dictionary<string, string> parameters = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);

        /// <summary>Loads the connector from the "baseDirectory" parameter's folder, else the program's own.</summary>
        public bool Load(string target)
        {
            string dir;
            if (!parameters.TryGetValue("baseDirectory", out dir)) dir = AppDomain.CurrentDomain.BaseDirectory;
            string path = Path.Combine(dir, target);
            if (!File.Exists(path)) return false;
            Type type = Assembly.LoadFrom(path).GetExportedTypes().FirstOrDefault(t => typeof(OutputBaseApi).IsAssignableFrom(t) && !t.IsAbstract);
            if (type == null) return false;
            api = (OutputBaseApi)Activator.CreateInstance(type);
            foreach (var p in parameters) api.SetParameter(p.Key, p.Value);
            return true;
        }

        public bool SetParameter(string label, string value)
        {
            parameters[label] = value;
            return api == null || api.SetParameter(label, value);
        }

        public bool Initialize(string config, string user, string trace) { return api.Initialize(config, user, trace); }
        public bool Setup() { return api.Setup(); }
        public void SetField(string name, string value) { api.SetField(name, value); }
        public bool AddSignal(string type, string name) { return api.AddSignal(type, name); }
        public bool AddObject(string type, string name, string file) { return api.AddObject(type, name, file); }
        public bool AddObject(string type, string name, string[] files) { return api.AddObject(type, name, files); }
        public void Terminate() { api.Terminate(); }

        public ErrorMessage GetLastError()
        {
            ICException e = api == null ? null : api.GetLastError();
            return e == null ? null : new ErrorMessage { Code = e.Code, Title = e.Title, Message = e.Message, Exception = e };
        }
    }

    public partial class ErrorMessage
    {
        public ErrorCode Code { get; set; }
        public string Title { get; set; }
        public string Message { get; set; }
        public Exception Exception { get; set; }
        public override string ToString() { return Exception == null ? Message : Exception.ToString(); }
    }
}
