/*
 * Browses and edits two separate trees through API.FileSystem: the server file system and the
 * virtual file system. Most operations come in a pair, one variant per tree, that take the same
 * MPath arguments. Every method appends the stored Connection and returns the API result
 * unchanged. The factory builds the class by reflection from its single Connection constructor
 * parameter.
 */
using System.Collections.Generic;
using TorroVan.LowLevel;
using TorroVan.Messages;

namespace TorroVan.Services.Proprietary
{
	internal class FileSystemProprietaryService : IFileSystemService
	{
		#region Instance properties and methods
		
		/// <summary>
		/// The connection supplied by the factory; it is the only state, and every call reads it.
		/// </summary>
		private Connection dcc;
		
		#endregion
		
		#region Constructor
		
		public FileSystemProprietaryService(Connection dcc)
		{
			this.dcc = dcc;
		}
		
		#endregion
		#region Service methods
		
		// ------------ FileSystem methods ------------
		
		public IList<TorroVan.Messages.MFileSystemEntry> GetRootsOfServerFileSystem()
		{
			// Takes no path, only the connection, and returns the entries at the top of the server
			// tree; its virtual counterpart follows.
			return API.FileSystem.GetRootsOfServerFileSystem(dcc);
		}

		public IList<TorroVan.Messages.MFileSystemEntry> GetRootsOfVirtualFileSystem()
		{
			return API.FileSystem.GetRootsOfVirtualFileSystem(dcc);
		}

		public IList<TorroVan.Messages.MFileSystemEntry> GetParentInServerFileSystem(TorroVan.Messages.MPath @path)
		{
			// Returns a list of entries for the parent side of @path, not a single entry;
			// GetParentVFSPath below is the call that returns one MPath.
			return API.FileSystem.GetParentInServerFileSystem(@path, dcc);
		}

		public IList<TorroVan.Messages.MFileSystemEntry> GetChildrenInServerFileSystem(TorroVan.Messages.MPath @path)
		{
			return API.FileSystem.GetChildrenInServerFileSystem(@path, dcc);
		}

		public IList<TorroVan.Messages.MFileSystemEntry> GetParentInVirtualFileSystem(TorroVan.Messages.MPath @path)
		{
			return API.FileSystem.GetParentInVirtualFileSystem(@path, dcc);
		}

		public IList<TorroVan.Messages.MFileSystemEntry> GetChildrenInVirtualFileSystem(TorroVan.Messages.MPath @path)
		{
			return API.FileSystem.GetChildrenInVirtualFileSystem(@path, dcc);
		}

		public TorroVan.Messages.MPath GetParentVFSPath(TorroVan.Messages.MPath @path)
		{
			// Virtual-tree only: returns the parent as an MPath, which can be fed back into the
			// other virtual-tree methods.
			return API.FileSystem.GetParentVFSPath(@path, dcc);
		}

		public TorroVan.Messages.MFileSystemEntry GetEntryInVirtualFileSystem(TorroVan.Messages.MPath @tmpthisinstance)
		{
			return API.FileSystem.GetEntryInVirtualFileSystem(@tmpthisinstance, dcc);
		}

		public TorroVan.Messages.MFileSystemEntry GetEntryInServerFileSystem(TorroVan.Messages.MPath @tmpthisinstance)
		{
			return API.FileSystem.GetEntryInServerFileSystem(@tmpthisinstance, dcc);
		}

		public void DeleteFromVirtualFileSystem(TorroVan.Messages.MPath @tmpthisinstance)
		{
			// Delete calls return nothing; any failure surfaces only as an exception from the API
			// layer.
			API.FileSystem.DeleteFromVirtualFileSystem(@tmpthisinstance, dcc);
		}

		public void DeleteFromServerFileSystem(TorroVan.Messages.MPath @tmpthisinstance)
		{
			API.FileSystem.DeleteFromServerFileSystem(@tmpthisinstance, dcc);
		}

		public TorroVan.Messages.MFileSystemEntry CreateFolderInVirtualFileSystem(TorroVan.Messages.MPath @tmpthisinstance, TorroVan.Messages.MString @foldername)
		{
			// @tmpthisinstance is the path the folder is created under and @foldername the new
			// name; the created entry is returned.
			return API.FileSystem.CreateFolderInVirtualFileSystem(@tmpthisinstance, @foldername, dcc);
		}

		public TorroVan.Messages.MFileSystemEntry CreateFolderInServerFileSystem(TorroVan.Messages.MPath @tmpthisinstance, TorroVan.Messages.MString @foldername)
		{
			return API.FileSystem.CreateFolderInServerFileSystem(@tmpthisinstance, @foldername, dcc);
		}
		
		#endregion
	}
}
