/*
 * Builds a list of region descriptors from the CID's region and document templates. GetAllRegions
 * calls getRegions with every option flag and no parent region, then appends a HelpRegion entry
 * for each help-kind region template. getRegions first reads each table template's column names,
 * then walks the document templates' document-region links and, when asked, the remaining non-help
 * region templates. For each of these regions, addField chooses a kind and a value type. Entries
 * are kept by name, ignoring case, so the first region seen with a name wins, and the result is
 * ordered by name.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using Zendelor.DCore.Interop;
using Zendelor.DCat.Interop;
using BRAROZO.X4D.DCore.Extensions.SearchField2;
using Zendelor.DCID.Interop;

namespace BRAROZO.X4D.DCore.Extensions.SearchField2
{
    class ProjectFake
    {
        public CID CID;

        public ProjectFake(CID cid)
        {
            CID = cid;
        }

        internal List<RegionDescriptor> GetAllRegions()
        {
            // All four flags are set and the parent is null, so no region is filtered out by kind
            // or by parent.
            List<RegionDescriptor> regions = getRegions(this.CID, RegionQueryOptions.Scalar | RegionQueryOptions.TableColumn | RegionQueryOptions.Table | RegionQueryOptions.ConsiderNonDocRegions, null);
            IRegionTemplateIterator it = this.CID.RegionTemplates.Iterator;
            // The iterators end when CurrentItem is null; each pass must call Next, or the loop
            // never ends.
            while (it.CurrentItem != null)
            {
                IRegionTemplate rt = it.CurrentItem;
                // Help regions come after the name-sorted part, in template iteration order.
                if (rt.RegionKind == ERegionKind.HelpRegion)
                    regions.Add(new RegionDescriptor(rt.Name, RegionDescriptor.RegionKind.HelpRegion, RegionDescriptor.RegionType.None));

                it.Next();
            }
            return regions;
        }

        private List<RegionDescriptor> getRegions(CID cid, RegionQueryOptions options, string parentRegion)
        {
            // Union of the column names of every table, ignoring case; the stored value 1 is only
            // a placeholder, and lookups use the keys.
            Hashtable allTableFields = CollectionsUtil.CreateCaseInsensitiveHashtable();
            // Maps each table name to its own column set; Add at the end of the scan throws if two
            // tables share a name, ignoring case.
            Dictionary<string, Hashtable> tablesLayout = new Dictionary<string, Hashtable>(StringComparer.OrdinalIgnoreCase);
            IRegionTemplateIterator regionTemplateIterator = cid.RegionTemplates.Iterator;
            while (regionTemplateIterator.CurrentItem != null)
            {
                if (regionTemplateIterator.CurrentItem.RegionType == ERegionType.RR_TABLE)
                {
                    ITableTemplate tableRegionParameter = (ITableTemplate)regionTemplateIterator.CurrentItem.RegionParameter;
                    object value = tableRegionParameter.Columns;
                    // A table whose Columns value is null or not an array adds no columns and gets
                    // no entry in tablesLayout.
                    if (value != null && value.GetType().IsArray)
                    {
                        Hashtable localColumns = CollectionsUtil.CreateCaseInsensitiveHashtable();
                        object[] array = (object[])value;
                        foreach (object obj in array)
                        {
                            string columnName = obj as string;
                            if (!allTableFields.ContainsKey(columnName))
                                allTableFields.Add(columnName, 1);
                            if (!localColumns.ContainsKey(columnName))
                                localColumns.Add(columnName, 1);
                        }
                        tablesLayout.Add(regionTemplateIterator.CurrentItem.Name, localColumns);
                    }
                }
                regionTemplateIterator.Next();
            }

            // Sorted, case-insensitive by name; because addField skips names already present,
            // document regions found first take precedence over non-document regions with the same
            // name.
            SortedList<string, RegionDescriptor> allDocFields = new SortedList<string, RegionDescriptor>(StringComparer.OrdinalIgnoreCase);
            {
                IDocumentTemplateIterator docTemplateIt = cid.DocumentTemplates.Iterator;
                while (docTemplateIt.CurrentItem != null)
                {
                    IRegionTemplateLinkIterator rtLinkIt = docTemplateIt.CurrentItem.Regions.Iterator;
                    while (rtLinkIt.CurrentItem != null)
                    {
                        // Only links marked as document regions are added here; other linked
                        // templates are left to the optional pass below.
                        if (rtLinkIt.CurrentItem.IsDocumentRegion)
                            addField(parentRegion, allTableFields, tablesLayout, allDocFields, rtLinkIt.CurrentItem.Template);

                        rtLinkIt.Next();
                    }

                    docTemplateIt.Next();
                }
            }

            #region add non-document regions other than help regions
            if ((options & RegionQueryOptions.ConsiderNonDocRegions) == RegionQueryOptions.ConsiderNonDocRegions)
            {
                IRegionTemplateIterator regionTemplateIt = cid.RegionTemplates.Iterator;
                while (regionTemplateIt.CurrentItem != null)
                {
                    // Help regions are skipped here, since GetAllRegions adds them itself with
                    // kind HelpRegion.
                    if (regionTemplateIt.CurrentItem.RegionKind != ERegionKind.HelpRegion && !allDocFields.ContainsKey(regionTemplateIt.CurrentItem.Name))
                    {
                        addField(parentRegion, allTableFields, tablesLayout, allDocFields, regionTemplateIt.CurrentItem);
                    }
                    regionTemplateIt.Next();
                }
            }
            #endregion

            List<RegionDescriptor> ret = new List<RegionDescriptor>();
            foreach (KeyValuePair<string, RegionDescriptor> pair in allDocFields)
            {
                // Each descriptor has exactly one kind, so it is added at most once; with options
                // Scalar | Table, for example, TableColumn entries are dropped.
                if (pair.Value.Kind == RegionDescriptor.RegionKind.Table && (options & RegionQueryOptions.Table) == RegionQueryOptions.Table)
                    ret.Add(pair.Value);
                if (pair.Value.Kind == RegionDescriptor.RegionKind.TableColumn && (options & RegionQueryOptions.TableColumn) == RegionQueryOptions.TableColumn)
                    ret.Add(pair.Value);
                if (pair.Value.Kind == RegionDescriptor.RegionKind.Scalar && (options & RegionQueryOptions.Scalar) == RegionQueryOptions.Scalar)
                    ret.Add(pair.Value);
            }
            return ret;
        }

        private static void addField(string parentRegion, Hashtable tableFields, Dictionary<string, Hashtable> tablesLayout, SortedList<string, RegionDescriptor> allDocFields, IRegionTemplate rtl)
        {
            string name = rtl.Name;
            if (!allDocFields.ContainsKey(name))
            {
                RegionDescriptor.RegionKind kind;
                // The order of the checks matters: table type wins, then membership in any table's
                // columns, else Scalar. A numeric region named in some table's Columns becomes
                // TableColumn with type Decimal; the same region in no column list becomes Scalar
                // and Decimal.
                if (rtl.RegionType == ERegionType.RR_TABLE)
                    kind = RegionDescriptor.RegionKind.Table;
                else if (tableFields.ContainsKey(name))
                    kind = RegionDescriptor.RegionKind.TableColumn;
                else
                    kind = RegionDescriptor.RegionKind.Scalar;

                RegionDescriptor.RegionType type = RegionDescriptor.RegionType.Regular;
                // Tables keep the Regular type; only value regions get a date, amount or decimal type.
                if (kind != RegionDescriptor.RegionKind.Table)
                {
                    // Region types not listed here keep the Regular type.
                    switch (rtl.RegionType)
                    {
                        case ERegionType.RR_CURRENCY:
                            type = RegionDescriptor.RegionType.Amount;
                            break;
                        case ERegionType.RR_TIME:
                            type = RegionDescriptor.RegionType.Date;
                            break;
                        case ERegionType.RR_NUMERIC:
                            type = RegionDescriptor.RegionType.Decimal;
                            break;
                    }
                }

                // With no parent, every region is added. With a parent, only table columns of that
                // table are added. The lookup runs only for TableColumn kinds, and then
                // parentRegion must be a key of tablesLayout, or the indexer throws
                // KeyNotFoundException.
                if (string.IsNullOrEmpty(parentRegion) ||
                    (kind == RegionDescriptor.RegionKind.TableColumn && tablesLayout[parentRegion].ContainsKey(name)))
                {
                    allDocFields.Add(name, new RegionDescriptor(name, kind, type));
                }
            }
        }

        /// <summary>
        /// Options combine by bitwise OR; getRegions tests each one with (options &amp; flag) ==
        /// flag.
        /// </summary>
        [Flags]
        private enum RegionQueryOptions
        {
            Scalar = 0x1,
            TableColumn = 0x2,
            Table = 0x4,
            ConsiderNonDocRegions = 0x8
        }
    }
}
