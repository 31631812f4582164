/*
 * Proxy that binds to the IAddInManagerEvents interface of a remote object reached through an
 * add-in contract. It exposes no members beyond the contract, so its work is done in the
 * constructor: wrapping the queried IRemoteObjectContract and resolving RemoteType.
 */
using Microsoft.VisualStudio.Tools.Applications;
using System;
using System.ComponentModel;

namespace Zendelor.AddIn.AddInManager
{
	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	public class IAddInManagerEventsClass : IProxy, IAddInManagerEvents
	{
		private RemoteObject remoteObject;
		private Type remoteType;

		internal Type RemoteType
		{
			get
			{
				return this.remoteType;
			}
			set
			{
				// Only the first non-null assignment takes effect.
				if (this.remoteType == null)
				{
					this.remoteType = value;
					// A type that is not the interface itself is replaced by the interface of that
					// name it implements.
					if (string.CompareOrdinal(this.remoteType.FullName, "Zendelor.AddIn.AddInManager.IAddInManagerEvents") != 0)
					{
						this.remoteType = this.remoteType.GetInterface("Zendelor.AddIn.AddInManager.IAddInManagerEvents");
					}
				}
			}
		}

		System.AddIn.Contract.IContract Microsoft.VisualStudio.Tools.Applications.IProxy.Contract
		{
			get
			{
				// Returns the contract of the wrapped RemoteObject through the overridable
				// property.
				return ((IProxy)this.RemoteObject).Contract;
			}
		}

		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public IAddInManagerEventsClass(System.AddIn.Contract.IContract contract, TypeInfrastructureManager typeInfrastructureManager)
		{
			this.remoteObject = null;
			if (contract == null)
			{
				throw new ArgumentNullException("contract");
			}
			if (typeInfrastructureManager == null)
			{
				throw new ArgumentNullException("typeInfrastructureManager");
			}
			System.AddIn.Contract.Automation.IRemoteObjectContract remoteObject = (System.AddIn.Contract.Automation.IRemoteObjectContract)contract.QueryContract(typeof(System.AddIn.Contract.Automation.IRemoteObjectContract).AssemblyQualifiedName);
			// Cleared so the set-once setter on the following lines accepts the resolved type.
			this.remoteType = null;
			this.RemoteObject = new RemoteObject(remoteObject, typeInfrastructureManager);
			this.RemoteType = this.RemoteObject.GetType();
		}

		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		protected virtual RemoteObject RemoteObject
		{
			get
			{
				return this.remoteObject;
			}
			set
			{
				this.remoteObject = value;
			}
		}
	}
}
