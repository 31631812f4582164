/*
 * Declares read-only counting queries keyed by codes. Every member returns an MLong count except
 * the last two, which return lists.
 */
using System.Data.SqlClient;
using System.Collections;
using System.Collections.Generic;


using Newtonsoft.Json;

using TorroVan.Messages;

namespace TorroVan.Services
{
    public interface IDCObjectToolsService : IService
    {
		/// <summary>
		/// Counts index-card use of a concept within a given thesaurus. The next method does the
		/// same for an entry within an authority list.
		/// </summary>
		MLong CountConceptUsedInIndexCard(MCode thesaurus, MCode concept);
		MLong CountEntryUsedInIndexCard(MCode authList, MCode entry);
		MLong CountObjectUsedInIndexCard(MCode objectCode);
		MLong CountObjectsOfType(MCode typeCode);
		MLong CountObjectsTypesOfClass(MCode classCode);
		MLong CountTasksForObject(MCode classCode);
		MLong CountBarcodesForObject(MCode classCode);
		MLong CountObjectsOfTypeReserved(MCode typeCode);
		MLong CountObjectsOfTypeWithLink(MCode typeCode);
		/// <summary>
		/// Adds a link category code to the type filter of CountObjectsOfTypeWithLink.
		/// </summary>
		MLong CountObjectsOfTypeWithLinkOfCategory(MCode typeCode, MCode categoryCode);
		MLong CountObjectsOfTypeNotified(MCode typeCode);
		MLong CountObjectsOfTypeWithMarkups(MCode typeCode);
		MLong CountObjectsOfTypeWithBC(MCode typeCode);
		MLong CountObjectsOfTypeWithTasks(MCode typeCode);
		MLong CountObjectsOfTypeWithSavedQueyData(MCode typeCode);
		MLong CountTLinksOfCategory(MCode categoryCode);
		/// <summary>
		/// These two return lists: MLinkCategoryRule entries for a link category, and MCode values
		/// for an object.
		/// </summary>
		IList<MLinkCategoryRule> GetExistingRulesForLinkCategory(MCode linkCategory);
		IList<MCode> GetShortcutsForObject(MCode objectCode);

	}
}
