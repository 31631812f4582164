/*
 * Fills the sort options of a search criteria from an object type's settings and appends them to
 * whatever options the criteria already holds.
 */
using TorroVan.Messages;

using TorroVan.Services;


namespace TorroVan.Tools
{
    public static class SavedQueryTools
    {
        public static void InitializeSorting(MDCObjectUnifiedSearchCriteria criteria, MDCObjectTypeInfo typeInfo)
        {
            // Custom-ordered types get one ascending, ungrouped sort on the order-in-parent field.
            // Other types have their child sort fields added in their own order.
            if (typeInfo.ChildCustomOrdered)
            {
                MDCObjectSortOption sortOption = new MDCObjectSortOption();
                sortOption.Field = ReservedObjects.RESERVED_OBJECT_FIELD_ORDER_IN_PARENT;
                sortOption.Mode = MDCObjectSortOption.MODE_ASCENDING;
                sortOption.GroupBy = false;

                criteria.SortOptions.Add(sortOption);
            }
            else
            {
                foreach (MDCObjectSortOption sortOption in typeInfo.ChildSortFields)
                {
                    criteria.SortOptions.Add(sortOption);
                }
            }
        }
    }
}
