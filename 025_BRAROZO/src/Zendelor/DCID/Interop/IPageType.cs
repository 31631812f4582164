/*
 * Declares the COM interface of a page type: a read-only name changed through Rename, a read/write
 * image name, and read/write horizontal and vertical resolution as doubles.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Zendelor.DCID.Interop
{
	/// <summary>
	/// Represents the COM type IPageType.
	/// </summary>
	[ComImport, Guid("95AD8D05-F6B2-11D4-BD89-00105AD9E0AC"), TypeIdentifier]
    public interface IPageType
    {
        [DispId(1)]
        string Name
        {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
        /// <summary>
        /// Rename is the only way to change Name, which has no setter.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        void Rename([In, MarshalAs(UnmanagedType.BStr)] string NewName);
        /// <summary>
        /// ImageName crosses as a BSTR in both directions, and DispId 13 identifies it for
        /// late-bound callers.
        /// </summary>
        [DispId(13)]
        string ImageName
        {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(13)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(13)]
            [param: In, MarshalAs(UnmanagedType.BStr)]
            set;
        }
        /// <summary>
        /// Members keep their declaration order because COM binds them by position, so moving
        /// ResolutionX above ImageName would send calls to the wrong slot.
        /// </summary>
        [DispId(14)]
        double ResolutionX
        {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(14)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(14)]
            [param: In]
            set;
        }
        [DispId(15)]
        double ResolutionY
        {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(15)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(15)]
            [param: In]
            set;
        }
    }
}
