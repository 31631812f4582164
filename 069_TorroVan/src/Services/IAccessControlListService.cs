/*
 * Declares the access control list operations as an IService: Create returns the new entry's
 * MCode, Count and Search share one criteria type, and the other calls each address one entry by
 * its MCode.
 */
using System.Collections.Generic;

using TorroVan.Messages;
using TorroVan.LowLevel;

namespace TorroVan.Services
{
	public interface IAccessControlListService : IService
	{
		MCode Create(MAccessControlListCreateData accesControlList);

		MInteger Count(MAccessControlListSearchCriteria criteria);

		IList<MAccessControlListInfo> Search(MAccessControlListSearchCriteria criteria);

		MAccessControlListInfo Load(MCode code);

		MAccessControlListInstanceInfo LoadInstance(MCode code);

		void Update(MCode tmpthisinstance, MAccessControlListData data);

		void Desactivate(MCode tmpthisinstance);

		void Reactivate(MCode tmpthisinstance);

		void Delete(MCode tmpthisinstance);
	}
}
