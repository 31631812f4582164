/*
 * Exposes access control list operations through IAccessControlListService. Each call goes to the
 * matching static method on API.AccessControlList, with the stored Connection added as the last
 * argument. The class holds no other state, so every create, count, search, load, update and
 * lifecycle call runs on the constructor's connection. Results and exceptions come straight from
 * the API layer.
 */
using System;
using System.Collections.Generic;
using TorroVan.LowLevel;
using TorroVan.Messages;
using TorroVan.Services.API;

namespace TorroVan.Services.Proprietary
{
    internal class AccessControlListProprietaryService : IAccessControlListService, IService
    {
        /// <summary>
        /// Shared by every call on this instance and never replaced after construction.
        /// </summary>
        private Connection dcc;      
        
        public AccessControlListProprietaryService(Connection dcc)
        {
            this.dcc = dcc;
        }

        public MCode Create(MAccessControlListCreateData accesControlList)
        {
            return API.AccessControlList.Create(accesControlList, dcc);
        }

        public MInteger Count(MAccessControlListSearchCriteria criteria)
        {
            return API.AccessControlList.Count(criteria, dcc);
        }

        public IList<MAccessControlListInfo> Search(MAccessControlListSearchCriteria criteria)
        {
            return API.AccessControlList.Search(criteria, dcc);
        }

        public MAccessControlListInfo Load(MCode code)
        {
            return API.AccessControlList.Load(code, dcc);
        }

        /// <summary>
        /// Returns the instance-level info type, while Load returns MAccessControlListInfo for the
        /// same kind of code.
        /// </summary>
        public MAccessControlListInstanceInfo LoadInstance(MCode code)
        {
            return API.AccessControlList.LoadInstance(code, dcc);
        }

        public void Update(MCode tmpthisinstance, MAccessControlListData data)
        {
            API.AccessControlList.Update(tmpthisinstance, data, dcc);
        }
      
        public void Desactivate(MCode tmpthisinstance)
        {
            API.AccessControlList.Desactivate(tmpthisinstance, dcc);
        }

        public void Reactivate(MCode tmpthisinstance)
        {
            API.AccessControlList.Reactivate(tmpthisinstance, dcc);
        }

        public void Delete(MCode tmpthisinstance)
        {
            API.AccessControlList.Delete(tmpthisinstance, dcc);
        }   
    }
}
