namespace Zendelor.AddIn
{
   using System;
   using System.AddIn.Contract;
   using System.AddIn.Contract.Automation;
   using System.Runtime.Remoting;
   using Microsoft.VisualStudio.Tools.Applications;
   using Microsoft.VisualStudio.Tools.Applications.Contract;

   /// <summary>
   /// Serves host objects to add-ins through the VSTA host item provider contract. It can give out
   /// only the one application object it was created with.
   /// </summary>
   [System.Runtime.InteropServices.ComVisible(false)]
   class AddInHostItemProvider : ContractAdapterBase, IHostItemProviderContract
   {
      private BaseApplication application;

      public AddInHostItemProvider(BaseApplication application, TypeInfrastructureManager typeInfrastructureManager)
         : base(typeInfrastructureManager)
      {
         this.application = application;
      }

      // Provides a contract reference. 
      protected override IContract QueryContract(string contractId)
      {
         // Contract ids are compared ordinally against the assembly-qualified name; any other id
         // is passed on to the base adapter.
         if (string.Compare(contractId, typeof(IHostItemProviderContract).AssemblyQualifiedName, StringComparison.Ordinal) == 0)
         {
            return this;
         }

         return base.QueryContract(contractId);
      }

      protected override string RemoteToString()
      {
         return this.ToString();
      }

      protected override int GetRemoteHashCode()
      {
         return this.GetHashCode();
      }

      protected override bool RemoteEquals(IContract contract)
      {
         // A null contract never compares equal.
         if (contract == null)
         {
            return false;
         }

         // If this object is not a remoting object, then it's a local object
         // and we want to call Equals on the contractHandle object and not on this object

         if (!RemotingServices.IsObjectOutOfAppDomain(contract))
         {
            // A local contract that is not this type becomes null here, and Equals(null) then
            // returns false.
            AddInHostItemProvider contractHandle = contract as AddInHostItemProvider;
            return this.Equals(contractHandle);
         }
         // Contracts from another application domain are always treated as unequal, even if they
         // refer to this provider.
         return false;
      }

      ///
      /// Since we are an out-of-process Host we need to return 
      /// a reference to our wrapped Host object
      /// 
      public IRemoteObjectContract GetHostObject(string objectType, string cookie)
      {
         // Only an exact, case-sensitive match on the full name of the application's runtime type
         // is served; derived or base type names do not match.
         if (0 == string.Compare(objectType, application.GetType().FullName, StringComparison.Ordinal))
         {
            // A new adapter is made on every call and uses this provider's type infrastructure
            // manager, so the application's types must be registered in it.
            return new RemoteObjectAdapter(this.application.GetType(), this.application, this.TypeInfrastructureManager);
         }

         // If we don't know the requested Type, throw ArgumentOutOfRangeException
         throw new ArgumentOutOfRangeException();
      }
   }
}
