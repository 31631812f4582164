// Stand-in for the class names the engine's document objects report (TypeDescriptor.GetClassName of a COM object gives
// the name of its coclass interface): "SuperDoc", "Page", "Sheet", as the data-script dispatcher tells parameters apart.
using System;
using System.ComponentModel;

namespace Zendelor.DCore.Interop
{
    [TypeDescriptionProvider(typeof(ComClassNameProvider))] public partial class _SuperDoc { }
    [TypeDescriptionProvider(typeof(ComClassNameProvider))] public partial class _Page { }
    [TypeDescriptionProvider(typeof(ComClassNameProvider))] public partial class _Sheet { }

    internal sealed class ComClassNameProvider : TypeDescriptionProvider
    {
        public ComClassNameProvider() : base(TypeDescriptor.GetProvider(typeof(object))) { }

        public override ICustomTypeDescriptor GetTypeDescriptor(Type objectType, object instance)
        {
            return new Descriptor(base.GetTypeDescriptor(objectType, instance), instance);
        }

        sealed class Descriptor : CustomTypeDescriptor
        {
            readonly object m_Instance;
            public Descriptor(ICustomTypeDescriptor parent, object instance) : base(parent) { m_Instance = instance; }
            public override string GetClassName()
            {
                return m_Instance is SuperDoc ? "SuperDoc" : m_Instance is Page ? "Page" : m_Instance is Sheet ? "Sheet" : base.GetClassName();
            }
        }
    }
}
