/*
 * Proxy that reads Constraints and Name of a remote object through the IDocumentInfo interface on
 * its type, whereas DocumentInfo resolves against a class in the base-type chain. The constructor
 * wraps the contract's IRemoteObjectContract in a RemoteObject and resolves the interface type.
 * Each property getter then finds its property there once, caches it, and reads it with this proxy
 * as the target.
 */
using Microsoft.VisualStudio.Tools.Applications;
using System;
using System.ComponentModel;
using System.Reflection;

namespace Zendelor.AddIn.AddInManager
{
	[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
	public class IDocumentInfoClass : IProxy, IDocumentInfo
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
				// Set once: later assignments are ignored while a type is held.
				if (this.remoteType == null)
				{
					this.remoteType = value;
					// When the runtime type is not the interface, GetInterface searches the
					// interfaces it implements by full name.
					if (string.CompareOrdinal(this.remoteType.FullName, "Zendelor.AddIn.AddInManager.IDocumentInfo") != 0)
					{
						this.remoteType = this.remoteType.GetInterface("Zendelor.AddIn.AddInManager.IDocumentInfo");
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
		public IDocumentInfoClass(System.AddIn.Contract.IContract contract, TypeInfrastructureManager typeInfrastructureManager)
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
			// Clearing the field lets the set-once RemoteType setter take the value on the next
			// line but one.
			this.remoteType = null;
			this.RemoteObject = new RemoteObject(remoteObject, typeInfrastructureManager);
			// Must come after the RemoteObject assignment, since the type is read from the new
			// wrapper.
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

		private MemberInfo __vstaCacheConstraints0;

		public ConstraintInfoList Constraints
		{
			get
			{
				object[] args = new object[] { };
				// Looked up by name and ConstraintInfoList type on the first read only, then
				// reused.
				if (this.__vstaCacheConstraints0 == null)
				{
					this.__vstaCacheConstraints0 = this.remoteType.GetProperty("Constraints", BindingFlags.GetProperty | BindingFlags.Public | BindingFlags.Instance, null, typeof(ConstraintInfoList), new Type[] { }, null);
				}
				return (ConstraintInfoList)((PropertyInfo)(this.__vstaCacheConstraints0)).GetValue(this, args);
			}
		}

		private MemberInfo __vstaCacheName1;

		public string Name
		{
			get
			{
				object[] args = new object[] { };
				// Same lazy lookup for the string Name property, cached in its own field.
				if (this.__vstaCacheName1 == null)
				{
					this.__vstaCacheName1 = this.remoteType.GetProperty("Name", BindingFlags.GetProperty | BindingFlags.Public | BindingFlags.Instance, null, typeof(string), new Type[] { }, null);
				}
				return (string)((PropertyInfo)(this.__vstaCacheName1)).GetValue(this, args);
			}
		}
	}
}
