/*
 * COM interface for document split values: a page name, a DocID flag, an int indexer over
 * CDocSplitField entries, and two read-only ints.
 */
using System.Runtime.InteropServices;
namespace DContextEngine
{
    [Guid("650CF64F-D04C-4ecb-A910-044A95C217F6")]
    public interface _CDocSplitValues
    {
        [DispId(1)]
        string PageName { get; set; }

        [DispId(2)]
        bool DocID { get; set; }

        /// <summary>
        /// The indexer is get/set, so COM clients can both read and replace the entry at a given
        /// Index.
        /// </summary>
        [DispId(3)]
        CDocSplitField this[int Index] { get; set; }
        
        [DispId(4)]
        int DocSplitFieldu { get; }
        
        [DispId(5)]
        int DocSplitFieldl { get; }
    }
}
