using System.Runtime.CompilerServices;

namespace XExportExtension
{
    /// <summary>
    /// The static setup, unload and module-ready calls used by InitIDRS are declared in another
    /// part of this class.
    /// </summary>
    partial class IDRSSetup
    {

    }
}
