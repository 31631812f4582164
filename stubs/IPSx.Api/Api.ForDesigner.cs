// Stands in for IPSx.Api: the members that the project designer (026) calls (runs only on Windows).
using System;

namespace IPSx.Api
{
    public partial class IPSxGlobal
    {
        public dynamic FormattingCulture { get; set; }
    }
}
namespace IPSx.Api
{
    public partial interface IPSxField
    {
        bool IsVisible { get; }
    }
}

