/*
 * Declares the COM interface of a document template: a read-only name that is changed through
 * Rename, and its region template links.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace Zendelor.DCID.Interop
{
	/// <summary>
	/// Represents the COM type IDocumentTemplate.
	/// </summary>
	[ComImport, Guid("462E63E0-21DD-11D5-BD8E-00105AD9E0AC"), TypeIdentifier]
    public interface IDocumentTemplate
    {
        [DispId(1)]
        string Name
        {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }

        [MethodImpl(MethodImplOptions.InternalCall), DispId(3)]
        void Rename([In, MarshalAs(UnmanagedType.BStr)] string NewName);

        /// <summary>
        /// DispIds are scoped to each interface, so IPage's Regions also uses 5 while returning a
        /// different type, IRegions.
        /// </summary>
        [DispId(5)]
        IRegionTemplateLinks Regions
        {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(5)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
    }
}
