// Stand-in for the VSTA 2.0 host runtime (Microsoft.VisualStudio.Tools.Applications): contexts, add-in collections,
// add-ins loaded into an application domain, the domain binding, the contract adapter base, the external debug
// process, the IDE's design-time host interfaces and its DTE provider. An add-in is an assembly whose public class
// implements IEntryPointContract and has a constructor taking IRemoteArgumentArrayContract; it gets the host context
// (serving the context's host item provider) as argument 0, and is an entry point of the add-in where the provider
// serves its host item. There is no IDE and no debugger process here.
using System;
using System.AddIn.Contract;
using System.AddIn.Contract.Automation;
using System.AddIn.Contract.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Reflection;
using System.Security.Policy;
using Microsoft.VisualStudio.Tools.Applications.Contract;

namespace Microsoft.VisualStudio.Tools.Applications
{
    /// <summary>Base of host-side contract implementations; offered across domains by reference.</summary>
    public abstract class ContractAdapterBase : MarshalByRefObject, IContract
    {
        readonly List<int> m_Tokens = new List<int>();
        int m_NextToken;

        protected ContractAdapterBase(TypeInfrastructureManager typeInfrastructureManager) { TypeInfrastructureManager = typeInfrastructureManager; }
        public TypeInfrastructureManager TypeInfrastructureManager { get; private set; }
        public override object InitializeLifetimeService() { return null; }

        protected virtual IContract QueryContract(string contractIdentifier)
        {
            return contractIdentifier == typeof(IContract).AssemblyQualifiedName ? this : null;
        }
        protected virtual int GetRemoteHashCode() { return GetHashCode(); }
        protected virtual bool RemoteEquals(IContract contract) { return ReferenceEquals(contract, this); }
        protected virtual string RemoteToString() { return ToString(); }

        IContract IContract.QueryContract(string contractIdentifier) { return QueryContract(contractIdentifier); }
        int IContract.GetRemoteHashCode() { return GetRemoteHashCode(); }
        bool IContract.RemoteEquals(IContract contract) { return RemoteEquals(contract); }
        string IContract.RemoteToString() { return RemoteToString(); }
        int IContract.AcquireLifetimeToken() { lock (m_Tokens) { m_Tokens.Add(++m_NextToken); return m_NextToken; } }
        void IContract.RevokeLifetimeToken(int token) { lock (m_Tokens) m_Tokens.Remove(token); }
    }

    /// <summary>An application domain that add-ins are loaded into.</summary>
    public class AppDomainBinding
    {
        int m_Loaded;
        public AppDomainBinding(AppDomain appDomain) { AppDomain = appDomain; }
        public AppDomain AppDomain { get; private set; }
        /// <summary>Unload the domain when its last add-in unloads.</summary>
        public bool AutoUnload { get; set; }
        public event EventHandler DomainUnloaded;

        internal void AddInLoaded() { m_Loaded++; }
        internal void AddInUnloaded() { if (--m_Loaded <= 0 && AutoUnload) Unload(); }

        public void Unload()
        {
            AppDomain domain = AppDomain;
            if (domain == null) return;
            AppDomain = null;
            // The domain is released, not unloaded: unloading a domain aborts Mono 6.8's collector; it ends with the process.
            EventHandler h = DomainUnloaded;
            if (h != null) h(this, EventArgs.Empty);
        }
    }

    /// <summary>One add-in assembly.</summary>
    public class AddIn
    {
        AppDomainBinding m_Binding;
        AddInLoader m_Loader;
        IEntryPointContract[] m_EntryPoints = new IEntryPointContract[0];

        public AddIn(string name, string path, string[] arguments) { Name = name; Path = path; }
        public string Name { get; private set; }
        public string Path { get; private set; }
        public bool IsLoaded { get { return m_Loader != null; } }
        internal AddInCollection Collection { get; set; }

        /// <summary>Loads the add-in into the bound domain and creates and initialises its entry points there.</summary>
        public void Load(AppDomainBinding binding)
        {
            Type loaderType = typeof(AddInLoader);
            // by file: the domain's application base need not hold the runtime
            m_Loader = (AddInLoader)binding.AppDomain.CreateInstanceFromAndUnwrap(loaderType.Assembly.Location, loaderType.FullName);
            m_Binding = binding;
            binding.AddInLoaded();
            RemoteCall.EnsureResolvable(Path);
            IHostItemProviderContract provider = Collection == null || Collection.Context == null ? null : Collection.Context.HostItemProvider;
            m_EntryPoints = m_Loader.Load(Path, new HostContext(provider));
        }

