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
        private ICException loadError = new ICException(ErrorCode.InvalidConfiguration, "Not loaded", "No connector is loaded.");

        /// <summary>
        /// Loads the connector from the "baseDirectory" parameter's folder, else the program's own. Without one, the calls
        /// after it do nothing and give false, and GetLastError gives why.
        /// </summary>
        public bool Load(string target)
        {
            string dir;
            if (!parameters.TryGetValue("baseDirectory", out dir)) dir = AppDomain.CurrentDomain.BaseDirectory;
            string path = Path.Combine(dir, target ?? "");
            loadError = new ICException(ErrorCode.FileNotFound, "Connector not found", "The connector " + path + " does not exist.");
            if (string.IsNullOrEmpty(target) || !File.Exists(path)) return false;
            Type type = Assembly.LoadFrom(path).GetExportedTypes().FirstOrDefault(t => typeof(OutputBaseApi).IsAssignableFrom(t) && !t.IsAbstract);
            loadError = new ICException(ErrorCode.InvalidConfiguration, type == null ? "No connector" : "Not loaded", type == null ? target + " holds no connector." : "No connector is loaded.");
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

        public bool Initialize(string config, string user, string trace) { return api != null && api.Initialize(config, user, trace); }
        public bool Setup() { return api != null && api.Setup(); }
        public void SetField(string name, string value) { if (api != null) api.SetField(name, value); }
        public bool AddSignal(string type, string name) { return api != null && api.AddSignal(type, name); }
        public bool AddObject(string type, string name, string file) { return api != null && api.AddObject(type, name, file); }
        public bool AddObject(string type, string name, string[] files) { return api != null && api.AddObject(type, name, files); }
        public void Terminate() { if (api != null) api.Terminate(); }

        /// <summary>The error of the last call (while no connector is loaded, why), or a message with code Ok.</summary>
        public ErrorMessage GetLastError()
        {
            ICException e = api == null ? loadError : api.GetLastError();
            return e == null ? new ErrorMessage { Code = ErrorCode.Ok } : new ErrorMessage { Code = e.Code, Title = e.Title, Message = e.Message, Exception = e };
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
