// Stands in for the connector framework's output host (DrareNo.Api): the members the IPSx connector plug-in (065) calls besides i19's (written by i20).
using System.Collections.Generic;
using System.Linq;

namespace DrareNo.Api
{
    public partial class Output
    {
        public bool AddObject(string type, string name, List<string> files) { return AddObject(type, name, files.ToArray()); }

        /// <summary>Ends the connector's session (Terminate) and lets it go.</summary>
        public void Release() { if (api != null) { api.Terminate(); api = null; } }
    }

    public enum ErrorLevel { None, Information, Warning, Error }

    public partial class ErrorMessage
    {
        /// <summary>Error unless the message carries no exception (then a warning).</summary>
        public ErrorLevel Level { get { return Exception == null ? ErrorLevel.Warning : ErrorLevel.Error; } }
    }
}
