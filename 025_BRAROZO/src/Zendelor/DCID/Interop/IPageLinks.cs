/*
 * Declares a COM collection of page links that can be enumerated, extended by name through Add,
 * and given a read/write AttachmentEnd string.
 */
using System;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Collections;
using System.Runtime.CompilerServices;

namespace Zendelor.DCID.Interop
{
	/// <summary>
	/// Represents the COM type IPageLinks.
	/// </summary>
	[ComImport, TypeIdentifier, Guid("7D9824C3-5A91-11D5-B89A-00105AF4E23B"), DefaultMember("Item")]
    public interface IPageLinks : IEnumerable
    {
        /// <summary>
        /// Add returns the new link as an IPageLink, so its occurrence limits can be set right
        /// after adding it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(6)]
        IPageLink Add([In, MarshalAs(UnmanagedType.BStr)] string Name);
        [DispId(11)]
        string AttachmentEnd
        {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(11)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(11)]
            [param: In, MarshalAs(UnmanagedType.BStr)]
            set;
        }
    }
}
