/*
 * Reads search-field settings from a project configuration and keeps lookup tables about which
 * regions belong to which document templates. LoadFields rebuilds all of this state in one call.
 * It collects the field and table-column regions with their templates, maps each document template
 * to its region names and each document to its template, then turns any "SF2" custom node on a
 * region template into a configured SearchField and gives every other region a SearchField with
 * SearchType.None. The two IsRegion queries read the tables LoadFields filled, so they answer
 * false until it has run. Configuration errors go through a nested helper that logs a warning and
 * then throws, which aborts the load.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;

using Zendelor.XClassify.Configurator.SearchFields2.BusinessEntities;
using Zendelor.DCID.Interop;
using Zendelor.LibDGraph2.Interop;

namespace BRAROZO.X4D.DCore.Extensions.SearchField2
{
    internal class ConfigHandler
    {
        private const string csTitle = "Extensions.SF2.ConfigHandler";

        private SFEngine _sfEngine;
        private ProjectFake _project;

        /// <summary>
        /// Document name to document template name. Replaced by a new dictionary on each LoadFields
        /// call, and null before the first one.
        /// </summary>
        internal Dictionary<string, string> DocDefs2DocTemplates;

        private MessageBoxServiceFake _mbs;

        /// <summary>
        /// Document template name to the set of region names linked to it; both are compared
        /// case-insensitively.
        /// </summary>
        internal Dictionary<string, HashSet<string>> DocTemp2RegionsMapping = new Dictionary<string, HashSet<string>>(StringComparer.OrdinalIgnoreCase);
        /// <summary>
        /// Union of the region names linked to any document template, read by
        /// IsRegionAttachedToDocTemplates.
        /// </summary>
        private HashSet<string> _documentRegions = new HashSet<string>(StringComparer.OrdinalIgnoreCase);

        public ConfigHandler(SFEngine sfEngine)
        {
            _sfEngine = sfEngine;
            _mbs = new MessageBoxServiceFake(sfEngine);
        }

        /// <summary>
        /// Returns a case-insensitive map from region name to SearchField covering every Field and
        /// TableColumn region of the project; other region kinds are left out.
        /// listRegionDescriptions is walked twice so that all configured fields are loaded before
        /// the result is assembled.
        /// </summary>
        internal Dictionary<string, SearchField> LoadFields(CID cid)
        {
            _project = new ProjectFake(cid);
            DocDefs2DocTemplates = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            // Reset so that a later load on another CID keeps no entries from the previous one.
            DocTemp2RegionsMapping.Clear();
            _documentRegions.Clear();

            Dictionary<string, SearchField> fields = new Dictionary<string, SearchField>(StringComparer.OrdinalIgnoreCase);


            List<RegionDescriptor> listRegionDescriptions = new List<RegionDescriptor>();
            // SortedList.Add throws on a repeated region name, so a duplicate name stops the load
            // here.
            SortedList<string, IRegionTemplate> regionTemplates = new SortedList<string, IRegionTemplate>();

            foreach (RegionDescriptor regionDescriptor in _project.GetAllRegions())
            {
                if ((regionDescriptor.Kind == RegionDescriptor.RegionKind.Field) || (regionDescriptor.Kind == RegionDescriptor.RegionKind.TableColumn))
                {
                    listRegionDescriptions.Add(regionDescriptor);
                    regionTemplates.Add(regionDescriptor.Name, _project.CID.RegionTemplates[regionDescriptor.Name]);
                }
            }

            IDocumentTemplateIterator documentTemplatesIterator = _project.CID.DocumentTemplates.Iterator;
            while (documentTemplatesIterator.CurrentItem != null)
            {
                // Holds the region names of the current document template only; _documentRegions
                // gathers the same names across all templates.
                HashSet<string> cache = new HashSet<string>(StringComparer.OrdinalIgnoreCase);

                IRegionTemplateLinkIterator iteratorRegionsOfDocument = documentTemplatesIterator.CurrentItem.Regions.Iterator;
                while (iteratorRegionsOfDocument.CurrentItem != null)
                {
                    cache.Add(iteratorRegionsOfDocument.CurrentItem.Template.Name);
                    _documentRegions.Add(iteratorRegionsOfDocument.CurrentItem.Template.Name);
                    iteratorRegionsOfDocument.Next();
                }
                // Add throws on a duplicate document template name; the mapping is cleared at the
                // start of each LoadFields call.
                DocTemp2RegionsMapping.Add(documentTemplatesIterator.CurrentItem.Name, cache);
                documentTemplatesIterator.Next();
            }

            IDocumentIterator documentIterator = cid.Documents.Iterator;
            while (documentIterator.CurrentItem != null)
            {
                // Add throws if two documents share a name, compared case-insensitively.
                DocDefs2DocTemplates.Add(documentIterator.CurrentItem.Name, documentIterator.CurrentItem.Template.Name);
                documentIterator.Next();
            }

            Dictionary<string, SearchField> oldSearchFields = new Dictionary<string, SearchField>(StringComparer.OrdinalIgnoreCase);
            // A base-configuration node named "SF2TEST" is only reported in the debug trace;
            // nothing is read from it.
            DGraph cfgSF3 = cid.BaseConfiguration.get_CustomNode("SF2TEST");
            if (cfgSF3 != null)
            {
                trace_debug("loadFields", "WARNING - old SF2 config found!!!");
            }

            foreach (RegionDescriptor regionDescriptor in listRegionDescriptions)
            {
                string fieldName = regionDescriptor.Name;
                IRegionTemplate regionTemplate = regionTemplates[fieldName];

                // Region templates without an "SF2" custom node get no configuration here and
                // receive a default SearchField in the next loop.
                DGraph customNode = regionTemplate.get_CustomNode("SF2");
                if (customNode != null)
                {
                    // _mbs.Show logs and then throws, so this branch ends LoadFields with an
                    // exception.
                    if (oldSearchFields.ContainsKey(fieldName))
                    {
                        _mbs.Show("ERROR: new and old cfg available for field " + fieldName);
                        oldSearchFields.Remove(regionDescriptor.Name);
                    }

                    DNode node = customNode.Root;
                    // The integer under SEARCHTYPE is cast to SearchType without a range check;
                    // LoadFromDNode then reads the rest of the node.
                    Zendelor.XClassify.Configurator.SearchFields2.BusinessEntities.SearchType searchType = (Zendelor.XClassify.Configurator.SearchFields2.BusinessEntities.SearchType)((DNode)node.GetDescendant("SEARCHTYPE")).GetValueInt();
                    SearchField sf = new SearchField(fieldName, regionTemplate.RegionType, searchType, regionDescriptor.Kind);
                    if (sf.LoadFromDNode(null, node))
                    {
                        oldSearchFields.Add(fieldName, sf);
                    }
                    else
                    {
                        // Show logs and throws, so one invalid configuration stops the whole load
                        // instead of skipping the field.
                        _mbs.Show("Invalid SF2 cfg for " + fieldName + ": " + sf.LoadErrorMessage);
                    }
                }
            }

            foreach (RegionDescriptor regionDescriptor in listRegionDescriptions)
            {
                IRegionTemplate regionTemplate = regionTemplates[regionDescriptor.Name];
                Zendelor.XClassify.Configurator.SearchFields2.BusinessEntities.SearchField sf = null;
                // Configured fields keep their loaded settings; every other region gets
                // SearchType.None.
                if (oldSearchFields.ContainsKey(regionDescriptor.Name))
                {
                    sf = oldSearchFields[regionDescriptor.Name];
                }
                else
                {
                    sf = new Zendelor.XClassify.Configurator.SearchFields2.BusinessEntities.SearchField(regionDescriptor.Name, regionTemplate.RegionType, Zendelor.XClassify.Configurator.SearchFields2.BusinessEntities.SearchType.None, regionDescriptor.Kind);
                }
                // Set on both kinds, so every returned SearchField refers back to its region
                // template.
                sf.RegionTemplate = regionTemplate;
                fields.Add(regionDescriptor.Name, sf);
            }
            return fields;
        }

        internal bool IsRegionContainedInDocTemplate(string docTemplateName, string regionName)
        {
            // An unknown template name yields false instead of throwing.
            if (!DocTemp2RegionsMapping.ContainsKey(docTemplateName))
                return false;

            return DocTemp2RegionsMapping[docTemplateName].Contains(regionName);
        }

        internal bool IsRegionAttachedToDocTemplates(string regionName)
        {
            return _documentRegions.Contains(regionName);
        }

        internal void trace_debug(string source, string message)
        {
            _sfEngine.trace(Zendelor.DCore.Interop.ELogMsgCategory.eLogCategory__SystemDebug, source, message);
        }

        /// <summary>
        /// Calls to this method are dropped unless the calling code is built with DEBUG defined,
        /// whereas trace_debug always logs.
        /// </summary>
        [Conditional("DEBUG")]
        internal void trace_debugX(string source, string message)
        {
            _sfEngine.trace(Zendelor.DCore.Interop.ELogMsgCategory.eLogCategory__SystemDebug, source, message);
        }

        /// <summary>
        /// Stands in for a message box. Show writes the text as a warning under csTitle and then
        /// throws an Exception carrying the same text, so callers never continue past it.
        /// </summary>
        private class MessageBoxServiceFake
        {
            private SFEngine _parent;
            public MessageBoxServiceFake(SFEngine parent)
            {
                _parent = parent;
            }

            internal void Show(string message)
            {
                _parent.trace(Zendelor.DCore.Interop.ELogMsgCategory.eLogCategory__Warning, csTitle, message);
                throw new Exception(message);
            }
        }
    }
}
