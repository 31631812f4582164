/*
 * Builds and caches service objects over one Connection. The constructor opens the connection and
 * logs in only when login, password, database and language are all given. GetService then maps a
 * service interface name to a Proprietary class by string rewriting and creates it through
 * reflection, keeping one instance per interface name. GetCacheService keeps a second dictionary
 * where the proprietary object may be wrapped in a Cache.Presentation class. The two dictionaries
 * are independent, and clearing the cache leaves the plain instances in place.
 */
using System;
using System.Collections.Generic;
using TorroVan.LowLevel;

namespace TorroVan.Services.Proprietary
{
	internal class HttpServiceFactory : IServiceFactory
	{
		/// <summary>
		/// Reports only whether a login call was made and returned; it does not query the
		/// connection.
		/// </summary>
		public bool IsConnected { get { return isConnected; } }
		
		/// <summary>
		/// Returns null when not connected, even though a connection object was created by the
		/// constructor.
		/// </summary>
		public SessionInformation Session { get { if (!isConnected) return null; return connection.GetSessionInformation(); } }
		
		public Connection Connection { get { if (!isConnected) return null; else return connection; } }
		
		/// <summary>
		/// Plain services from GetService, keyed by the interface's simple name, so two interfaces
		/// with the same name in different namespaces share one slot.
		/// </summary>
		private IDictionary<string, object> instances;
		/// <summary>
		/// Services from GetCacheService, keyed the same way but kept apart from instances, so one
		/// interface can have both a plain and a wrapped object.
		/// </summary>
		private IDictionary<string, object> instancesCache;
		private Connection connection;
		
		private bool isConnected;
		
		public HttpServiceFactory(ConnectionInformations informations, bool sso)
		{
			instances = new Dictionary<string, object>();
			instancesCache = new Dictionary<string, object>();
			
			// The connection is created whether or not credentials are present; without them it
			// exists but isConnected stays false.
			connection = CreateConnection(informations, sso);
			
			if (informations.Login != null && informations.Password != null && informations.DataBase != null && informations.Language != null)
			{
				// The mode is chosen in this order: sso first, then Trusted, then full
				// credentials. If the chosen login throws, the constructor throws and isConnected
				// is never set.
				if (sso)
					connection.LoginFromTicket(informations.DataBase, informations.Login, informations.Password, informations.OnBehalfOf, informations.Language);
				else if (informations.Trusted)
					connection.LoginFromTrustee(informations.DataBase, informations.Login, informations.Password, informations.OnBehalfOf, informations.Language);
				else
					connection.LoginWithFullCredentials(informations.DataBase, informations.Login, informations.Password, informations.OnBehalfOf, informations.Language);
				
				isConnected = true;
			}
			else
				isConnected = false;
		}

		/// <summary>
		/// Same as the first constructor except that the timeout is passed to the ConnectionWeb it
		/// creates.
		/// </summary>
		public HttpServiceFactory(ConnectionInformations informations, int timeout, bool sso)
		{
			instances = new Dictionary<string, object>();
			instancesCache = new Dictionary<string, object>();
			
			connection = CreateConnection(informations, timeout, sso);
			
			if (informations.Login != null && informations.Password != null && informations.DataBase != null && informations.Language != null)
			{
				if (sso)
					connection.LoginFromTicket(informations.DataBase, informations.Login, informations.Password, informations.OnBehalfOf, informations.Language);
				else if (informations.Trusted)
					connection.LoginFromTrustee(informations.DataBase, informations.Login, informations.Password, informations.OnBehalfOf, informations.Language);
				else
					connection.LoginWithFullCredentials(informations.DataBase, informations.Login, informations.Password, informations.OnBehalfOf, informations.Language);
				
				isConnected = true;
			}
			else
				isConnected = false;
		}
		
		public void Disconnect()
		{
			// Only the connection is dropped; both dictionaries are kept, so services already
			// handed out still hold the connection object they were built with.
			isConnected = false;
			
			connection.Close();
			connection = null;
		}
		
