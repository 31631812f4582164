// Stand-in for the class names the engine's document objects report (the name of the coclass interface): "SuperDoc",
// "Page", "Sheet" (see LibDGraph2's ComClassNameProvider).
using System.ComponentModel;

namespace Zendelor.DCore.Interop
{
    [TypeDescriptionProvider(typeof(ComClassNameProvider))] public partial class _SuperDoc { }
    [TypeDescriptionProvider(typeof(ComClassNameProvider))] public partial class _Page { }
    [TypeDescriptionProvider(typeof(ComClassNameProvider))] public partial class _Sheet { }

    internal sealed class ComClassNameProvider : Zendelor.LibDGraph2.Interop.ComClassNameProvider
    {
        protected override string ClassNameOf(object instance)
        {
            return instance is SuperDoc ? "SuperDoc" : instance is Page ? "Page" : instance is Sheet ? "Sheet" : null;
        }
    }
}