        /// <summary>Loads the add-in into this domain.</summary>
        public void Load(string addInPath)
        {
            Load(new AppDomainBinding(AppDomain.CurrentDomain));
        }

        public IEntryPointContract[] GetEntryPoints() { return m_EntryPoints; }

        public void Unload(int timeout)
        {
            if (m_Loader == null) return;
            foreach (IEntryPointContract e in m_EntryPoints)
                try { e.OnShutdown(); } catch (Exception) { }
            m_EntryPoints = new IEntryPointContract[0];
            m_Loader = null;
            AppDomainBinding b = m_Binding;
            m_Binding = null;
            if (b != null && b.AppDomain != AppDomain.CurrentDomain) b.AddInUnloaded();
        }
    }

    public class AddInCollection : Collection<AddIn>
    {
        internal Context Context { get; set; }
        protected override void InsertItem(int index, AddIn item) { item.Collection = this; base.InsertItem(index, item); }
    }

    /// <summary>The host side of a set of add-ins: their collections and the host item provider they reach the host through.</summary>
    public class Context : Collection<AddInCollection>
    {
        public Context(string name, IHostItemProviderContract hostItemProvider) { Name = name; HostItemProvider = hostItemProvider; }
        public Context(string name, IHostItemProviderContract hostItemProvider, Evidence evidence) : this(name, hostItemProvider) { }
        public string Name { get; private set; }
        public IHostItemProviderContract HostItemProvider { get; private set; }
        protected override void InsertItem(int index, AddInCollection item) { item.Context = this; base.InsertItem(index, item); }
    }

    /// <summary>The host context handed to an entry point: serves the host item provider.</summary>
    internal sealed class HostContext : MarshalByRefObject, IServiceProviderContract
    {
        readonly IHostItemProviderContract m_Provider;
        int m_NextToken;
        public HostContext(IHostItemProviderContract provider) { m_Provider = provider; }
        public override object InitializeLifetimeService() { return null; }
        public IContract QueryService(string serviceIdentifier, string serviceContractIdentifier)
        {
            return serviceContractIdentifier == typeof(IHostItemProviderContract).AssemblyQualifiedName ? m_Provider : null;
        }
        public IContract QueryContract(string contractIdentifier) { return contractIdentifier == typeof(IServiceProviderContract).AssemblyQualifiedName ? this : null; }
        public int GetRemoteHashCode() { return GetHashCode(); }
        public bool RemoteEquals(IContract contract) { return ReferenceEquals(contract, this); }
        public string RemoteToString() { return ToString(); }
        public int AcquireLifetimeToken() { return ++m_NextToken; }
        public void RevokeLifetimeToken(int token) { }
    }

    internal sealed class RemoteArgumentArray : MarshalByRefObject, IRemoteArgumentArrayContract
    {
        readonly RemoteArgument[] m_Items;
        public RemoteArgumentArray(params RemoteArgument[] items) { m_Items = items; }
        public RemoteArgument GetItem(int index) { return m_Items[index]; }
        public void SetItem(int index, RemoteArgument value) { m_Items[index] = value; }
        public int GetCount() { return m_Items.Length; }
        public IRemoteArgumentEnumeratorContract GetEnumeratorContract() { throw new NotSupportedException("Enumerating the arguments is not part of this stand-in."); }
        public IContract QueryContract(string contractIdentifier) { return this; }
        public int GetRemoteHashCode() { return GetHashCode(); }
        public bool RemoteEquals(IContract contract) { return ReferenceEquals(contract, this); }
        public string RemoteToString() { return ToString(); }
        public int AcquireLifetimeToken() { return 0; }
        public void RevokeLifetimeToken(int token) { }
    }

    /// <summary>Entry point as the host sees it: a reference into the add-in's domain.</summary>
    internal sealed class EntryPointAdapter : MarshalByRefObject, IEntryPointContract
    {
        readonly IEntryPointContract m_Entry;
        public EntryPointAdapter(IEntryPointContract entry) { m_Entry = entry; }
        public override object InitializeLifetimeService() { return null; }
        public void Initialize() { m_Entry.Initialize(); }
        public void InitializeDataBindings() { m_Entry.InitializeDataBindings(); }
        public void FinishInitialization() { m_Entry.FinishInitialization(); }
        public IRemoteObjectContract GetEntryPointObject() { return m_Entry.GetEntryPointObject(); }
        public void OnShutdown() { m_Entry.OnShutdown(); }
        public IContract QueryContract(string contractIdentifier) { return this; }
        public int GetRemoteHashCode() { return GetHashCode(); }
        public bool RemoteEquals(IContract contract) { return ReferenceEquals(contract, this); }
        public string RemoteToString() { return ToString(); }
        public int AcquireLifetimeToken() { return 0; }
        public void RevokeLifetimeToken(int token) { }
    }

