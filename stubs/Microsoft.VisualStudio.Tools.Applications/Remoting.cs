// Stand-in for the VSTA 2.0 runtime's remote type layer (Microsoft.VisualStudio.Tools.Applications): a remote
// object's type whose members, looked up by name and parameter type names, run on the object behind the contract,
// in that object's application domain; proxies cross as their contracts, enums by value, other objects as adapters.
using System;
using System.AddIn.Contract;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Runtime.Remoting;

namespace Microsoft.VisualStudio.Tools.Applications
{
    /// <summary>A type as the type map names it; made from a Type.</summary>
    [Serializable]
    public sealed class TypeDescription : IEquatable<TypeDescription>
    {
        public TypeDescription(string assemblyName, string typeName) { AssemblyName = assemblyName; TypeName = typeName; }
        public string AssemblyName { get; private set; }
        public string TypeName { get; private set; }
        public static implicit operator TypeDescription(Type type)
        {
            return type == null ? null : new TypeDescription(type.Assembly.GetName().Name, type.FullName);
        }
        public bool Equals(TypeDescription other) { return other != null && other.AssemblyName == AssemblyName && other.TypeName == TypeName; }
        public override bool Equals(object obj) { return Equals(obj as TypeDescription); }
        public override int GetHashCode() { return (AssemblyName + "," + TypeName).GetHashCode(); }
        public override string ToString() { return AssemblyName + ", " + TypeName; }
    }

    internal static class RemoteCall
    {
        static readonly object s_Lock = new object();
        static readonly HashSet<string> s_Folders = new HashSet<string>(StringComparer.OrdinalIgnoreCase);

        /// <summary>Lets this domain load the assemblies found beside the given one (the add-in's folder).</summary>
        internal static void EnsureResolvable(string assemblyFile)
        {
            if (string.IsNullOrEmpty(assemblyFile)) return;
            lock (s_Lock)
            {
                if (s_Folders.Count == 0)
                    AppDomain.CurrentDomain.AssemblyResolve += (s, e) =>
                    {
                        string file = new AssemblyName(e.Name).Name + ".dll";
                        lock (s_Lock)
                            foreach (string folder in s_Folders)
                                if (File.Exists(Path.Combine(folder, file))) return Assembly.LoadFrom(Path.Combine(folder, file));
                        return null;
                    };
                s_Folders.Add(Path.GetDirectoryName(Path.GetFullPath(assemblyFile)));
            }
        }

        internal static bool ParametersFit(ParameterInfo[] ps, string[] names)
        {
            if (names == null) return true;
            if (ps.Length != names.Length) return false;
            for (int i = 0; i < ps.Length; i++)
                if (ps[i].ParameterType.FullName != names[i]) return false;
            return true;
        }

        internal static string[] Names(Type[] types)
        {
            if (types == null) return null;
            string[] names = new string[types.Length];
            for (int i = 0; i < types.Length; i++) names[i] = types[i].FullName;
            return names;
        }

        static RemoteObjectAdapter AdapterOf(object obj)
        {
            IContract contract = obj is RemoteObject ? ((RemoteObject)obj).Contract : obj is IProxy ? ((IProxy)obj).Contract : obj as IContract;
            RemoteObjectAdapter adapter = contract as RemoteObjectAdapter;
            if (adapter == null) throw new TargetException("The object is not a remote object.");
            return adapter;
        }

        static bool ByValue(object o)
        {
            if (o == null || o is string || o is Enum || o is IntPtr || o is decimal || o is DateTime || o is MarshalByRefObject) return true;
            Type t = o.GetType();
            if (t.IsPrimitive) return true;
            if (t.IsArray)
            {
                foreach (object e in (Array)o) if (!ByValue(e)) return false;
                return true;
            }
            return false;
        }

        /// <summary>Caller side: proxies cross as their contracts.</summary>
        static object Outgoing(object arg)
        {
            if (arg is string) return string.Copy((string)arg);   // one read from a host object is the host domain's (Mono hands over the object itself)
            if (arg is RemoteObject) return ((RemoteObject)arg).Contract;
            if (arg is IProxy) return ((IProxy)arg).Contract;
            return arg;
        }

        /// <summary>Caller side: a returned adapter becomes the local proxy of its type (or a RemoteObject), an enum the local enum of that name.</summary>
        static object Incoming(object result, Type expected, TypeInfrastructureManager tim)
        {
            RemoteObjectAdapter adapter = result as RemoteObjectAdapter;
            if (adapter != null)
            {
                Type local = expected != null && expected != typeof(object) ? expected : FindLocal(adapter.TypeName, tim);
                ConstructorInfo ctor = local == null ? null : local.GetConstructor(new Type[] { typeof(IContract), typeof(TypeInfrastructureManager) });
                if (ctor != null) return ctor.Invoke(new object[] { adapter, tim });
                if (!RemotingServices.IsTransparentProxy(adapter)) return adapter.Target;   // an object of this domain, back from the other side
                return new RemoteObject(adapter, tim);
            }
            if (result is Enum)
            {
                Type local = expected != null && expected.IsEnum ? expected : FindLocal(result.GetType().FullName, tim);
                if (local != null && local.IsEnum && local != result.GetType())
                    return Enum.ToObject(local, Convert.ToInt64(result, CultureInfo.InvariantCulture));
            }
            return result;
        }

