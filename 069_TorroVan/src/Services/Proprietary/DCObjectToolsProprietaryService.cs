/*
 * Answers counting and lookup queries by forwarding each call to the API.DCObjectTools method of
 * the same name. Each call passes its arguments unchanged and appends the connection stored at
 * construction. Most methods return an MLong count; the last two return lists. Nothing is checked
 * or caught here.
 */
using TorroVan.Messages;

namespace TorroVan.Services.Proprietary
{
    // Proprietary services are simple delegations to internal API.
    internal class DCObjectToolsProprietaryService : IDCObjectToolsService, IService
    {
        /// <summary>
        /// Set once in the constructor, and shared by every call made through this instance.
        /// </summary>
        private LowLevel.Connection dcc;
        /// <summary>
        /// Stored without a null check.
        /// </summary>
        public DCObjectToolsProprietaryService(LowLevel.Connection dcc)
        {
            this.dcc = dcc;
        }
        public MLong CountConceptUsedInIndexCard(MCode thesaurus, MCode concept)
        {
            return API.DCObjectTools.CountConceptUsedInIndexCard(thesaurus, concept, dcc);
        }

        public MLong CountEntryUsedInIndexCard(MCode authList, MCode entry)
        {
            return API.DCObjectTools.CountEntryUsedInIndexCard(authList, entry, dcc);
        }

        public MLong CountObjectUsedInIndexCard(MCode objectCode)
        {
            return API.DCObjectTools.CountObjectUsedInIndexCard(objectCode, dcc);
        }

        public MLong CountObjectsOfType(MCode typeCode)
        {
            return API.DCObjectTools.CountObjectsOfType(typeCode, dcc);
        }

        public MLong CountObjectsTypesOfClass(MCode classCode)
        {
            return API.DCObjectTools.CountObjectsTypesOfClass(classCode, dcc);
        }

        /// <summary>
        /// The parameter is named classCode, but it is forwarded unchanged as the single argument.
        /// </summary>
        public MLong CountTasksForObject(MCode classCode)
        {
            return API.DCObjectTools.CountTasksForObject(classCode, dcc);
        }

        public MLong CountBarcodesForObject(MCode classCode)
        {
            return API.DCObjectTools.CountBarcodesForObject(classCode, dcc);
        }

        /// <summary>
        /// These count variants all take one type code, and each reaches its own API method.
        /// </summary>
        public MLong CountObjectsOfTypeReserved(MCode typeCode)
        {
            return API.DCObjectTools.CountObjectsOfTypeReserved(typeCode, dcc);
        }

        public MLong CountObjectsOfTypeWithLink(MCode typeCode)
        {
            return API.DCObjectTools.CountObjectsOfTypeWithLink(typeCode, dcc);
        }

        public MLong CountObjectsOfTypeWithLinkOfCategory(MCode typeCode, MCode categoryCode)
        {
            return API.DCObjectTools.CountObjectsOfTypeWithLinkOfCategory(typeCode, categoryCode, dcc);
        }

        public MLong CountObjectsOfTypeNotified(MCode typeCode)
        {
            return API.DCObjectTools.CountObjectsOfTypeNotified(typeCode, dcc);
        }

        public MLong CountObjectsOfTypeWithMarkups(MCode typeCode)
        {
            return API.DCObjectTools.CountObjectsOfTypeWithMarkups(typeCode, dcc);
        }

        public MLong CountObjectsOfTypeWithBC(MCode typeCode)
        {
            return API.DCObjectTools.CountObjectsOfTypeWithBC(typeCode, dcc);
        }

        public MLong CountObjectsOfTypeWithTasks(MCode typeCode)
        {
            return API.DCObjectTools.CountObjectsOfTypeWithTasks(typeCode, dcc);
        }

        public MLong CountObjectsOfTypeWithSavedQueyData(MCode typeCode)
        {
            return API.DCObjectTools.CountObjectsOfTypeWithSavedQueyData(typeCode, dcc);
        }

        public MLong CountTLinksOfCategory(MCode categoryCode)
        {
            return API.DCObjectTools.CountTLinksOfCategory(categoryCode, dcc);
        }

        /// <summary>
        /// Unlike the methods above, these two return a list from the API instead of a count,
        /// passed back unchanged.
        /// </summary>
        public System.Collections.Generic.IList<MLinkCategoryRule> GetExistingRulesForLinkCategory(MCode linkCategory)
        {
            return API.DCObjectTools.GetExistingRulesForLinkCategory(linkCategory, dcc);
        }

        public System.Collections.Generic.IList<MCode> GetShortcutsForObject(MCode objectCode)
        {
            return API.DCObjectTools.GetShortcutsForObject(objectCode, dcc);
        }

    }
}
