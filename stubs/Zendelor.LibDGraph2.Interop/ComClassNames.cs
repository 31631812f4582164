// Stand-in for the class names the engine's COM objects report (TypeDescriptor.GetClassName of a COM object gives
// the name of its interface), as the data-script dispatcher tells parameters apart: the graph objects report "IDGraph",
// "IDNode"; the other interop stand-ins derive from ComClassNameProvider with their own names.
using System;
using System.ComponentModel;

namespace Zendelor.LibDGraph2.Interop
{
    /// <summary>Reports an object's COM class name, as ClassNameOf gives it (null: the .NET name).</summary>
    public abstract class ComClassNameProvider : TypeDescriptionProvider
    {
        protected ComClassNameProvider() : base(TypeDescriptor.GetProvider(typeof(object))) { }

        protected abstract string ClassNameOf(object instance);

        public override ICustomTypeDescriptor GetTypeDescriptor(Type objectType, object instance)
        {
            return new Descriptor(base.GetTypeDescriptor(objectType, instance), ClassNameOf(instance));
        }

        sealed class Descriptor : CustomTypeDescriptor
        {
            readonly string m_ClassName;
            public Descriptor(ICustomTypeDescriptor parent, string className) : base(parent) { m_ClassName = className; }
            public override string GetClassName() { return m_ClassName ?? base.GetClassName(); }
        }
    }

    internal sealed class GraphClassNames : ComClassNameProvider
    {
        protected override string ClassNameOf(object instance)
        {
            return instance is IDGraph ? "IDGraph" : instance is IDNode ? "IDNode" : null;
        }
    }
}
