using System;
using System.Runtime.InteropServices;

namespace Zendelor.Import.Interop
{
    /// <summary>
    /// Exposed to COM with no members.
    /// </summary>
    [Serializable]
    [ClassInterface(ClassInterfaceType.AutoDual)]
    [System.Runtime.InteropServices.ComVisible(true)]	    
    public partial class FileFunctions
    {   
    }
}
