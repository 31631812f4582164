/*
 * Forwards authentication method settings to the static API.AuthenticationMethod methods, each
 * time adding the stored Connection. The main configuration is loaded and saved as a whole.
 * Per-method configurations are keyed by a method code, such as those SearchMethods returns, and
 * can be loaded, saved or deleted.
 */
using System.Collections.Generic;
using TorroVan.LowLevel;
using TorroVan.Messages;
using TorroVan.Services.API;

namespace TorroVan.Services.Proprietary
{
    internal class AuthenticationMethodProprietaryService : IAuthenticationMethodService, IService
    {
        private Connection dcc;
        
        public AuthenticationMethodProprietaryService(Connection dcc)
        {
            this.dcc = dcc;
        }
        public MAuthenticationMethodConfigurationMain LoadMainConfiguration() 
        { 
            return API.AuthenticationMethod.LoadMainConfiguration(dcc);
        }

        public void SaveMainConfiguration(MAuthenticationMethodConfigurationMain configuration) 
        { 
            API.AuthenticationMethod.SaveMainConfiguration(configuration, dcc);
        }

        public IList<MCode> SearchMethods() 
        { 
            return API.AuthenticationMethod.SearchMethods(dcc);
        }

        /// <summary>
        /// The API returns a list of configurations for one method code, while the save call below
        /// takes a single entry.
        /// </summary>
        public IList<MAuthenticationMethodConfigurationBase> LoadMethodConfiguration(MCode method) 
        { 
            return API.AuthenticationMethod.LoadMethodConfiguration(method, dcc);
        }

        public void SaveMethodConfiguration(MCode method, MAuthenticationMethodConfigurationBase authenticationMethod) 
        { 
            API.AuthenticationMethod.SaveMethodConfiguration(method, authenticationMethod, dcc);
        }

        public void DeleteMethodConfiguration(MCode method) 
        { 
            API.AuthenticationMethod.DeleteMethodConfiguration(method, dcc);
        }    
    }
}
