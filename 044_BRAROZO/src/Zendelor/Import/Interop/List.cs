using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace Zendelor.Import.Interop
{
    /// <summary>
    /// Exposed to COM with no members.
    /// </summary>
    [System.Serializable]
    [System.Runtime.InteropServices.ComVisible(true)]
    [ClassInterface(ClassInterfaceType.AutoDual)]
    public partial class List
    {
    }
}
