// Stand-in for the VSTA 2.0 runtime types (Microsoft.VisualStudio.Tools.Applications.*) that the add-in proxies use:
// the type map, the proxy over a remote object contract, contract locks and the entry point contract.
using System;
using System.AddIn.Contract;
using System.AddIn.Contract.Automation;
using System.Collections.Generic;

namespace Microsoft.VisualStudio.Tools.Applications
{
    public interface IProxy
    {
        IContract Contract { get; }
    }

    public class ProxyResolveEventArgs : EventArgs
    {
        public ProxyResolveEventArgs(Type expectedType, IRemoteObjectContract adapter) { ExpectedType = expectedType; Adapter = adapter; }
        public Type ExpectedType { get; private set; }
        public IRemoteObjectContract Adapter { get; private set; }
    }

    public class AdapterResolveEventArgs : EventArgs
    {
        public AdapterResolveEventArgs(object proxy) { Proxy = proxy; }
        public object Proxy { get; private set; }
    }

    public delegate object ProxyResolveEventHandler(object sender, ProxyResolveEventArgs e);
    public delegate IContract AdapterResolveEventHandler(object sender, AdapterResolveEventArgs e);

    /// <summary>Marks a type that crosses the boundary by value.</summary>
    public sealed class NonProxiableType<T> { }

    /// <summary>Maps canonical type names to add-in side types and keeps the proxies made for remote contracts.</summary>
    public class TypeInfrastructureManager
    {
        readonly Dictionary<string, Type> m_NameToType = new Dictionary<string, Type>();
        readonly Dictionary<TypeDescription, string> m_TypeToName = new Dictionary<TypeDescription, string>();
        readonly Dictionary<TypeDescription, TypeDescription> m_Aliases = new Dictionary<TypeDescription, TypeDescription>();
        readonly Dictionary<IContract, object> m_Proxies = new Dictionary<IContract, object>();

        public IDictionary<string, Type> CanonicalNameToTypeMap { get { return m_NameToType; } }
        public IDictionary<TypeDescription, string> TypeToCanonicalNameMap { get { return m_TypeToName; } }
        public IDictionary<TypeDescription, TypeDescription> TypeAliasMap { get { return m_Aliases; } }

        public event ProxyResolveEventHandler ProxyResolve;
        public event ProxyResolveEventHandler ProxyUnresolved;
        public event AdapterResolveEventHandler AdapterResolve;

        public void CacheProxy(object proxy, IContract contract, Type type, bool replace)
        {
            if (replace || !m_Proxies.ContainsKey(contract))
                m_Proxies[contract] = proxy;
        }

        public object GetCachedProxy(IContract contract)
        {
            object proxy;
            return m_Proxies.TryGetValue(contract, out proxy) ? proxy : null;
        }

        public object ResolveProxy(Type expectedType, IRemoteObjectContract adapter)
        {
            object proxy = ProxyResolve != null ? ProxyResolve(this, new ProxyResolveEventArgs(expectedType, adapter)) : null;
            if (proxy == null && ProxyUnresolved != null)
                proxy = ProxyUnresolved(this, new ProxyResolveEventArgs(expectedType, adapter));
            return proxy;
        }

        public IContract ResolveAdapter(object proxy)
        {
            return AdapterResolve != null ? AdapterResolve(this, new AdapterResolveEventArgs(proxy)) : null;
        }
    }

    /// <summary>Add-in side handle of a host object reached through its remote object contract.</summary>
    public class RemoteObject : IProxy, IDisposable
    {
        IContract m_Contract;
        readonly TypeInfrastructureManager m_Manager;

        public RemoteObject(IContract contract, TypeInfrastructureManager typeInfrastructureManager)
        {
            if (contract == null) throw new ArgumentNullException("contract");
            m_Contract = contract;
            m_Manager = typeInfrastructureManager;
        }

        public IContract Contract { get { return m_Contract; } }
        public TypeInfrastructureManager TypeInfrastructureManager { get { return m_Manager; } }

        /// <summary>The type of the object behind the contract, whose members call across to it.</summary>
        public new Type GetType()
        {
            RemoteObjectAdapter adapter = m_Contract as RemoteObjectAdapter;
            if (adapter == null) return base.GetType();
            RemoteCall.EnsureResolvable(adapter.TypeLocation);
            return new RemoteType(adapter.Type, m_Manager);
        }

        public void Dispose() { m_Contract = null; }
    }

    /// <summary>Offers a local object as a remote object contract.</summary>
    public class RemoteObjectAdapter : MarshalByRefObject, IRemoteObjectContract
    {
        readonly List<int> m_Tokens = new List<int>();
        int m_NextToken;

