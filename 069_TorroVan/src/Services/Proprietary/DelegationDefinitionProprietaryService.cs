/*
 * Manages delegation definitions by forwarding each call to the API.DelegationDefinition method of
 * the same name. Arguments pass through in order, with the stored connection appended last.
 * Results come back unchanged, and nothing is caught.
 */
using System.Collections.Generic;
using TorroVan.Messages;

namespace TorroVan.Services.Proprietary
{
    // Proprietary services are simple delegations to internal API.
    internal class DelegationDefinitionProprietaryService : IDelegationDefinitionService, IService
    {
        /// <summary>
        /// Set once in the constructor and shared by every call.
        /// </summary>
        private LowLevel.Connection dcc;
        public DelegationDefinitionProprietaryService(LowLevel.Connection dcc)
        {
            this.dcc = dcc;
        }
        public MCode Create(MDelegationDefinitionCreateData delegationDefinition)
        {
            return API.DelegationDefinition.Create(delegationDefinition, dcc);
        }

        public IList<MDelegationDefinitionInfo> Search(MDelegationDefinitionSearchCriteria searchCriteria)
        {
            return API.DelegationDefinition.Search(searchCriteria, dcc);
        }

        public MInteger Count(MDelegationDefinitionSearchCriteria searchCriteria)
        {
            return API.DelegationDefinition.Count(searchCriteria, dcc);
        }

        public MDelegationDefinitionInfo Load(MCode instance)
        {
            return API.DelegationDefinition.Load(instance, dcc);
        }

        public IList<MCode> GetAvailableOperatorsForSupervisor(MCode supervisor)
        {
            return API.DelegationDefinition.GetAvailableOperatorsForSupervisor(supervisor, dcc);
        }

        /// <summary>
        /// Both supervisor and oper are forwarded unchanged, in that order.
        /// </summary>
        public IList<MCode> GetAvailableSubstitutesForSupervisor(MCode supervisor, MCode oper)
        {
            return API.DelegationDefinition.GetAvailableSubstitutesForSupervisor(supervisor, oper, dcc);
        }

        public void Update(MCode tmpthisinstance, MDelegationDefinitionData definition)
        {
            API.DelegationDefinition.Update(tmpthisinstance, definition, dcc);
        }

        /// <summary>
        /// Desactivate, Reactivate and Delete each take only the definition code and return
        /// nothing.
        /// </summary>
        public void Desactivate(MCode tmpthisinstance)
        {
            API.DelegationDefinition.Desactivate(tmpthisinstance, dcc);
        }

        public void Reactivate(MCode tmpthisinstance)
        {
            API.DelegationDefinition.Reactivate(tmpthisinstance, dcc);
        }

        public void Delete(MCode tmpthisinstance)
        {
            API.DelegationDefinition.Delete(tmpthisinstance, dcc);
        }

    }
}
