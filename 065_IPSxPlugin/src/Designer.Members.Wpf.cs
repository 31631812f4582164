// The missing part of the plug-in assembly IPSxPlugin: members the project designer (026) calls, written from its calls.
using System;

namespace IPSxPlugin
{
    public partial class OperationStackSettings
    {
        public OperationStack Stack { get; set; } = new OperationStack();
    }
    public partial class StackElement
    {
        public IPSxCore.Settings Settings { get; set; }
    }
}
