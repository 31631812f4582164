/*
 * Declares a COM collection of document templates that can be enumerated, checked for a name, and
 * grown or shrunk by name through Create and Remove.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using System.Collections;

namespace Zendelor.DCID.Interop
{
	/// <summary>
	/// Represents the COM type IDocumentTemplates.
	/// </summary>
	[ComImport, Guid("462E63E1-21DD-11D5-BD8E-00105AD9E0AC"), TypeIdentifier]
    public interface IDocumentTemplates : IEnumerable
    {
        /// <summary>
        /// IndexerName exposes this indexer as ItemExists outside C#, while C# callers write
        /// templates[name] and get back a bool that reports whether the name exists, not the
        /// template itself.
        /// </summary>
        [IndexerName("ItemExists"), System.Runtime.InteropServices.DispId(3)]
        bool this[[In, MarshalAs(UnmanagedType.BStr)] string Name]
        {
            [MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(3)]
            get;
        }
        
        [MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(6)]
        [return: MarshalAs(UnmanagedType.Interface)]
        IDocumentTemplate Create([In, MarshalAs(UnmanagedType.BStr)] string Name);
        
        [MethodImpl(MethodImplOptions.InternalCall), System.Runtime.InteropServices.DispId(7)]
        void Remove([In, MarshalAs(UnmanagedType.BStr)] string Name);
    }
}
