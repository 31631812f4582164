/*
 * Declares what a runner exposes to callers: a client id, batch properties, process info, a
 * priority and a way to set user properties on a SuperDoc, and a script runner adds an Extensions
 * object.
 */
using System.Collections.Generic;
using System.Windows;

using Zendelor.DCore.Interop;
using Zendelor.Import.Interop;

namespace BRAROZO.X4D.Import.Common
{
    public interface IRunner
    {
        int ClientId { get; }

        Dictionary<string, string> BatchProperties { get; }
        void SetSuperDocUserProperties(SuperDoc SuperDoc, Dictionary<string, string> Properties);
        string ProcessInfo { get; }

        int Priority { get; }
    }

    public interface IScriptRunner : IRunner
    {
        Zendelor.Import.Interop.Extensions Extensions { get; }
    }
}
