/*
 * Forwards object class operations to the static API.DCObjectClass methods with the stored
 * Connection appended. Create returns the new class code, search and count share one criteria
 * type, and load reads one class. Update, deactivate, reactivate and delete act on the class given
 * as tmpthisinstance.
 */
using System;
using System.Collections.Generic;
using TorroVan.LowLevel;
using TorroVan.Messages;
using TorroVan.Services.API;

namespace TorroVan.Services.Proprietary
{
    internal class DCObjectClassProprietaryService : IDCObjectClassService, IService
    {
        /// <summary>
        /// Set once in the constructor and used by every call.
        /// </summary>
        private Connection dcc;
                
        public DCObjectClassProprietaryService(Connection dcc)
        {
            this.dcc = dcc;
        }

        public MCode Create(MDCObjectClassCreateData data)
        {
            return API.DCObjectClass.Create(data, dcc);
        }

        public IList<MDCObjectClassInfo> Search(MDCObjectClassSearchCriteria criteria)
        {
            return API.DCObjectClass.Search(criteria, dcc);
        }

        public MInteger Count(MDCObjectClassSearchCriteria criteria)
        {
            return API.DCObjectClass.Count(criteria, dcc);
        }

        public MDCObjectClassInfo Load(MCode instance)
        {
            return API.DCObjectClass.Load(instance, dcc);
        }

        public void Update(MCode tmpthisinstance, MDCObjectClassUpdateData data)
        {
            API.DCObjectClass.Update(tmpthisinstance, data, dcc);
        }

        /// <summary>
        /// Desactivate and Reactivate are separate from Delete; what each changes on the stored
        /// class is decided by the API layer.
        /// </summary>
        public void Desactivate(MCode tmpthisinstance)
        {
            API.DCObjectClass.Desactivate(tmpthisinstance, dcc);
        }

        public void Reactivate(MCode tmpthisinstance)
        {
            API.DCObjectClass.Reactivate(tmpthisinstance, dcc);
        }

        public void Delete(MCode tmpthisinstance)
        {
            API.DCObjectClass.Delete(tmpthisinstance, dcc);
        }
    }
}
