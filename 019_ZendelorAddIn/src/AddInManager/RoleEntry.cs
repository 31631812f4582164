/*
 * Proxy for a remote role entry whose Name can be read and written through reflection on the
 * RoleEntry class found in the remote object's base-type chain. Construction wraps the contract's
 * IRemoteObjectContract and resolves that class once. Both Name accessors then share one cached
 * PropertyInfo.
 */
using Microsoft.VisualStudio.Tools.Applications;
using System;
using System.ComponentModel;
using System.Reflection;

namespace Zendelor.AddIn.AddInManager
{
	public class RoleEntry : IProxy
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
				// The type is fixed once; later assignments are ignored.
				if (this.remoteType == null)
				{
					this.remoteType = value;
					// Steps up through BaseType until the full name matches RoleEntry, so the type
					// given must be RoleEntry or derive from it.
					while (string.CompareOrdinal(this.remoteType.FullName, "Zendelor.AddIn.AddInManager.RoleEntry") != 0)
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
		public RoleEntry(System.AddIn.Contract.IContract contract, TypeInfrastructureManager typeInfrastructureManager)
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
			// Cleared so the set-once setter accepts the type assigned below.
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

		private MemberInfo __vstaCacheName0;

		public string Name
		{
			set
			{
				object[] args = new object[] { };
				// Whichever accessor runs first fills the shared cache field; the other reuses
				// that PropertyInfo without its own lookup.
				if (this.__vstaCacheName0 == null)
				{
					this.__vstaCacheName0 = this.remoteType.GetProperty("Name", BindingFlags.SetProperty | BindingFlags.Public | BindingFlags.Instance, null, typeof(string), new Type[] { }, null);
				}
				((PropertyInfo)(this.__vstaCacheName0)).SetValue(this, value, args);
			}
			get
			{
				object[] args = new object[] { };
				// The empty index arrays in both accessors mark Name as a non-indexed property for
				// GetValue and SetValue.
				if (this.__vstaCacheName0 == null)
				{
					this.__vstaCacheName0 = this.remoteType.GetProperty("Name", BindingFlags.GetProperty | BindingFlags.Public | BindingFlags.Instance, null, typeof(string), new Type[] { }, null);
				}
				return (string)((PropertyInfo)(this.__vstaCacheName0)).GetValue(this, args);
			}
		}
	}
}
