/*
 * Declares the object-class lifecycle contract. Create returns a code, Search and Count share
 * criteria, and Load reads by code. Update, Desactivate, Reactivate and Delete act on the class
 * named by tmpthisinstance.
 */
using System.Data.SqlClient;
using System.Collections;
using System.Collections.Generic;


using Newtonsoft.Json;

using TorroVan.Messages;

namespace TorroVan.Services
{
    public interface IDCObjectClassService : IService
    {
		MCode Create(MDCObjectClassCreateData data);
		IList<MDCObjectClassInfo> Search(MDCObjectClassSearchCriteria criteria);
		MInteger Count(MDCObjectClassSearchCriteria criteria);
		MDCObjectClassInfo Load(MCode instance);
		void Update(MCode tmpthisinstance, MDCObjectClassUpdateData data);
		void Desactivate(MCode tmpthisinstance);
		void Reactivate(MCode tmpthisinstance);
		void Delete(MCode tmpthisinstance);
	}
}
