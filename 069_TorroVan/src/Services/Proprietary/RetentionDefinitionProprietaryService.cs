/*
 * Implements IRetentionDefinitionService by delegating every operation to API.RetentionDefinition
 * and adding the connection stored at construction. Create returns an MCode, the same type the
 * single-item methods take as their first argument. No argument is checked here, so errors surface
 * from API.RetentionDefinition.
 */
using System.Collections.Generic;
using TorroVan.Messages;
using TorroVan.LowLevel;
using API = TorroVan.Services.API;

namespace TorroVan.Services.Proprietary
{
	
	internal class RetentionDefinitionProprietaryService : IRetentionDefinitionService
	{
		private Connection dcc;
		
		public RetentionDefinitionProprietaryService(Connection dcc)
		{
			this.dcc = dcc;
		}
	
		public MCode Create(MRetentionDefinitionCreateData definition)
		{
			return API.RetentionDefinition.Create(definition, dcc);
		}
		
		/// <summary>
		/// Search and Count take the same MRetentionDefinitionSearchCriteria, so one criteria
		/// object serves both the count and the list.
		/// </summary>
		public IList<MRetentionDefinitionInfo> Search(MRetentionDefinitionSearchCriteria searchCriteria)
		{
			return API.RetentionDefinition.Search(searchCriteria, dcc);
		}
		
		public MInteger Count(MRetentionDefinitionSearchCriteria searchCriteria)
		{
			return API.RetentionDefinition.Count(searchCriteria, dcc);
		}
		
		public MRetentionDefinitionInfo Load(MCode instance)
		{
			return API.RetentionDefinition.Load(instance, dcc);
		}
		
		/// <summary>
		/// Update uses MRetentionDefinitionUpdateData, a type separate from the create data passed
		/// to Create.
		/// </summary>
		public void Update(MCode tmpthisinstance, MRetentionDefinitionUpdateData definition)
		{
			API.RetentionDefinition.Update(tmpthisinstance, definition, dcc);
		}
		
		public void Desactivate(MCode tmpthisinstance)
		{
			API.RetentionDefinition.Desactivate(tmpthisinstance, dcc);
		}
		
		public void Reactivate(MCode tmpthisinstance)
		{
			API.RetentionDefinition.Reactivate(tmpthisinstance, dcc);
		}
		
		public void Delete(MCode tmpthisinstance)
		{
			API.RetentionDefinition.Delete(tmpthisinstance, dcc);
		}
	
	}
}
