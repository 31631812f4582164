/*
 * Declares the COM interface of a document: a read-only name with Rename, access to its parts and
 * pages, and adding or removing pages by name. Strings cross as BSTRs.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace Zendelor.DCID.Interop
{
	/// <summary>
	/// Represents the COM type IDocument.
	/// </summary>
	[ComImport, Guid("D210D055-2E52-11D5-BD91-00105AD9E0AC"), TypeIdentifier]
    public interface IDocument
    {
        [DispId(1)]
        string Name
        {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }

        /// <summary>
        /// Name has no setter, so renaming has to go through this method.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(3)]
        void Rename([In, MarshalAs(UnmanagedType.BStr)] string NewName);

        [DispId(9)]
        IDocumentParts Parts
        {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(9)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        /// <summary>
        /// DispId 0x10 is 16, and AddPage and RemovePage follow at 0x11 (17) and 0x12 (18).
        /// </summary>
        [DispId(0x10)]
        IPages Pages
        {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(0x10)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x11)]
        void AddPage([In, MarshalAs(UnmanagedType.BStr)] string Name);

        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x12)]
        void RemovePage([In, MarshalAs(UnmanagedType.BStr)] string Name);
    }
}
