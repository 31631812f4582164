/*
 * Native facet struct whose assignment forwards both pointers to Module1.GetAllocator.
 */
using Microsoft.VisualC;
using System.CodeDom;
using System.Runtime.CompilerServices;

namespace std
{
    [NativeCppClass]
    [MiscellaneousBits(64)]
    [DebugInfoInPDB]
    internal struct StdFacetA
    {
        [SpecialName]
        public static unsafe void AssignFrom(StdFacetA* self, StdFacetA* other)
        {
            Module1.GetAllocator(self, other);
        }
    }
}
