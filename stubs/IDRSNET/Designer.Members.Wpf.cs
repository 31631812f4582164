// Stands in for the IDRS .NET wrapper: members the project designer (026) calls, written from its calls.
using System;

namespace IDRSNET
{
    public partial class CIDRSRect
    {
        public CIDRSRect(params object[] args) { }
        public CIDRSRect() { }
    }
}
