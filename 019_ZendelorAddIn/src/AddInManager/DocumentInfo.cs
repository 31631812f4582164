/*
 * Wraps a remote object reached through an add-in contract and exposes its Name and Constraints by
 * reflection against a resolved remote type. The constructor asks the contract for an
 * IRemoteObjectContract, wraps it with the type infrastructure manager, and then resolves
 * RemoteType. Each property then finds its member on that type once, caches it, and reads it with
 * this proxy as the target.
 */
using Microsoft.VisualStudio.Tools.Applications;
using System;
using System.ComponentModel;
using System.Reflection;

namespace Zendelor.AddIn.AddInManager
{
	public class DocumentInfo : IProxy, IDocumentInfo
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
				// The type is fixed once: later assignments are ignored while remoteType holds a
				// value.
				if (this.remoteType == null)
				{
					this.remoteType = value;
					// Walks up the base-type chain until the full name matches this class, so the
					// type given must be this class or derive from it; for a type two levels
					// below, two BaseType steps are taken.
					while (string.CompareOrdinal(this.remoteType.FullName, "Zendelor.AddIn.AddInManager.DocumentInfo") != 0)
					{
						this.remoteType = this.remoteType.BaseType;
					}
				}
			}
		}

		System.AddIn.Contract.IContract Microsoft.VisualStudio.Tools.Applications.IProxy.Contract
		{
			get
			{
				return ((IProxy)this.RemoteObject).Contract;
			}
		}

		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public DocumentInfo(System.AddIn.Contract.IContract contract, TypeInfrastructureManager typeInfrastructureManager)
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
			// Clearing the field first lets the set-once RemoteType setter accept the type
			// assigned two lines below.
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

		private MemberInfo __vstaCacheName6;

		public string Name
		{
			get
			{
				object[] args = new object[] { };
				// The PropertyInfo is looked up only on the first read and reused afterwards; the
				// empty args array means the property takes no index.
				if (this.__vstaCacheName6 == null)
				{
					this.__vstaCacheName6 = this.remoteType.GetProperty("Name", BindingFlags.GetProperty | BindingFlags.Public | BindingFlags.Instance, null, typeof(string), new Type[] { }, null);
				}
				return (string)((PropertyInfo)(this.__vstaCacheName6)).GetValue(this, args);
			}
		}

		private MemberInfo __vstaCacheConstraints7;

		public ConstraintInfoList Constraints
		{
			get
			{
				object[] args = new object[] { };
				// Same lazy lookup, matching the property by name and by its ConstraintInfoList
				// type.
				if (this.__vstaCacheConstraints7 == null)
				{
					this.__vstaCacheConstraints7 = this.remoteType.GetProperty("Constraints", BindingFlags.GetProperty | BindingFlags.Public | BindingFlags.Instance, null, typeof(ConstraintInfoList), new Type[] { }, null);
				}
				return (ConstraintInfoList)((PropertyInfo)(this.__vstaCacheConstraints7)).GetValue(this, args);
			}
		}
	}
}
