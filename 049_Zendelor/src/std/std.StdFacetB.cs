/*
 * Native facet struct whose assignment passes target, then source, to Module1.CopyStdFacetB.
 */
using Microsoft.VisualC;
using System.Runtime.CompilerServices;

namespace std
{
    [DebugInfoInPDB]
    [MiscellaneousBits(64)]
    [NativeCppClass]
    internal struct StdFacetB
    {
        [SpecialName]
        public static unsafe void AssignFrom(StdFacetB* self, StdFacetB* other)
        {
            Module1.CopyStdFacetB(self, other);
        }
    }

}
