namespace Zendelor.AddIn.AddInManager
{
   using System;
   using System.AddIn.Contract;
   using Microsoft.VisualStudio.Tools.Applications;
   using Microsoft.VisualStudio.Tools.Applications.ProxyServices.Helper;

   /// <summary>
   /// Holds one merged type infrastructure manager shared by all add-in hosting code.
   /// </summary>
   internal static class TIMUtils
   {
      private static TypeInfrastructureManager m_TypeInfrastructureManager;

      #region Public methods

      /// <summary>
      /// Combines the host item types with the base types on first use. If both define a key, the
      /// host item entry wins, since existing keys are never replaced.
      /// </summary>
      public static TypeInfrastructureManager GetTypeInfrastructureManager()
      {
         // Not synchronized; concurrent first calls can merge into the same maps at the same time.
         if (null == TIMUtils.m_TypeInfrastructureManager)
         {
            // This is the same cached instance that CDVSTAHostItemsInitializer returns, so the
            // merge below also adds the base types to that instance.
            TIMUtils.m_TypeInfrastructureManager = CDVSTAHostItemsInitializer.CreateTypeInfrastructureManager();
            TypeInfrastructureManager typeInfrastructureManager = CElteZoInitializer.CreateTypeInfrastructureManager();

            foreach (var entry in typeInfrastructureManager.CanonicalNameToTypeMap)
            {
               // Skipping existing keys prevents Dictionary.Add from throwing when both sources
               // register a name.
               if (!TIMUtils.m_TypeInfrastructureManager.CanonicalNameToTypeMap.ContainsKey(entry.Key))
                  TIMUtils.m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add(entry.Key, entry.Value);
            }

            foreach (var entry in typeInfrastructureManager.TypeToCanonicalNameMap)
            {
               if (!TIMUtils.m_TypeInfrastructureManager.TypeToCanonicalNameMap.ContainsKey(entry.Key))
                  TIMUtils.m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(entry.Key, entry.Value);
            }

            // The alias map is merged as well, even though the host item initializer adds no
            // aliases.
            foreach (var entry in typeInfrastructureManager.TypeAliasMap)
            {
               if (!TIMUtils.m_TypeInfrastructureManager.TypeAliasMap.ContainsKey(entry.Key))
                  TIMUtils.m_TypeInfrastructureManager.TypeAliasMap.Add(entry.Key, entry.Value);
            }
         }

         return TIMUtils.m_TypeInfrastructureManager;
      }

      #endregion

      #region ProxyUnresolved

      /// <summary>
      /// This delegate is invoked when the TIM cannot make sense of an incoming or an outgoing cross app domain reference.
      /// ('ProxyUnresolved' => a statement, which contains some reference to types which are not well-known to the current app domain)
      /// </summary>
      private static Object typeInfrastructureManager_ProxyUnresolved(Object sender,
         ProxyResolveEventArgs e)
      {
         return null;
      }

      #endregion

      #region ProxyResolve

      private static Object typeInfrastructureManager_ProxyResolve(Object sender, ProxyResolveEventArgs e)
      {
         return null;
      }

      #endregion

      #region AdapterResolve

      /// <summary>
      /// This function is called when the current callspace has no Adapter for incoming or
      /// outgoing calls.
      /// 
      /// ('AdapterResolve' => a cross app domain interaction is performed with interfaces or
      /// classes, which are not derived from 'MarshalByRefObject')
      /// </summary>
      private static IContract typeInfrastructureManager_AdapterResolve(Object sender,
            AdapterResolveEventArgs e)
      {
         // If we don't know how to create an adapter, return null.
         return null;
      }

      #endregion
   }
}
