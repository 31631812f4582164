// Stand-in for the capture engine's LibDGraph2 COM interop assembly: assembly attributes.
using System.Runtime.CompilerServices;

// the DCID stand-in keeps its configuration objects in nodes of this library
[assembly: InternalsVisibleTo("Zendelor.DCID.Interop")]