        /// <summary>A type of that name in the assemblies whose types the caller's type map names.</summary>
        static Type FindLocal(string fullName, TypeInfrastructureManager tim)
        {
            if (tim == null) return null;
            foreach (Type t in tim.CanonicalNameToTypeMap.Values)
            {
                List<Type> candidates = new List<Type> { t };
                if (t.IsGenericType) candidates.AddRange(t.GetGenericArguments());
                foreach (Type c in candidates)
                {
                    Type found = c.Assembly.GetType(fullName);
                    if (found != null) return found;
                }
            }
            return null;
        }

        internal static object Call(object obj, string name, string[] parameterTypes, object[] args, bool property, Type expected, TypeInfrastructureManager tim)
        {
            RemoteObjectAdapter adapter = AdapterOf(obj);
            object[] outgoing = args == null ? new object[0] : new object[args.Length];
            for (int i = 0; i < outgoing.Length; i++) outgoing[i] = Outgoing(args[i]);
            object result = adapter.InvokeMember(name, parameterTypes, outgoing, property);
            return Incoming(result, expected, tim);
        }

        /// <summary>Target side: runs the member on the target with the arguments turned into its own types.</summary>
        internal static object InvokeOnTarget(object target, TypeInfrastructureManager tim, string name, string[] parameterTypes, object[] args, bool property)
        {
            const BindingFlags flags = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance;
            MethodInfo method = null;
            if (property)
            {
                PropertyInfo p = target.GetType().GetProperty(name, flags);
                method = p == null ? null : p.GetGetMethod(true);
            }
            else
            {
                foreach (MethodInfo m in target.GetType().GetMethods(flags))
                    if (m.Name == name && ParametersFit(m.GetParameters(), parameterTypes ?? (args.Length == 0 ? new string[0] : null))) { method = m; break; }
            }
            if (method == null) throw new MissingMethodException(target.GetType().FullName, name);
            ParameterInfo[] ps = method.GetParameters();
            for (int i = 0; i < args.Length && i < ps.Length; i++)
            {
                RemoteObjectAdapter a = args[i] as RemoteObjectAdapter;
                if (a != null && !RemotingServices.IsTransparentProxy(a)) args[i] = a.Target;
                else if (args[i] != null && ps[i].ParameterType.IsEnum && ps[i].ParameterType != args[i].GetType() && (args[i] is Enum || args[i].GetType().IsPrimitive))
                    args[i] = Enum.ToObject(ps[i].ParameterType, Convert.ToInt64(args[i], CultureInfo.InvariantCulture));
            }
            object result;
            try { result = method.Invoke(target, args); }
            catch (TargetInvocationException e) { throw e.InnerException; }
            if (result is IProxy || result is RemoteObject) return Outgoing(result);   // a proxy goes back as its contract
            return ByValue(result) ? result : new RemoteObjectAdapter(result.GetType(), result, tim);
        }
    }

    /// <summary>The type of a remote object: members found here run on the object behind the contract.</summary>
    internal sealed class RemoteType : TypeDelegator
    {
        readonly TypeInfrastructureManager m_Manager;
        public RemoteType(Type type, TypeInfrastructureManager manager) : base(type) { m_Manager = manager; }

        /// <summary>
        /// Unlike TypeDelegator, which hands back the wrapped type's base type as it is, the base
        /// type comes back wrapped again, so members looked up on it also run on the remote object.
        /// </summary>
        public override Type BaseType { get { return typeImpl.BaseType == null ? null : new RemoteType(typeImpl.BaseType, m_Manager); } }

        /// <summary>
        /// Unlike TypeDelegator, which passes every argument on to the wrapped type, the binder,
        /// calling convention and modifiers are ignored here. A method matches only when each
        /// parameter type's full name equals that of the given type, and when types is null the
        /// first method of that name is taken.
        /// </summary>
        protected override MethodInfo GetMethodImpl(string name, BindingFlags bindingAttr, Binder binder, CallingConventions callConvention, Type[] types, ParameterModifier[] modifiers)
        {
            string[] names = RemoteCall.Names(types);
            foreach (MethodInfo m in typeImpl.GetMethods(bindingAttr))
                if (m.Name == name && RemoteCall.ParametersFit(m.GetParameters(), names)) return new RemoteMethodInfo(m, m_Manager);
            return null;
        }

        /// <summary>
        /// Unlike TypeDelegator, the index types play no part in the match and the first property
        /// of that name is taken. returnType is only kept, to convert the value read.
        /// </summary>
        protected override PropertyInfo GetPropertyImpl(string name, BindingFlags bindingAttr, Binder binder, Type returnType, Type[] types, ParameterModifier[] modifiers)
        {
            foreach (PropertyInfo p in typeImpl.GetProperties(bindingAttr))
                if (p.Name == name) return new RemotePropertyInfo(p, returnType, m_Manager);
            return null;
        }
    }