        public RemoteObjectAdapter(Type type, object target, TypeInfrastructureManager typeInfrastructureManager)
        {
            Type = type; Target = target; TypeInfrastructureManager = typeInfrastructureManager;
        }
        public Type Type { get; private set; }
        public object Target { get; private set; }
        public TypeInfrastructureManager TypeInfrastructureManager { get; private set; }
        /// <summary>Full name of the target's type, read without loading the type on the other side.</summary>
        public string TypeName { get { return Type.FullName; } }
        /// <summary>File of the assembly that declares the target's type.</summary>
        public string TypeLocation { get { return Type.Assembly.Location; } }
        /// <summary>
        /// Returning null gives the adapter an infinite lease, so remoting never frees it, whatever
        /// its lifetime tokens are.
        /// </summary>
        public override object InitializeLifetimeService() { return null; }

        /// <summary>Runs a member of the target in the target's domain (see RemoteCall).</summary>
        public object InvokeMember(string name, string[] parameterTypes, object[] args, bool property)
        {
            return RemoteCall.InvokeOnTarget(Target, TypeInfrastructureManager, name, parameterTypes, args, property);
        }

        /// <summary>
        /// Tokens are only recorded here, and revoking the last one frees nothing. System.AddIn's
        /// ContractBase, by contrast, disconnects the object at that point.
        /// </summary>
        public int AcquireLifetimeToken() { lock (m_Tokens) { m_Tokens.Add(++m_NextToken); return m_NextToken; } }
        public void RevokeLifetimeToken(int token) { lock (m_Tokens) { m_Tokens.Remove(token); } }
        public int GetRemoteHashCode() { return Target.GetHashCode(); }
        public bool RemoteEquals(IContract contract)
        {
            RemoteObjectAdapter other = contract as RemoteObjectAdapter;
            return other != null && ReferenceEquals(other.Target, Target);
        }
        public string RemoteToString() { return Target.ToString(); }

        public IContract QueryContract(string contractIdentifier)
        {
            return contractIdentifier == typeof(IRemoteObjectContract).AssemblyQualifiedName
                || contractIdentifier == typeof(IContract).AssemblyQualifiedName ? this : null;
        }

        public RemoteArgument RemoteCast(string canonicalName)
        {
            string name;
            if (TypeInfrastructureManager != null && TypeInfrastructureManager.TypeToCanonicalNameMap.TryGetValue(Type, out name) && name == canonicalName)
                return new RemoteArgument(this);
            throw new InvalidCastException(canonicalName);
        }

        /// <summary>
        /// Callers get a NotSupportedException here instead of the IRemoteTypeContract that
        /// IRemoteObjectContract declares.
        /// </summary>
        public System.AddIn.Contract.Automation.IRemoteTypeContract GetRemoteType()
        {
            throw new NotSupportedException("Remote type descriptions are not part of this stand-in.");
        }
    }

    /// <summary>Holds a lifetime token on a contract until disposed.</summary>
    public class ContractLock<T> : IDisposable where T : IContract
    {
        T m_Contract;
        int m_Token;
        public ContractLock(T contract)
        {
            m_Contract = contract;
            if (contract != null) m_Token = contract.AcquireLifetimeToken();
        }
        public void Dispose()
        {
            if (m_Contract != null) m_Contract.RevokeLifetimeToken(m_Token);
            m_Contract = default(T);
        }
    }
}

namespace Microsoft.VisualStudio.Tools.Applications.Contract
{
    public interface IEntryPointContract : IContract
    {
        void Initialize();
        void InitializeDataBindings();
        void FinishInitialization();
        IRemoteObjectContract GetEntryPointObject();
        void OnShutdown();
    }

    public interface IHostItemProviderContract : IContract
    {
        IRemoteObjectContract GetHostObject(string primaryType, string primaryCookie);
    }
}

namespace Microsoft.VisualStudio.Tools.Applications.Contract.CodeGeneration { internal static class NamespaceMarker { } }
namespace Microsoft.VisualStudio.Tools.Applications.Contract.EventHandling { internal static class NamespaceMarker { } }
namespace Microsoft.VisualStudio.Tools.Applications.Adapter { internal static class NamespaceMarker { } }
namespace Microsoft.VisualStudio.Tools.Applications.Adapter.CodeGeneration { internal static class NamespaceMarker { } }
namespace Microsoft.VisualStudio.Tools.Applications.Proxy { internal static class NamespaceMarker { } }
namespace Microsoft.VisualStudio.Tools.Applications.ProxyServices { internal static class NamespaceMarker { } }
namespace Microsoft.VisualStudio.Tools.Applications.Runtime { internal static class NamespaceMarker { } }