		/// <summary>
		/// Lazily creates one instance per interface name and returns the same object on later
		/// calls with that interface.
		/// </summary>
		public S GetService<S>() where S : IService
		{
			Type iface = typeof(S);
			
			if (instances.ContainsKey(iface.Name))
				return (S) instances[iface.Name];
			
			object instance;
			
			// hack for ISecurityService because it needs other services
			if (iface.Name == "ISecurityService")
				instance = new Services.Cache.PresentationSecurityService(connection, GetService<IAccessControlListService>(), GetService<IUserGroupService>(), GetService<IUserService>(), GetService<IDCObjectTypeService>());
			else
			{
				Type ImpIface = GetImplementationFromInterface(iface);
				
				// Relies on every Proprietary class having a constructor that takes one
				// Connection. If Type.GetType found no class, the null type makes CreateInstance
				// throw.
				instance = Activator.CreateInstance(ImpIface, new object[] { connection });
			}
			
			instances.Add(iface.Name, instance);
			return (S) instance;
		}
		
		public S GetCacheService<S>() where S : IService
		{
			Type iface = typeof(S);
			
			if (instancesCache.ContainsKey(iface.Name))
				return (S) instancesCache[iface.Name];
			
			object instance;
			
			// hack for ISecurityService because it needs other services
			if (iface.Name == "ISecurityService")
				instance = new Services.Cache.PresentationSecurityService(connection, GetService<IAccessControlListService>(), GetService<IUserGroupService>(), GetService<IUserService>(), GetService<IDCObjectTypeService>());
			else
			{
				Type CachedImpIface = GetPresentationImplementationFromInterface(iface);
				
				// When no Presentation class exists, the plain proprietary object is cached as it
				// is.
				if (CachedImpIface == null)
					instance = Activator.CreateInstance(GetImplementationFromInterface(iface), new object[] { connection });
				else
				{
					object wrappedCachedClass = Activator.CreateInstance(GetImplementationFromInterface(iface), new object[] { connection });
					// The wrapper's constructor receives the proprietary object as its only
					// argument.
					instance = Activator.CreateInstance(CachedImpIface, new object[] { wrappedCachedClass });
				}
			}
			
			instancesCache.Add(iface.Name, instance);
			return (S) instance;
		}
		
		private static Connection CreateConnection(ConnectionInformations informations, int timeout, bool sso)
		{
			return new ConnectionWeb(informations, timeout, sso);
		}
		
		private static Connection CreateConnection(ConnectionInformations informations, int timeout)
		{
			return new ConnectionWeb(informations, timeout);
		}
		
		private static Connection CreateConnection(ConnectionInformations informations, bool sso)
		{
			return new ConnectionWeb(informations, sso);
		}
		
		private static Connection CreateConnection(ConnectionInformations informations)
		{
			return new ConnectionWeb(informations);
		}

		private static Type GetImplementationFromInterface(Type iface)
		{
			// Drops the leading character and the trailing 7 characters. For IDelegationService
			// (length 18), Substring(1) gives DelegationService, and Remove(10) keeps Delegation.
			// Names shorter than 8 characters make Remove throw.
			string ServiceName = iface.Name.Substring(1).Remove(iface.Name.Length - 8);
			return Type.GetType("TorroVan.Services.Proprietary." + ServiceName + "ProprietaryService");
		}
		
		/// <summary>
		/// Same stripping, for TorroVan.Services.Cache.Presentation{Name}Service; null means no
		/// wrapper exists.
		/// </summary>
		private static Type GetPresentationImplementationFromInterface(Type iface)
		{
			string ServiceName = iface.Name.Substring(1).Remove(iface.Name.Length - 8);
			// Example: IFileSystemService gives
			// TorroVan.Services.Cache.PresentationFileSystemService.
			return Type.GetType("TorroVan.Services.Cache.Presentation" + ServiceName + "Service");
		}

		public S ClearCacheService<S>() where S : IService
		{
			Type iface = typeof(S);
			
			// Remove on a missing key just returns false. A fresh instance is then built at once
			// and returned, so the cache is never left empty for this interface.
			instancesCache.Remove(iface.Name);
			return GetCacheService<S>();
		}

		public void ClearAllCacheService()
		{
			// Empties only the cache dictionary; wrapped services are rebuilt on their next
			// GetCacheService call.
			instancesCache.Clear();
		}
	}
}
