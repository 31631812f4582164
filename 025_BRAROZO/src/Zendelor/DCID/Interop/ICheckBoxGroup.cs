/*
 * Declares a COM interface that exposes two read-only rectangles, a bounding box and an analysis
 * region of interest, each returned as an interface pointer.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace Zendelor.DCID.Interop
{
	/// <summary>
	/// Represents the COM type ICheckBoxGroup.
	/// </summary>
	[ComImport, Guid("672B0351-A5A2-4FA7-8053-6D39BCDA6906"), TypeIdentifier]
    public interface ICheckBoxGroup
    {
        /// <summary>
        /// Members are bound by their position in the declaration, so reordering them would call
        /// the wrong COM method.
        /// </summary>
        [DispId(1)]
        Rect BoundingBox
        {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        [DispId(2)]
        Rect AnalyzeROI
        {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
    }
}
