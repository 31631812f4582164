// Stands in for the product core IPSxCore: members the project designer (026) calls, written from its calls (the designer runs only on Windows).
using System;

namespace IPSxCore
{
    public partial class ItemType
    {
        public const int Image = 13;
    }
    public partial class Summary
    {
        public dynamic Pages { get; set; }
    }
}
