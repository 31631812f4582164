/*
 * Forwards each authentication-method configuration call unchanged to the wrapped
 * IAuthenticationMethodService, with no caching.
 */
using System.Collections;
using System.Collections.Generic;
using TorroVan.LowLevel;
using TorroVan.Messages;

namespace TorroVan.Services.Cache
{
	public class PresentationAuthenticationMethodService : IAuthenticationMethodService
	{
		private IAuthenticationMethodService authenticationMethodService;

		public PresentationAuthenticationMethodService(IAuthenticationMethodService authenticationMethodService)
		{
			this.authenticationMethodService = authenticationMethodService;
		}
		/// <summary>
		/// Every member is an explicit interface implementation. They can only be called through an
		/// IAuthenticationMethodService reference, not through a
		/// PresentationAuthenticationMethodService variable.
		/// </summary>
		MAuthenticationMethodConfigurationMain IAuthenticationMethodService.LoadMainConfiguration()
		{			return authenticationMethodService.LoadMainConfiguration();
		}
		void IAuthenticationMethodService.SaveMainConfiguration(MAuthenticationMethodConfigurationMain configuration)
		{		authenticationMethodService.SaveMainConfiguration(configuration);
		}
		IList<MCode> IAuthenticationMethodService.SearchMethods()
		{			return authenticationMethodService.SearchMethods();
		}
		IList<MAuthenticationMethodConfigurationBase> IAuthenticationMethodService.LoadMethodConfiguration(MCode method)
		{			return authenticationMethodService.LoadMethodConfiguration(method);
		}
		/// <summary>
		/// Save and delete of a method configuration go straight through. There is no cache here to
		/// keep in step.
		/// </summary>
		void IAuthenticationMethodService.SaveMethodConfiguration(MCode method, MAuthenticationMethodConfigurationBase authenticationMethod)
		{		authenticationMethodService.SaveMethodConfiguration(method, authenticationMethod);
		}
		void IAuthenticationMethodService.DeleteMethodConfiguration(MCode method)
		{		authenticationMethodService.DeleteMethodConfiguration(method);
		}
	}
}
