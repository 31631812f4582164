// The plug-in settings members that the project designer (026) calls, written from its calls (the designer runs only on Windows).
using System;
using IPSxCore;

namespace IPSxPlugin
{
    public partial class ExtractBlankSettings
    {
    }
    public partial class ExtractSettings
    {
    }
    public partial class OperationStackSettings
    {
        public dynamic StoreImage { get; set; }
    }
}
namespace IPSxPlugin
{
    public partial class ExtractBlankSettings : Settings { }
}

