/*
 * Manages object types by forwarding each call to the API.DCObjectType method of the same name,
 * with the stored connection appended as the last argument. Arguments and results pass through
 * unchanged, and exceptions are not caught. Methods that act on an existing type take its code
 * first.
 */
using TorroVan.Messages;

namespace TorroVan.Services.Proprietary
{
    // Proprietary services are simple delegations to internal API.
    internal class DCObjectTypeProprietaryService : IDCObjectTypeService, IService
    {
        /// <summary>
        /// Set once in the constructor and shared by every call.
        /// </summary>
        private LowLevel.Connection dcc;
        public DCObjectTypeProprietaryService(LowLevel.Connection dcc)
        {
            this.dcc = dcc;
        }
        /// <summary>
        /// The returned code is the kind of value that Load and the tmpthisinstance methods below
        /// accept.
        /// </summary>
        public MCode Create(MDCObjectTypeCreateData data)
        {
            return API.DCObjectType.Create(data, dcc);
        }

        public System.Collections.Generic.IList<MCode> SearchCode(MDCObjectTypeSearchCriteria criteria)
        {
            return API.DCObjectType.SearchCode(criteria, dcc);
        }

        public System.Collections.Generic.IList<MDCObjectTypeInfo> SearchInfo(MDCObjectTypeSearchCriteria criteria)
        {
            return API.DCObjectType.SearchInfo(criteria, dcc);
        }

        /// <summary>
        /// Takes the same criteria as the searches but returns a single code rather than a list.
        /// </summary>
        public MCode SearchCommonIndexModel(MDCObjectTypeSearchCriteria criteria)
        {
            return API.DCObjectType.SearchCommonIndexModel(criteria, dcc);
        }

        /// <summary>
        /// Returns one MCodeList per path, collected into a list.
        /// </summary>
        public System.Collections.Generic.IList<MCodeList> ComputeTypePaths(MCode instance)
        {
            return API.DCObjectType.ComputeTypePaths(instance, dcc);
        }

        public MInteger Count(MDCObjectTypeSearchCriteria criteria)
        {
            return API.DCObjectType.Count(criteria, dcc);
        }

        public MDCObjectTypeInfo Load(MCode instance)
        {
            return API.DCObjectType.Load(instance, dcc);
        }

        public MIndexModelInfo UpdateIndexModelBasedOnContext(MIndexModelInfo indexCard, MDCObjectTypeCreateData context)
        {
            return API.DCObjectType.UpdateIndexModelBasedOnContext(indexCard, context, dcc);
        }

        public void Update(MCode tmpthisinstance, MDCObjectTypeData data)
        {
            API.DCObjectType.Update(tmpthisinstance, data, dcc);
        }

        /// <summary>
        /// Desactivate, Reactivate and Delete are three separate API calls, each taking only the
        /// type code.
        /// </summary>
        public void Desactivate(MCode tmpthisinstance)
        {
            API.DCObjectType.Desactivate(tmpthisinstance, dcc);
        }

        public void Reactivate(MCode tmpthisinstance)
        {
            API.DCObjectType.Reactivate(tmpthisinstance, dcc);
        }

        public void Delete(MCode tmpthisinstance)
        {
            API.DCObjectType.Delete(tmpthisinstance, dcc);
        }

        /// <summary>
        /// LoadBinaryContentTemplate and RemoveBinaryContentTemplate take the template code, the
        /// same type that AddBinaryContentTemplate returns.
        /// </summary>
        public MDCObjectTypeBCTemplateFullInfo LoadBinaryContentTemplate(MCode tmpthisinstance, MCode templateCode)
        {
            return API.DCObjectType.LoadBinaryContentTemplate(tmpthisinstance, templateCode, dcc);
        }

        public MCode AddBinaryContentTemplate(MCode tmpthisinstance, MDCObjectTypeBCTemplateCreateData template)
        {
            return API.DCObjectType.AddBinaryContentTemplate(tmpthisinstance, template, dcc);
        }

        public void RemoveBinaryContentTemplate(MCode tmpthisinstance, MCode templateCode)
        {
            API.DCObjectType.RemoveBinaryContentTemplate(tmpthisinstance, templateCode, dcc);
        }
    }
}
