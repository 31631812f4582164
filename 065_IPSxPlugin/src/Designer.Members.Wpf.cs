// The missing part of the plug-in assembly IPSxPlugin: members the project designer (026) calls, written from its calls.
using System;

namespace IPSxPlugin
{
    public partial class ExtractSettings
    {
        public dynamic Parent { get; set; }
        public dynamic Zones { get; set; }
    }
    public partial class InputFileSettings
    {
        public dynamic IsInteractive { get; set; }
        public dynamic PDFConverter { get; set; }
        public virtual dynamic SetOption(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class OperationStackSettings
    {
        public virtual dynamic AddLineRemoval(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic AddRotation(params object[] args) { throw new NotImplementedException(); }
        public dynamic Parent { get; set; }
        public dynamic Stack { get; set; }
        public dynamic StoreImage { get; set; }
    }
    public partial class StackElement
    {
        public dynamic Settings { get; set; }
    }
}
