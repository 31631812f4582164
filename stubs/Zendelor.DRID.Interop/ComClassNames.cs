// Stand-in for the class names the engine's result objects report: "IRID", "IField", "IRegion" (see LibDGraph2's ComClassNameProvider).
namespace Zendelor.DRID.Interop
{
    internal sealed class ComClassNameProvider : Zendelor.LibDGraph2.Interop.ComClassNameProvider
    {
        protected override string ClassNameOf(object instance)
        {
            return instance is IRID ? "IRID" : instance is IField ? "IField" : instance is IRegion ? "IRegion" : null;
        }
    }
}
