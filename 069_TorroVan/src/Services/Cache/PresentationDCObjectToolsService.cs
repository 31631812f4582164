/*
 * Forwards every IDCObjectToolsService call unchanged to the service given to the constructor and
 * returns its result as is. It holds no cache and no other state, so each count or list reflects
 * the inner service at the moment of the call. Any exception the inner service throws reaches the
 * caller directly.
 */
using TorroVan.DataCache;
using TorroVan.Messages;
using TorroVan.Services;
using System.Collections.Generic;

namespace TorroVan.Services.Cache
{
    public class PresentationDCObjectToolsService : IDCObjectToolsService
    {
        /// <summary>
        /// Set once by the constructor and never replaced, and every member reads it, so a null
        /// passed in only surfaces as a NullReferenceException on the first call.
        /// </summary>
        private IDCObjectToolsService dcObjectToolsService;

        public PresentationDCObjectToolsService(IDCObjectToolsService dcObjectToolsService)
        {
            this.dcObjectToolsService = dcObjectToolsService;
        }

        public MLong CountConceptUsedInIndexCard(MCode tmpparamthesaurus, MCode tmpparamconcept)
        {
            return dcObjectToolsService.CountConceptUsedInIndexCard(tmpparamthesaurus, tmpparamconcept);
        }

        public MLong CountEntryUsedInIndexCard(MCode tmpparamauthList, MCode tmpparamentry)
        {
            return dcObjectToolsService.CountEntryUsedInIndexCard(tmpparamauthList, tmpparamentry);
        }

        /// <summary>
        /// Counts are not remembered here, so a value can go stale as soon as objects of the type
        /// change elsewhere; call again rather than keeping it.
        /// </summary>
        public MLong CountObjectsOfType(MCode tmpparamtypeCode)
        {
            return dcObjectToolsService.CountObjectsOfType(tmpparamtypeCode);
        }

        public MLong CountObjectsTypesOfClass(MCode tmpparamclassCode)
        {
            return dcObjectToolsService.CountObjectsTypesOfClass(tmpparamclassCode);
        }

        public MLong CountTasksForObject(MCode tmpparamclassCode)
        {
            return dcObjectToolsService.CountTasksForObject(tmpparamclassCode);
        }

        public MLong CountBarcodesForObject(MCode tmpparamclassCode)
        {
            return dcObjectToolsService.CountBarcodesForObject(tmpparamclassCode);
        }

        public MLong CountObjectsOfTypeReserved(MCode tmpparamtypeCode)
        {
            return dcObjectToolsService.CountObjectsOfTypeReserved(tmpparamtypeCode);
        }

        public MLong CountObjectsOfTypeWithLink(MCode tmpparamtypeCode)
        {
            return dcObjectToolsService.CountObjectsOfTypeWithLink(tmpparamtypeCode);
        }

        public MLong CountObjectsOfTypeNotified(MCode tmpparamtypeCode)
        {
            return dcObjectToolsService.CountObjectsOfTypeNotified(tmpparamtypeCode);
        }

        public MLong CountObjectsOfTypeWithMarkups(MCode tmpparamtypeCode)
        {
            return dcObjectToolsService.CountObjectsOfTypeWithMarkups(tmpparamtypeCode);
        }

        public MLong CountObjectsOfTypeWithBC(MCode tmpparamtypeCode)
        {
            return dcObjectToolsService.CountObjectsOfTypeWithBC(tmpparamtypeCode);
        }

        public MLong CountObjectsOfTypeWithTasks(MCode tmpparamtypeCode)
        {
            return dcObjectToolsService.CountObjectsOfTypeWithTasks(tmpparamtypeCode);
        }

        public MLong CountObjectsOfTypeWithSavedQueyData(MCode tmpparamtypeCode)
        {
            return dcObjectToolsService.CountObjectsOfTypeWithSavedQueyData(tmpparamtypeCode);
        }
        
        public MLong CountTLinksOfCategory(MCode tmpparamcategoryCode)
        {
            return dcObjectToolsService.CountTLinksOfCategory(tmpparamcategoryCode);
        }

        /// <summary>
        /// The list returned is the inner service's own object, and no copy is made here, so this
        /// wrapper does not isolate changes a caller makes to it.
        /// </summary>
        public IList<MLinkCategoryRule> GetExistingRulesForLinkCategory(MCode tmpparamlinkCategory)
        {
            return dcObjectToolsService.GetExistingRulesForLinkCategory(tmpparamlinkCategory);
        }

        public IList<MCode> GetShortcutsForObject(MCode tmpparamobject)
        {
            return dcObjectToolsService.GetShortcutsForObject(tmpparamobject);
        }

        public MLong CountObjectUsedInIndexCard(MCode tmpparamobject)
        {
            return dcObjectToolsService.CountObjectUsedInIndexCard(tmpparamobject);
        }

        /// <summary>
        /// Nothing is stored between calls, so two calls with the same type and category codes each
        /// reach the inner service.
        /// </summary>
        public MLong CountObjectsOfTypeWithLinkOfCategory(MCode typeCode, MCode categoryCode)
        {
            return dcObjectToolsService.CountObjectsOfTypeWithLinkOfCategory(typeCode, categoryCode);
        }
    }
}
