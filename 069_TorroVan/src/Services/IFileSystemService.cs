/*
 * Declares browsing and editing for two trees, the server file system and a virtual file system,
 * through parallel method pairs. Roots take no argument. Parent and children lookups take an MPath
 * and return entry lists. Single-entry, delete and create-folder calls take the target path as
 * tmpthisinstance.
 */
using System.Data.SqlClient;
using System.Collections;
using System.Collections.Generic;


using Newtonsoft.Json;

using TorroVan.Messages;

namespace TorroVan.Services
{
    public interface IFileSystemService : IService
    {
        IList<MFileSystemEntry> GetRootsOfServerFileSystem();
        IList<MFileSystemEntry> GetRootsOfVirtualFileSystem();
        IList<MFileSystemEntry> GetParentInServerFileSystem(MPath path);
        IList<MFileSystemEntry> GetChildrenInServerFileSystem(MPath path);
        IList<MFileSystemEntry> GetParentInVirtualFileSystem(MPath path);
        IList<MFileSystemEntry> GetChildrenInVirtualFileSystem(MPath path);
		/// <summary>
		/// Returns an MPath rather than entries, and exists only for the virtual tree.
		/// </summary>
		MPath GetParentVFSPath(MPath path);
		MFileSystemEntry GetEntryInVirtualFileSystem(MPath tmpthisinstance);
		MFileSystemEntry GetEntryInServerFileSystem(MPath tmpthisinstance);
		void DeleteFromVirtualFileSystem(MPath tmpthisinstance);
		void DeleteFromServerFileSystem(MPath tmpthisinstance);
		/// <summary>
		/// Both create calls take a folder name and return the resulting MFileSystemEntry.
		/// </summary>
		MFileSystemEntry CreateFolderInVirtualFileSystem(MPath tmpthisinstance, MString foldername);
		MFileSystemEntry CreateFolderInServerFileSystem(MPath tmpthisinstance, MString foldername);

	}
}
