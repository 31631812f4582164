/*
 * Proxy for an add-in manager reached through an add-in contract: every method and property
 * forwards by reflection to the matching member of the IAddInManager interface on the remote
 * object's type. The constructor queries the contract, wraps it in a RemoteObject and resolves
 * RemoteType. Members are then looked up lazily, cached in one field each, and invoked with this
 * proxy as the target. Methods with ref parameters copy the updated slot of the argument array
 * back to the caller. The finalizer drops all caches and disposes the wrapped RemoteObject.
 */
using Microsoft.VisualStudio.Tools.Applications;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Reflection;

namespace Zendelor.AddIn.AddInManager
{
	[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
	public class IAddInManagerClass : IProxy, IAddInManager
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
				// Set once: assignments after the first non-null value are ignored.
				if (this.remoteType == null)
				{
					this.remoteType = value;
					// When the given type is not the interface itself, the interface of that name
					// is taken from the types it implements, so later GetMethod and GetProperty
					// calls search the interface's members.
					if (string.CompareOrdinal(this.remoteType.FullName, "Zendelor.AddIn.AddInManager.IAddInManager") != 0)
					{
						this.remoteType = this.remoteType.GetInterface("Zendelor.AddIn.AddInManager.IAddInManager");
					}
				}
			}
		}

		/// <summary>
		/// Runs when the object is collected; any exception raised while cleaning up is caught and
		/// written to trace output rather than propagated out of the finalizer.
		/// </summary>
		~IAddInManagerClass() 
		{	
			try
			{
				// All fifteen cache fields are cleared here; a member added to this class with its
				// own cache field belongs in this list too.
				this.__vstaCacheConnect0 = null;
				this.__vstaCacheDisconnect1 = null;
				this.__vstaCacheExistsDataEvent2 = null;
				this.__vstaCacheFireDataEvent3 = null;
				this.__vstaCacheGetConstraints4 = null;
				this.__vstaCacheExistsConstraint5 = null;
				this.__vstaCacheFireConstraint6 = null;
				this.__vstaCacheExistsComponentEvent7 = null;
				this.__vstaCacheFireComponentEvent8 = null;
				this.__vstaCacheLoadAddInsForComponentRole9 = null;
				this.__vstaCacheUnloadAddInsForComponentRole10 = null;
				this.__vstaCacheCleanUp11 = null;
				this.__vstaCacheUnloadAllAddIns12 = null;
				this.__vstaCacheVersion13 = null;
				this.__vstaCacheStorageManager14 = null;

				// Dispose runs before the field is nulled; if the constructor threw
				// ArgumentNullException, remoteObject is still null, so Dispose throws
				// NullReferenceException and the catch below reports it.
				this.remoteObject.Dispose();	this.remoteObject = null; 
				this.remoteType = null; 
			}
			catch (Exception ex)
			{
				// Only the exception message is traced, not the stack trace.
				Trace.WriteLine("Error in Destructor of IAddInManagerClass: " + ex.Message);
			}
		}

		System.AddIn.Contract.IContract Microsoft.VisualStudio.Tools.Applications.IProxy.Contract
		{
			get
			{
				// Forwards to the contract held by the wrapped RemoteObject, read through the
				// overridable RemoteObject property.
				return ((IProxy)this.RemoteObject).Contract;
			}
		}

		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public IAddInManagerClass(System.AddIn.Contract.IContract contract, TypeInfrastructureManager typeInfrastructureManager)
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
			// Asks the contract for its IRemoteObjectContract by assembly-qualified name and casts
			// the result directly, so a non-null contract of another type makes this cast throw
			// InvalidCastException.
			System.AddIn.Contract.Automation.IRemoteObjectContract remoteObject = (System.AddIn.Contract.Automation.IRemoteObjectContract)contract.QueryContract(typeof(System.AddIn.Contract.Automation.IRemoteObjectContract).AssemblyQualifiedName);
			// Clearing the field lets the set-once RemoteType setter take the value resolved
			// below.
			this.remoteType = null;
			this.RemoteObject = new RemoteObject(remoteObject, typeInfrastructureManager);
			// Must follow the RemoteObject assignment, because the type is read from the newly
			// created wrapper.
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

		private MemberInfo __vstaCacheVersion13;

		public string Version
		{
			get
			{
				object[] args = new object[] { };
				// The first read looks up the string-typed, parameterless Version property on the
				// resolved interface and caches it; later reads reuse the cached PropertyInfo.
				if (this.__vstaCacheVersion13 == null)
				{
					this.__vstaCacheVersion13 = this.remoteType.GetProperty("Version", BindingFlags.GetProperty | BindingFlags.Public | BindingFlags.Instance, null, typeof(string), new Type[] { }, null);
				}
				return (string)((PropertyInfo)(this.__vstaCacheVersion13)).GetValue(this, args);
			}
		}

		private MemberInfo __vstaCacheStorageManager14;

		public IStorageManager StorageManager
		{
			get
			{
				object[] args = new object[] { };
				if (this.__vstaCacheStorageManager14 == null)
				{
					// Same lazy lookup, matching the property by name and by its IStorageManager
					// type.
					this.__vstaCacheStorageManager14 = this.remoteType.GetProperty("StorageManager", BindingFlags.GetProperty | BindingFlags.Public | BindingFlags.Instance, null, typeof(IStorageManager), new Type[] { }, null);
				}
				return (IStorageManager)((PropertyInfo)(this.__vstaCacheStorageManager14)).GetValue(this, args);
			}
		}

		private MemberInfo __vstaCacheConnect0;

		public void Connect(object Controller)
		{
			object[] args = new object[] { Controller };
			// The method is matched by name and by a single object parameter; the cached
			// MethodInfo is reused on later calls.
			if (this.__vstaCacheConnect0 == null)
			{
				this.__vstaCacheConnect0 = this.remoteType.GetMethod("Connect", BindingFlags.InvokeMethod | BindingFlags.Public | BindingFlags.Instance, null, new Type[] { typeof(object) }, null);
			}
			((MethodInfo)(this.__vstaCacheConnect0)).Invoke(this, args);
		}

		private MemberInfo __vstaCacheDisconnect1;

		public void Disconnect()
		{
			object[] args = new object[] { };
			if (this.__vstaCacheDisconnect1 == null)
			{
				// The empty Type array restricts the match to an overload with no parameters.
				this.__vstaCacheDisconnect1 = this.remoteType.GetMethod("Disconnect", BindingFlags.InvokeMethod | BindingFlags.Public | BindingFlags.Instance, null, new Type[] { }, null);
			}
			((MethodInfo)(this.__vstaCacheDisconnect1)).Invoke(this, args);
		}

		private MemberInfo __vstaCacheExistsDataEvent2;

		public bool ExistsDataEvent(EDataHandlerType HandlerType, string EventName, string Identifier)
		{
			object[] args = new object[] { HandlerType, EventName, Identifier };
			if (this.__vstaCacheExistsDataEvent2 == null)
			{
				this.__vstaCacheExistsDataEvent2 = this.remoteType.GetMethod("ExistsDataEvent", BindingFlags.InvokeMethod | BindingFlags.Public | BindingFlags.Instance, null, new Type[] { typeof(EDataHandlerType), typeof(string), typeof(string) }, null);
			}
			return (bool)((MethodInfo)(this.__vstaCacheExistsDataEvent2)).Invoke(this, args);
		}

		private MemberInfo __vstaCacheFireDataEvent3;

		public object FireDataEvent(EDataHandlerType HandlerType, string EventName, string Identifier, ref object[] Parameters, bool PreviousHandlerCalled, object PreviousHandlerResult)
		{
			// Parameters sits at index 3 of args, after HandlerType (0), EventName (1) and
			// Identifier (2).
			object[] args = new object[] { HandlerType, EventName, Identifier, Parameters, PreviousHandlerCalled, PreviousHandlerResult };
			if (this.__vstaCacheFireDataEvent3 == null)
			{
				// The signature lists object[] as a by-ref type so the lookup matches the ref
				// parameter; a plain typeof(object[]) would not match it.
				this.__vstaCacheFireDataEvent3 = this.remoteType.GetMethod("FireDataEvent", BindingFlags.InvokeMethod | BindingFlags.Public | BindingFlags.Instance, null, new Type[] { typeof(EDataHandlerType), typeof(string), typeof(string), typeof(object[]).MakeByRefType(), typeof(bool), typeof(object) }, null);
			}
			object returnValue = ((MethodInfo)this.__vstaCacheFireDataEvent3).Invoke(this, args);
			// Reflection writes the final value of a by-ref argument back into the args array, so
			// reading args[3] hands the remote side's array to the caller.
			Parameters = (object[])args[3];
			return returnValue;
		}

		private MemberInfo __vstaCacheGetConstraints4;

		public ConstraintInfoList GetConstraints(string DocumentName)
		{
			// For example, GetConstraints("Doc1") passes args {"Doc1"} and casts the returned
			// object to ConstraintInfoList.
			object[] args = new object[] { DocumentName };
			if (this.__vstaCacheGetConstraints4 == null)
			{
				this.__vstaCacheGetConstraints4 = this.remoteType.GetMethod("GetConstraints", BindingFlags.InvokeMethod | BindingFlags.Public | BindingFlags.Instance, null, new Type[] { typeof(string) }, null);
			}
			return (ConstraintInfoList)((MethodInfo)(this.__vstaCacheGetConstraints4)).Invoke(this, args);
		}

		private MemberInfo __vstaCacheExistsConstraint5;

		public bool ExistsConstraint(string DocumentName, string ConstraintName)
		{
			object[] args = new object[] { DocumentName, ConstraintName };
			if (this.__vstaCacheExistsConstraint5 == null)
			{
				// Matched by name and two string parameters, in the order DocumentName,
				// ConstraintName.
				this.__vstaCacheExistsConstraint5 = this.remoteType.GetMethod("ExistsConstraint", BindingFlags.InvokeMethod | BindingFlags.Public | BindingFlags.Instance, null, new Type[] { typeof(string), typeof(string) }, null);
			}
			return (bool)((MethodInfo)(this.__vstaCacheExistsConstraint5)).Invoke(this, args);
		}

		private MemberInfo __vstaCacheFireConstraint6;

		public EConstraintReturnValue FireConstraint(string DocumentName, string ConstraintName, object Result, ref object[] Parameters)
		{
			// Parameters is again at index 3, after DocumentName, ConstraintName and Result, and
			// is copied back once the call returns.
			object[] args = new object[] { DocumentName, ConstraintName, Result, Parameters };
			if (this.__vstaCacheFireConstraint6 == null)
			{
				// Only the last parameter is by-ref; Result is matched as a plain object.
				this.__vstaCacheFireConstraint6 = this.remoteType.GetMethod("FireConstraint", BindingFlags.InvokeMethod | BindingFlags.Public | BindingFlags.Instance, null, new Type[] { typeof(string), typeof(string), typeof(object), typeof(object[]).MakeByRefType() }, null);
			}
			// The boxed result is unboxed to EConstraintReturnValue.
			EConstraintReturnValue returnValue = (EConstraintReturnValue)((MethodInfo)(this.__vstaCacheFireConstraint6)).Invoke(this, args);
			Parameters = (object[])args[3];
			return returnValue;
		}

		private MemberInfo __vstaCacheExistsComponentEvent7;

		public bool ExistsComponentEvent(EComponentHandlerType HandlerType, string EventName, int ClientID)
		{
			// ClientID is boxed as int, matching the typeof(int) in the lookup signature.
			object[] args = new object[] { HandlerType, EventName, ClientID };
			if (this.__vstaCacheExistsComponentEvent7 == null)
			{
				this.__vstaCacheExistsComponentEvent7 = this.remoteType.GetMethod("ExistsComponentEvent", BindingFlags.InvokeMethod | BindingFlags.Public | BindingFlags.Instance, null, new Type[] { typeof(EComponentHandlerType), typeof(string), typeof(int) }, null);
			}
			return (bool)((MethodInfo)(this.__vstaCacheExistsComponentEvent7)).Invoke(this, args);
		}

		private MemberInfo __vstaCacheFireComponentEvent8;

		public object FireComponentEvent(EComponentHandlerType HandlerType, string EventName, int ClientID, ref object[] Parameters, bool PreviousHandlerCalled, object PreviousHandlerResult)
		{
			// Same layout as FireDataEvent, except that index 2 holds the int ClientID instead of
			// a string identifier.
			object[] args = new object[] { HandlerType, EventName, ClientID, Parameters, PreviousHandlerCalled, PreviousHandlerResult };
			if (this.__vstaCacheFireComponentEvent8 == null)
			{
				this.__vstaCacheFireComponentEvent8 = this.remoteType.GetMethod("FireComponentEvent", BindingFlags.InvokeMethod | BindingFlags.Public | BindingFlags.Instance, null, new Type[] { typeof(EComponentHandlerType), typeof(string), typeof(int), typeof(object[]).MakeByRefType(), typeof(bool), typeof(object) }, null);
			}
			object returnValue = ((MethodInfo)this.__vstaCacheFireComponentEvent8).Invoke(this, args);
			// Copies back the by-ref Parameters from index 3, as in FireDataEvent.
			Parameters = (object[])args[3];
			return returnValue;
		}

		private MemberInfo __vstaCacheLoadAddInsForComponentRole9;

		public void LoadAddInsForComponentRole(EAddInType AddInType, string RoleName, int ClientID)
		{
			// Loading and unloading for a component role use the same (EAddInType, string, int)
			// signature and differ only in the remote method name.
			object[] args = new object[] { AddInType, RoleName, ClientID };
			if (this.__vstaCacheLoadAddInsForComponentRole9 == null)
			{
				this.__vstaCacheLoadAddInsForComponentRole9 = this.remoteType.GetMethod("LoadAddInsForComponentRole", BindingFlags.InvokeMethod | BindingFlags.Public | BindingFlags.Instance, null, new Type[] { typeof(EAddInType), typeof(string), typeof(int) }, null);
			}
			((MethodInfo)(this.__vstaCacheLoadAddInsForComponentRole9)).Invoke(this, args);
		}

		private MemberInfo __vstaCacheUnloadAddInsForComponentRole10;

		public void UnloadAddInsForComponentRole(EAddInType AddInType, string RoleName, int ClientID)
		{
			object[] args = new object[] { AddInType, RoleName, ClientID };
			if (this.__vstaCacheUnloadAddInsForComponentRole10 == null)
			{
				this.__vstaCacheUnloadAddInsForComponentRole10 = this.remoteType.GetMethod("UnloadAddInsForComponentRole", BindingFlags.InvokeMethod | BindingFlags.Public | BindingFlags.Instance, null, new Type[] { typeof(EAddInType), typeof(string), typeof(int) }, null);
			}
			((MethodInfo)(this.__vstaCacheUnloadAddInsForComponentRole10)).Invoke(this, args);
		}

		private MemberInfo __vstaCacheCleanUp11;

		public void CleanUp()
		{
			object[] args = new object[] { };
			if (this.__vstaCacheCleanUp11 == null)
			{
				// Parameterless lookup, cached like the others.
				this.__vstaCacheCleanUp11 = this.remoteType.GetMethod("CleanUp", BindingFlags.InvokeMethod | BindingFlags.Public | BindingFlags.Instance, null, new Type[] { }, null);
			}
			((MethodInfo)(this.__vstaCacheCleanUp11)).Invoke(this, args);
		}

		private MemberInfo __vstaCacheUnloadAllAddIns12;

		public void UnloadAllAddIns()
		{
			object[] args = new object[] { };
			if (this.__vstaCacheUnloadAllAddIns12 == null)
			{
				// Parameterless lookup; the call returns nothing, so the Invoke result is
				// discarded.
				this.__vstaCacheUnloadAllAddIns12 = this.remoteType.GetMethod("UnloadAllAddIns", BindingFlags.InvokeMethod | BindingFlags.Public | BindingFlags.Instance, null, new Type[] { }, null);
			}
			((MethodInfo)(this.__vstaCacheUnloadAllAddIns12)).Invoke(this, args);
		}
	}
}
