/*
 * Declares the object-type contract. Besides create, search, update and lifecycle calls, it
 * computes paths and manages binary content templates for a type. Searches return either codes or
 * info objects from the same criteria, and Count uses that criteria too. Template calls take the
 * type code as tmpthisinstance plus a template code.
 */
using System.Data.SqlClient;
using System.Collections;
using System.Collections.Generic;


using Newtonsoft.Json;

using TorroVan.Messages;

namespace TorroVan.Services
{
    public interface IDCObjectTypeService : IService
    {
        MCode Create(MDCObjectTypeCreateData data);
        IList<MCode> SearchCode(MDCObjectTypeSearchCriteria criteria);
        IList<MDCObjectTypeInfo> SearchInfo(MDCObjectTypeSearchCriteria criteria);
        /// <summary>
        /// Returns a single MCode from criteria that elsewhere yield lists.
        /// </summary>
        MCode SearchCommonIndexModel(MDCObjectTypeSearchCriteria criteria);
        /// <summary>
        /// Returns a list of MCodeList, so one type code can yield several code sequences.
        /// </summary>
        IList<MCodeList> ComputeTypePaths(MCode instance);
        MInteger Count(MDCObjectTypeSearchCriteria criteria);
        MDCObjectTypeInfo Load(MCode instance);
        MIndexModelInfo UpdateIndexModelBasedOnContext(MIndexModelInfo indexCard, MDCObjectTypeCreateData context);
        void Update(MCode tmpthisinstance, MDCObjectTypeData data);
        void Desactivate(MCode tmpthisinstance);
		void Reactivate(MCode tmpthisinstance);
		void Delete(MCode tmpthisinstance);
		MDCObjectTypeBCTemplateFullInfo LoadBinaryContentTemplate(MCode tmpthisinstance, MCode templateCode);
		/// <summary>
		/// Returns an MCode of the same type LoadBinaryContentTemplate and
		/// RemoveBinaryContentTemplate take as templateCode.
		/// </summary>
		MCode AddBinaryContentTemplate(MCode tmpthisinstance, MDCObjectTypeBCTemplateCreateData template);
		void RemoveBinaryContentTemplate(MCode tmpthisinstance, MCode templateCode);
	}
}
