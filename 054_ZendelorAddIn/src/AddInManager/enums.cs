/*
 * Defines the IDE close modes, where ForceCloseNosave shares the value 3 with SilentClose, and the
 * debug modes numbered 1 to 4.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.AddInManager
{
    [ComVisible(false)]
    public enum EIDECloseMode
    {
        AllowCancel = 1,
        ForceCloseAsking = 2,
        SilentClose = 3,
        // closes without asking and saves (AddInIDEEnvironment.CloseIDE)
        ForceCloseNosave = SilentClose,
    }

    internal enum DebugMode
    {
        Attach = 1,
        Special = 2,
        WaitAttach = 3,
        WaitSpecial = 4
    }
}
