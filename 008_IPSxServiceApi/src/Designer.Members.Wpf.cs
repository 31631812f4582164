// The missing part of IPSxServiceApi: members the project designer (026) calls, written from its calls.
using System;

namespace IPSxServiceApi
{
    public partial class PageDefinition
    {
        public dynamic Condition { get; set; }
        public dynamic Description { get; set; }
        public dynamic HasFingerprint { get; set; }
    }
    public partial class Project
    {
        public virtual dynamic GetZones(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic ResetFingerPrint(params object[] args) { throw new NotImplementedException(); }
        public dynamic ScanFromFiles { get; set; }
    }
}
