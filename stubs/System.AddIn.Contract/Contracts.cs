// Stand-in for System.AddIn.Contract (absent from Mono 6.8): the contract interfaces and the argument struct that the
// script host's runtime and the add-in proxies call.
using System;

namespace System.AddIn.Contract
{
    public interface IContract
    {
        IContract QueryContract(string contractIdentifier);
        int GetRemoteHashCode();
        bool RemoteEquals(IContract contract);
        string RemoteToString();
        int AcquireLifetimeToken();
        void RevokeLifetimeToken(int token);
    }

    public interface IServiceProviderContract : IContract
    {
        IContract QueryService(string serviceIdentifier, string serviceContractIdentifier);
    }

    public enum RemoteArgumentKind { Missing, Intrinsic, IntrinsicArray, Contract }

    /// <summary>One argument crossing the boundary; here only the contract form is used.</summary>
    [Serializable]
    public struct RemoteArgument
    {
        IContract m_Contract;
        bool m_IsByRef;

        public RemoteArgument(IContract value) : this(value, false) { }
        public RemoteArgument(IContract value, bool isByRef) { m_Contract = value; m_IsByRef = isByRef; }

        public IContract ContractValue { get { return m_Contract; } set { m_Contract = value; } }
        public bool IsByRef { get { return m_IsByRef; } set { m_IsByRef = value; } }
        /// <summary>
        /// The kind follows from the contract alone, so Intrinsic and IntrinsicArray never come up:
        /// unlike the library's RemoteArgument, this struct has no intrinsic or array values,
        /// IntrinsicValue or TypeCode.
        /// </summary>
        public RemoteArgumentKind RemoteArgumentKind { get { return m_Contract == null ? RemoteArgumentKind.Missing : RemoteArgumentKind.Contract; } }
    }
}

namespace System.AddIn.Contract.Automation
{
    public interface IRemoteTypeContract : IContract { }

    public interface IRemoteObjectContract : IContract
    {
        IRemoteTypeContract GetRemoteType();
        RemoteArgument RemoteCast(string canonicalName);
    }
}

namespace System.AddIn.Contract.Collections
{
    public interface IRemoteArgumentEnumerableContract : IContract
    {
        IRemoteArgumentEnumeratorContract GetEnumeratorContract();
    }

    public interface IRemoteArgumentEnumeratorContract : IContract
    {
        RemoteArgument GetCurrent();
        bool MoveNext();
        void Reset();
    }

    public interface IRemoteArgumentCollectionContract : IRemoteArgumentEnumerableContract
    {
        int GetCount();
    }

    public interface IRemoteArgumentArrayContract : IRemoteArgumentCollectionContract
    {
        RemoteArgument GetItem(int index);
        void SetItem(int index, RemoteArgument value);
    }
}