    internal sealed class RemoteMethodInfo : MethodInfo
    {
        readonly MethodInfo m_Method;
        readonly TypeInfrastructureManager m_Manager;
        public RemoteMethodInfo(MethodInfo method, TypeInfrastructureManager manager) { m_Method = method; m_Manager = manager; }

        public override string Name { get { return m_Method.Name; } }
        public override Type DeclaringType { get { return m_Method.DeclaringType; } }
        public override Type ReflectedType { get { return m_Method.ReflectedType; } }
        public override Type ReturnType { get { return m_Method.ReturnType; } }
        public override RuntimeMethodHandle MethodHandle { get { return m_Method.MethodHandle; } }
        public override MethodAttributes Attributes { get { return m_Method.Attributes; } }
        public override ICustomAttributeProvider ReturnTypeCustomAttributes { get { return m_Method.ReturnTypeCustomAttributes; } }
        public override MethodImplAttributes GetMethodImplementationFlags() { return m_Method.GetMethodImplementationFlags(); }
        public override ParameterInfo[] GetParameters() { return m_Method.GetParameters(); }
        /// <summary>
        /// This returns itself, not the first declaration of the method up the hierarchy as the
        /// runtime's MethodInfo does.
        /// </summary>
        public override MethodInfo GetBaseDefinition() { return this; }
        public override object[] GetCustomAttributes(bool inherit) { return m_Method.GetCustomAttributes(inherit); }
        public override object[] GetCustomAttributes(Type attributeType, bool inherit) { return m_Method.GetCustomAttributes(attributeType, inherit); }
        public override bool IsDefined(Type attributeType, bool inherit) { return m_Method.IsDefined(attributeType, inherit); }

        /// <summary>
        /// Unlike MethodInfo.Invoke, invokeAttr, binder and culture are ignored. The call reaches
        /// the target by name and parameter type full names, and an exception thrown there arrives
        /// unwrapped, not inside a TargetInvocationException.
        /// </summary>
        public override object Invoke(object obj, BindingFlags invokeAttr, Binder binder, object[] parameters, CultureInfo culture)
        {
            ParameterInfo[] ps = m_Method.GetParameters();
            string[] names = new string[ps.Length];
            for (int i = 0; i < ps.Length; i++) names[i] = ps[i].ParameterType.FullName;
            return RemoteCall.Call(obj, m_Method.Name, names, parameters, false, null, m_Manager);
        }
    }

    internal sealed class RemotePropertyInfo : PropertyInfo
    {
        readonly PropertyInfo m_Property;
        readonly Type m_Expected;
        readonly TypeInfrastructureManager m_Manager;
        public RemotePropertyInfo(PropertyInfo property, Type expected, TypeInfrastructureManager manager) { m_Property = property; m_Expected = expected; m_Manager = manager; }

        public override string Name { get { return m_Property.Name; } }
        public override Type DeclaringType { get { return m_Property.DeclaringType; } }
        public override Type ReflectedType { get { return m_Property.ReflectedType; } }
        public override Type PropertyType { get { return m_Property.PropertyType; } }
        public override PropertyAttributes Attributes { get { return m_Property.Attributes; } }
        public override bool CanRead { get { return m_Property.CanRead; } }
        /// <summary>
        /// Unlike PropertyInfo, CanWrite is false and GetSetMethod gives null even when the
        /// property has a setter, yet SetValue still calls that setter on the target.
        /// </summary>
        public override bool CanWrite { get { return false; } }
        public override MethodInfo[] GetAccessors(bool nonPublic) { return m_Property.GetAccessors(nonPublic); }
        public override MethodInfo GetGetMethod(bool nonPublic) { return m_Property.GetGetMethod(nonPublic); }
        public override MethodInfo GetSetMethod(bool nonPublic) { return null; }
        public override ParameterInfo[] GetIndexParameters() { return m_Property.GetIndexParameters(); }
        public override object[] GetCustomAttributes(bool inherit) { return m_Property.GetCustomAttributes(inherit); }
        public override object[] GetCustomAttributes(Type attributeType, bool inherit) { return m_Property.GetCustomAttributes(attributeType, inherit); }
        public override bool IsDefined(Type attributeType, bool inherit) { return m_Property.IsDefined(attributeType, inherit); }

        /// <summary>
        /// index is ignored, so an indexed property is read without its index arguments.
        /// </summary>
        public override object GetValue(object obj, BindingFlags invokeAttr, Binder binder, object[] index, CultureInfo culture)
        {
            return RemoteCall.Call(obj, m_Property.Name, new string[0], new object[0], true, m_Expected, m_Manager);
        }

        /// <summary>Runs the property's setter on the object behind the contract.</summary>
        public override void SetValue(object obj, object value, BindingFlags invokeAttr, Binder binder, object[] index, CultureInfo culture)
        {
            MethodInfo setter = m_Property.GetSetMethod(true);
            if (setter == null) throw new NotSupportedException(Name + " cannot be set across the add-in boundary: it has no setter.");
            RemoteCall.Call(obj, setter.Name, new[] { m_Property.PropertyType.FullName }, new[] { value }, false, null, m_Manager);
        }
    }
}
