// Stand-in for the class names the engine's graph objects report (TypeDescriptor.GetClassName of a COM object gives
// the name of its interface): "IDGraph", "IDNode", as the data-script dispatcher tells parameters apart.
using System;
using System.ComponentModel;

namespace Zendelor.LibDGraph2.Interop
{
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
                return m_Instance is IDGraph ? "IDGraph" : m_Instance is IDNode ? "IDNode" : base.GetClassName();
            }
        }
    }
}
