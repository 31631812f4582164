/*
 * Declares a COM interface for one page link, with a minimum and a maximum occurrence count that
 * can both be read and written.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Zendelor.DCID.Interop
{
	/// <summary>
	/// Represents the COM type IPageLink.
	/// </summary>
	[ComImport, Guid("7D9824C4-5A91-11D5-B89A-00105AF4E23B"), TypeIdentifier]
    public interface IPageLink
    {
        /// <summary>
        /// Nothing on this side keeps MinOccurrences at or below MaxOccurrences, and each setter
        /// passes its value straight to COM.
        /// </summary>
        [DispId(2)]
        int MinOccurrences
        {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
            [param: In]
            set;
        }
        [DispId(3)]
        int MaxOccurrences
        {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(3)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(3)]
            [param: In]
            set;
        }
    }
}