    /// <summary>Runs in the add-in's domain: loads the assembly and creates its entry points.</summary>
    internal sealed class AddInLoader : MarshalByRefObject
    {
        public override object InitializeLifetimeService() { return null; }

        public IEntryPointContract[] Load(string path, IServiceProviderContract hostContext)
        {
            RemoteCall.EnsureResolvable(typeof(AddInLoader).Assembly.Location);
            RemoteCall.EnsureResolvable(path);
            Assembly assembly = Assembly.LoadFrom(path);
            List<IEntryPointContract> entries = new List<IEntryPointContract>();
            foreach (Type t in assembly.GetTypes())
            {
                if (t.IsAbstract || !typeof(IEntryPointContract).IsAssignableFrom(t)) continue;
                ConstructorInfo ctor = t.GetConstructor(BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance, null, new Type[] { typeof(IRemoteArgumentArrayContract) }, null);
                if (ctor == null) continue;
                IEntryPointContract entry;
                try { entry = (IEntryPointContract)ctor.Invoke(new object[] { new RemoteArgumentArray(new RemoteArgument(hostContext)) }); }
                catch (TargetInvocationException e)
                {
                    if (e.InnerException is ArgumentOutOfRangeException) continue;   // an entry point for a host item this context does not serve
                    throw e.InnerException;
                }
                entry.Initialize();
                entry.InitializeDataBindings();
                entry.FinishInitialization();
                entries.Add(new EntryPointAdapter(entry));
            }
            return entries.ToArray();
        }
    }
}

namespace Microsoft.VisualStudio.Tools.Applications.ExternalProcess
{
    /// <summary>The external process the IDE starts an add-in in for debugging; no such process exists here.</summary>
    public class AddInProcess
    {
        public event EventHandler AddInProcessExited;
        public AddInController CreateAddInController() { return new AddInController(); }
        protected void OnExited() { EventHandler h = AddInProcessExited; if (h != null) h(this, EventArgs.Empty); }
    }

    public class AddInController
    {
        public Context CreateContext(string name, Contract.IHostItemProviderContract hostItemProvider, Evidence evidence) { return new Context(name, hostItemProvider, evidence); }
        public AddInCollection CreateAddInCollection() { return new AddInCollection(); }
        public AddIn CreateAddIn(string name, string path, string[] arguments) { return new AddIn(name, path, arguments); }
    }

    public interface IExternalDebugHost
    {
        void OnDebugStarting(string addInPath, AddInProcess addInProcess);
    }
}

namespace Microsoft.VisualStudio.Tools.Applications.DesignTime
{
    /// <summary>What the IDE hands an in-process host plug-in: its DTE and the add-in project.</summary>
    public class HostAdapter
    {
        public HostAdapter(EnvDTE.DTE dte, EnvDTE.Project project) { DTE = dte; Project = project; }
        public EnvDTE.DTE DTE { get; private set; }
        public EnvDTE.Project Project { get; private set; }
        public event EventHandler ProjectClosing;
        public void CloseProject() { EventHandler h = ProjectClosing; if (h != null) h(this, EventArgs.Empty); }
    }

    /// <summary>A plug-in that the IDE loads into its own process.</summary>
    public interface IInProcessHost
    {
        void Initialize(HostAdapter hostAdapter);
        void Shutdown();
    }
}

namespace Microsoft.VisualStudio.Tools.Applications.DesignTime.Interop
{
    public interface IVstaHostAdapter
    {
        void SetDebugInfo(string debuggerPath, string arguments, string workingDirectory);
    }
}

namespace VSTADTEProvider.Interop
{
    public interface IDTEProvider
    {
        EnvDTE.DTE GetDTE(string hostId, int timeout);
    }

    /// <summary>The IDE's DTE provider: there is no script host IDE on this machine.</summary>
    public class VSTADTEProviderClass : IDTEProvider
    {
        public EnvDTE.DTE GetDTE(string hostId, int timeout)
        {
            throw new NotSupportedException("The script host's IDE (" + hostId + ") is not installed here.");
        }
    }
}
