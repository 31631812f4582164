/*
 * Declares the COM interface of a page: its name and Rename, named custom nodes held as graphs,
 * its regions, its document template, its images, and its horizontal and vertical resolution.
 * Custom nodes, images and the two resolutions can be both read and written, while the other
 * members are read-only.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace Zendelor.DCID.Interop
{
	/// <summary>
	/// Represents the COM type IPage.
	/// </summary>
	[ComImport, Guid("8D5D7385-EC58-11D4-BD86-00105AD9E0AC"), TypeIdentifier]
    public interface IPage
    {
        [DispId(1)]
        string Name
        {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        void Rename([In, MarshalAs(UnmanagedType.BStr)] string NewName);
        /// <summary>
        /// IndexerName makes this indexer appear as CustomNode outside C#, and in C# it is used as
        /// page[name], both to read a graph and to assign one under that name.
        /// </summary>
        [IndexerName("CustomNode")]
        [DispId(4)]
        Zendelor.LibDGraph2.Interop.DGraph this[[In, MarshalAs(UnmanagedType.BStr)] string Name]
        {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
            [param: In, MarshalAs(UnmanagedType.Interface)]
            set;
        }
        [DispId(5)]
        IRegions Regions
        {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(5)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        [DispId(7)]
        IDocumentTemplate DocumentTemplate
        {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(7)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        /// <summary>
        /// UnmanagedType.Struct on an object marshals it as a VARIANT, so the managed value is
        /// whatever the VARIANT holds and the caller must cast it.
        /// </summary>
        [DispId(8)]
        object Images
        {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(8)]
            [return: MarshalAs(UnmanagedType.Struct)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(8)]
            [param: In, MarshalAs(UnmanagedType.Struct)]
            set;
        }
        /// <summary>
        /// These DispIds, 10 and 11, are not the same as IPageType's resolution properties, which
        /// use 14 and 15.
        /// </summary>
        [DispId(10)]
        double ResolutionX
        {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(10)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(10)]
            [param: In]
            set;
        }
        [DispId(11)]
        double ResolutionY
        {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(11)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(11)]
            [param: In]
            set;
        }
    }
}
