/*
 * Declares a contract for authentication method settings. One main configuration object is loaded
 * and saved as a whole. SearchMethods returns the method codes, and each of those codes keys its
 * own configuration, which can be loaded, saved or deleted.
 */
using System.Data.SqlClient;
using System.Collections;
using System.Collections.Generic;


using Newtonsoft.Json;

using TorroVan.Messages;

namespace TorroVan.Services
{
    public interface IAuthenticationMethodService : IService
    {
		MAuthenticationMethodConfigurationMain LoadMainConfiguration();
		void SaveMainConfiguration(MAuthenticationMethodConfigurationMain configuration);
		IList<MCode> SearchMethods();
		/// <summary>
		/// Returns a list of configurations, although SaveMethodConfiguration takes a single one
		/// for the same method code.
		/// </summary>
		IList<MAuthenticationMethodConfigurationBase> LoadMethodConfiguration(MCode method);
		void SaveMethodConfiguration(MCode method, MAuthenticationMethodConfigurationBase authenticationMethod);
		void DeleteMethodConfiguration(MCode method);
	}
}
