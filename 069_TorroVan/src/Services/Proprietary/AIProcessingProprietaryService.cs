/*
 * Exposes AI processing records through the IAIProcessingService contract by forwarding each call
 * to the static API.AIProcessing operation of the same name. The connection given at construction
 * is kept in one field and passed as the last argument of every call, so all calls made through
 * one instance share that connection. Arguments and results pass through unchanged, with no
 * checking or caching here.
 */
using System.Collections.Generic;

using TorroVan.LowLevel;
using TorroVan.Messages;
using TorroVan.Services.API;
using TorroVan.Types;

namespace TorroVan.Services.Proprietary
{
    /// <summary>
    /// Classe d'implémentation des méthodes de l'interface {@link IAIProcessingService}.
    /// </summary>
    class AIProcessingProprietaryService : IAIProcessingService, IService
    {
        /// <summary>
        /// Only the constructor assigns this field, and every method reads it, so an instance stays
        /// bound to one connection for its whole life.
        /// </summary>
        private Connection dcc;

        public AIProcessingProprietaryService(Connection dcc)
        {
            this.dcc = dcc;
        }

        /// <summary>
        /// Search and Count take the same criteria type, so one criteria object can give both the
        /// matching records and their number.
        /// </summary>
        public IList<MAIProcessingXSInfo> Search(MAIProcessingSearchCriteria criteria_)
        {
            return API.AIProcessing.Search(criteria_, dcc);
        }

        public MInteger Count(MAIProcessingSearchCriteria criteria_)
        {
            return API.AIProcessing.Count(criteria_, dcc);
        }

        public MCode Create(MAIProcessingXSCreateData data_)
        {
            return API.AIProcessing.Create(data_, dcc);
        }

        public MAIProcessingXSInfo Load(MCode aiprocessing_)
        {
            return API.AIProcessing.Load(aiprocessing_, dcc);
        }

        /// <summary>
        /// tmpthisinstance is the code of the record the call acts on. The same parameter is used
        /// by the deactivation, reactivation, deletion and download calls below.
        /// </summary>
        public void Update(MCode tmpthisinstance, MAIProcessingXSUpdateData data_)
        {
            API.AIProcessing.Update(tmpthisinstance, data_, dcc);
        }

        public void Desactivate(MCode tmpthisinstance)
        {
            API.AIProcessing.Desactivate(tmpthisinstance, dcc);
        }

        public void Reactivate(MCode tmpthisinstance)
        {
            API.AIProcessing.Reactivate(tmpthisinstance, dcc);
        }

        public void Delete(MCode tmpthisinstance)
        {
            API.AIProcessing.Delete(tmpthisinstance, dcc);
        }

        public BinaryData Download(MCode tmpthisinstance)
        {
            return API.AIProcessing.Download(tmpthisinstance, dcc);
        }

    }
}
