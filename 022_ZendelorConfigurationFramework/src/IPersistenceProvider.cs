using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Runtime.InteropServices;

namespace Zendelor.Configuration.Framework
{
	/// <summary>
	///   Interface for storage providers.
	///   Currently we only have a file-based and a db-one.
	/// </summary>
	[ComVisible(false)]
	public interface IPersistenceProvider : IDisposable
	{
		/// <summary>
		///   Name of the provider
		/// </summary>
		string Name { get; }

		/// <summary>
		///   Provider supports several repositories/units
		/// </summary>
		bool MultipleRepositoryAvailable { get; }

		/// <summary>
		///   Return info on available repositories/units
		/// </summary>
		/// <returns>List of repository locations</returns>
		ReadOnlyCollection<string> GetRepositoryList();

		/// <summary>
		///   Select current repository
		/// </summary>
		/// <param name="repositoryRoot">Root location for current repository</param>
		void SetRepositoryRoot(string repositoryRoot);

		/// <summary>
		///   Set writebuffering flags for filesystem provider
		/// </summary>
		void SetCachingMode(string repositoryRoot);

		/// <summary>
		///   Indicates if a repository supports browsing
		/// </summary>
		bool RepositoryBrowsable { get; }

		/// <summary>
		/// Provider state
		/// </summary>
		ProviderState State { get; }

		/// <summary>
		///   Size of currently available space within current provider
		/// </summary>
		/// <returns>Available space in bytes</returns>
		long GetFreeSpace();

		/// <summary>
		///   Is current repository writable, or should client ask for another one
		///   if it needs to save
		/// </summary>
		/// <returns>True if writable</returns>
		bool IsWritable();

		/// <summary>
		///   Storage Strategy for current provider
		/// </summary>
		PreferredStorageStrategy StorageStrategy { get; }

		/// <summary>
		///   Get preferred size for items written within current repository
		/// </summary>
		/// <returns>Preferred size in bytes</returns>
		int GetPreferredItemSize();

		/// <summary>
		///   Get maximum size for items written by current provider
		/// </summary>
		/// <returns>Maximum supported size for each item in bytes</returns>
		int GetMaxItemSize();

		/// <summary>
		///   Gets the collection of all available items.
		/// </summary>
		/// <returns>List of object names</returns>
		ReadOnlyCollection<string> GetObjectList();

		/// <summary>
		///   Does an object already exist?
		/// </summary>
		/// <param name="objectPath">The name of the object.</param>
		bool ObjectExists(string objectPath);

		/// <summary>
		///   Size of specified object within the current provider
		/// </summary>
		/// <param name="objectPath">The relative path to the object.</param>
		/// <returns>Size of specified object in bytes</returns>
		int GetObjectSize(string objectPath);

		/// <summary>
		///   Delete specified object (like a regular file delete function)
		/// </summary>
		/// <param name="objectPath">Relative path to the object.</param>
		void RemoveObject(string objectPath);

		/// <summary>
		///   Create an object (file) to look like a regular "mkdir/create-file" operation
		///   This function is thus not intended for writing data, and will error if the
		///   object already exists
		/// </summary>
		void CreateObject(string objectPath);

		/// <summary>
		///   Open specified object for subsequent read/write operations.
		///   Other objects are for reading only, as they are already open for writing
		/// </summary>
		/// <param name="objectPath">Relative path to the object.</param>
		int OpenObject(string objectPath);

		/// <summary>
		/// Determines whether the specified object has items.
		/// </summary>
		/// <returns>
		/// <c>true</c> if the specified object has items; otherwise, <c>false</c>.
		/// </returns>
		bool ItemsExist();
		
		/// <summary>
		///   Gets the header for current project
		/// </summary>
		/// <returns>
		///   Header of the object
		/// </returns>
		ObjectHeader GetHeader();

		/// <summary>
		///   Gets the collection of items within an object.
		/// </summary>
		/// <returns>Object items</returns>
		ReadOnlyCollection<string> GetItemList();

		/// <summary>
		///   Gets the size of an item.
		/// </summary>
		/// <param name="itemId">Name of item which size should be retrieved</param>
		int GetItemSize(string itemId);

		/// <summary>
		///   Gets the (byte) data from an item.
		/// </summary>
		/// <param name="itemId">The relative path to the item.</param>
		/// <returns>Item data</returns>
		byte[] GetItemData(string itemId);

		/// <summary>
		///   Sets a header for current object
		/// </summary>
		/// <param name="objectHeader">Object header</param>
		void WriteHeader(ObjectHeader objectHeader);

		/// <summary>
		///   Sets the (byte) data for an item.
		/// </summary>
		/// <param name="itemId">The name of the item to write (not project-scope as in previous implementations)</param>
		/// <param name="itemData">Item data</param>
		/// <param name="itemLength">Actual length of data to write</param>
		/// <returns>The size of the data</returns>
		int WriteItem(string itemId, byte[] itemData, int itemLength);

		/// <summary>
		///   Close current object.
		/// </summary>
		void CloseObject();

		/// <summary>
		///   Close current storage
		/// </summary>
		void CloseStorage();
	}
}
