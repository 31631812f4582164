/*
 * Declares a COM collection of document parts that can be counted, indexed by integer to get each
 * part's page links, extended with Create, and walked with foreach, which yields plain objects
 * that need casting.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Collections;

namespace Zendelor.DCID.Interop
{
	/// <summary>
	/// Represents the COM type IDocumentParts.
	/// </summary>
	[ComImport, Guid("7D9824C1-5A91-11D5-B89A-00105AF4E23B"), TypeIdentifier]
    public interface IDocumentParts : IEnumerable
    {
        /// <summary>
        /// DispId 0 marks the default member, so late-bound callers reach this indexer without
        /// naming it.
        /// </summary>
        [System.Runtime.InteropServices.DispId(0)]
        IPageLinks this[[In] int Index]
        {
            [MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(0)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        [System.Runtime.InteropServices.DispId(0x00000002)]
        int Count
        {
            [MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(0x00000002)]
            get;
        }
        
        /// <summary>
        /// Callers that omit the argument pass -1, which the compiler writes into the call site.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(5)]
        int Create([In] int IndexBefore = -1);
    }
}
