/*
 * Both overloads build an HttpServiceFactory from the connection informations and the sso flag;
 * the second also passes a timeout.
 */
using TorroVan.LowLevel;
using TorroVan.Services.Proprietary;
using TorroVan.Tools;

namespace TorroVan.Services
{
	public class APIFactory
	{
		public static IServiceFactory CreateFactoryFactory(ConnectionInformations informations, bool sso)
		{		return new HttpServiceFactory(informations, sso);
		}
		public static IServiceFactory CreateFactoryFactory(ConnectionInformations informations, int timeout, bool sso)
		{		return new HttpServiceFactory(informations, timeout, sso);
		}
	}
}
