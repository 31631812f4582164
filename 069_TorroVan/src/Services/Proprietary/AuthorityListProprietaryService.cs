/*
 * Forwards authority list operations to the static API.AuthorityList methods, appending the
 * Connection stored at construction. Besides create, count, search, load and the deactivate,
 * reactivate and delete calls, it has two update paths: a full Update and a PartialUpdate.
 * Entry-level calls add, update or delete one entry within the list identified by tmpthisinstance.
 */
using System;
using System.Collections.Generic;
using TorroVan.LowLevel;
using TorroVan.Messages;
using TorroVan.Services.API;

namespace TorroVan.Services.Proprietary
{
    internal class AuthorityListProprietaryService : IAuthorityListService, IService
    {
        private Connection dcc;      
        
        public AuthorityListProprietaryService(Connection dcc)
        {
            this.dcc = dcc;
        }

        public MCode Create(MAuthorityListCreateData authorityList)
        {
            return API.AuthorityList.Create(authorityList, dcc);
        }
    
        public MInteger Count(MAuthorityListSearchCriteria criteria)
        {
            return API.AuthorityList.Count(criteria, dcc);
        }
    
        public IList<MAuthorityListInfo> Search(MAuthorityListSearchCriteria criteria)
        {
            return API.AuthorityList.Search(criteria, dcc);
        }
    
        public MAuthorityListInfo Load(MCode code)
        {
            return API.AuthorityList.Load(code, dcc);
        }
    
        public void Update(MCode tmpthisinstance, MAuthorityListData data)
        {
            API.AuthorityList.Update(tmpthisinstance, data, dcc);
        }
    
        /// <summary>
        /// Unlike Update, this passes MAuthorityListPartialUpdateData rather than a full
        /// MAuthorityListData.
        /// </summary>
        public void PartialUpdate(MCode tmpthisinstance, MAuthorityListPartialUpdateData partialData)
        {
            API.AuthorityList.PartialUpdate(tmpthisinstance, partialData, dcc);
        }
    
        /// <summary>
        /// Returns the code the API gives the new entry. DeleteEntry takes such a code, while
        /// UpdateEntry takes the entry data instead.
        /// </summary>
        public MCode AddEntry(MCode tmpthisinstance, MAuthorityListEntryData entry)
        {
            return API.AuthorityList.AddEntry(tmpthisinstance, entry, dcc);
        }
    
        public void UpdateEntry(MCode tmpthisinstance, MAuthorityListEntryData entry)
        {
            API.AuthorityList.UpdateEntry(tmpthisinstance, entry, dcc);
        }
    
        public void DeleteEntry(MCode tmpthisinstance, MCode entry)
        {
            API.AuthorityList.DeleteEntry(tmpthisinstance, entry, dcc);
        }
    
        public void Desactivate(MCode tmpthisinstance)
        {
            API.AuthorityList.Desactivate(tmpthisinstance, dcc);
        }
    
        public void Reactivate(MCode tmpthisinstance)
        {
            API.AuthorityList.Reactivate(tmpthisinstance, dcc);
        }
    
        public void Delete(MCode tmpthisinstance)
        {
            API.AuthorityList.Delete(tmpthisinstance, dcc);
        }
    }
}
