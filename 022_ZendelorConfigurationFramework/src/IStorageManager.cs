using System;
using System.Collections.ObjectModel;
using System.Runtime.InteropServices;

namespace Zendelor.Configuration.Framework
{
	/// <summary>
	/// An API to the configaration datasources.
	/// This interface provides all functions needed to access configuration data,
	/// while hiding the implementation data store.
	/// The actual implementation can be extracted to a plug in,
	/// if this interface is strictly followed.
	/// 
	/// Please note that the configuration can contain the data of many projects.
	/// Each project belongs to one provider.
	/// These providers can be:
	///  * File
	///  * Database
	///  * DICOM?
	/// 
	/// The object model that must be satisfied is like this:
	/// - Storages (a number of storage providers, for example File and Database)
	/// - Projects
	/// - ProjectObjects (headers, recognizers, systems, protocols etc.)
	/// 
	/// The interface is also explicitly supporting the access to a generic remote
	/// configuration setup accessible through services. This remote configuration
	/// can consist of several configuration sources.
	/// 
	/// This API also should provide ways to rename Projects and ConfigObjects
	/// </summary>
	[ComVisible(false)]
	public interface IStorageManager : IDisposable
	{
		/// <summary>
		/// The StorageManager supports several repositories (units) per type.
		/// </summary>
		bool MultipleRepositoryAvailable { get; }

		/// <summary>
		/// Gets all available repositories (units) within the StorageManager.
		/// Empty if MultipleRepositoryAvailable == false
		/// </summary>
		ReadOnlyCollection<string> GetRepositoryList();

		/// <summary>
		/// Set the root of repositories
		/// </summary>
		void SetRepositoryRoot(string repositoryRoot);

		/// <summary>
		/// Root most recently passed to SetRepositoryRoot; providers resolve project paths against
		/// it.
		/// </summary>
		string RepositoryRoot { get; }

		/// <summary>
		/// Is the selected Repository looking like a browsable storage?
		/// </summary>
		bool RepositoryBrowsable { get; }

		/// <summary>
		/// Open the ConfigurationData
		/// Gets the collection of projects.
		/// </summary>
		/// <param name="providerName">The name of the provider to use (how is a provider identified best?)</param>
		/// <param name="providerArgs">Extra parameters to pass to the provider</param>
		/// <returns>The storage provider instance</returns>
		IPersistenceProvider OpenStorage(string providerName, params object[] providerArgs);

		/// <summary>
		///   Closes the storage currently open, and all related projects.
		///   Will save if necessary.
		///   There can be only one storage open at any time.
		/// </summary>
		void CloseStorage();

		/// <summary>
		/// Provides the provider instance
		/// </summary>
		IPersistenceProvider Provider { get; }

		/// <summary>
		/// How much storage space is available in current storage (coarse units)?
		/// </summary>
		long GetFreeSpace();

		/// <summary>
		/// Is storage writable?
		/// </summary>
		bool IsWritable();

		/// <summary>
		/// Load a project from of a project stored in our ProjectObject format.
		/// Actually we'd better find who needs to know and decouple as much as possible without causing an assemblby refernec to "higher" projects.
		/// We can do this either by the assembly being a ConfigurationControllerPlugin for the config or by the external iApplication framework once we have an application toplevel
		/// </summary>
		/// <param name="objectPath">The name of the project</param>
		/// <param name="typeName">The "fake" typename to use (we cheat in the current implementation)</param>
		/// <param name="ctorArgs">An array of arguments to the ctor of the type</param>
		/// <returns>The proper, raw project instance - raw because you probably want an ICSProject instead, but we don't want a fierce dependency up the food-chain</returns>
		object OpenProjectInstance(string objectPath, string typeName, params object[] ctorArgs);

		/// <summary>
		/// Gets the collection of all available projects.
		/// </summary>
		ReadOnlyCollection<string> GetProjectList();

		/// <summary>
		/// Finds out if a project exists.
		/// </summary>
		/// <param name="objectPath">The name of the project.</param>
		/// <returns>True if the project exist within the current data source.</returns>
		bool ProjectExists(string objectPath);

		/// <summary>
		/// Delete a project with all it's associated data
		/// and any other file let behind by injections etc.
		/// </summary>
		void PurgeProject(string objectPath);

		/// <summary>
		/// Move a project to a different storage (move means delete in old storage).
		/// </summary>
		/// <param name="objectPath">The relative name of the project to export.</param>
		/// <param name="targetProvider">The name of the target provider</param>
		/// <param name="targetRepository">The repository within the storage to export to</param>
		/// <param name="targetProjectPath">The name of the target project</param>
		/// <param name="providerArgs">Arguments to the new provider.</param>
		void TransferProject(string objectPath, string targetProvider, string targetRepository, string targetProjectPath, params object[] providerArgs);

		/// <summary>
		/// Create project
		/// </summary>
		/// <param name="objectPath">The relative name of the project to CreateProject</param>
		/// <returns>An ObjectId of the new project</returns>
		object CreateProject(string objectPath);
		
		/// <summary>
		///   Opens a project
		///   There are invariably more functions for reading more project data.
		///   These functions will need the object id from OpenProject at this time
		/// </summary>
		/// <param name="objectPath">The name of the project to open.</param>
		/// <returns>An ObjectId used for reading project stuff</returns>
		object OpenProject(string objectPath);

		/// <summary>
		/// Will the supplied project have any items?
		/// So can we read anything from it?
		/// </summary>
		/// <param name="objectId">The ObjectId of an opened project</param>
		/// <returns>True if the project object exists within the current data source.</returns>
		bool ItemsExist(object objectId);

		/// <summary>
		/// Close the project with the specified object identifier.
		/// </summary>
		/// <param name="objectId">The object identifier.</param>
		void CloseProject(object objectId);

		/// <summary>
		/// Gets the header of a project. Used for Project version checking.
		/// </summary>
		ObjectHeader GetHeader(object objectId);

		/// <summary>
		/// Gets the collection of items within a project.
		/// </summary>
		ReadOnlyCollection<string> GetItemList(object objectId);

		/// <summary>
		/// Gets the size of an project object.
		/// </summary>
		/// <param name="objectId">The ObjectId of an opened project</param>
		/// <param name="itemId">The name of the object</param>
		int GetItemSize(object objectId, string itemId);

		/// <summary>
		/// Gets the (byte) data from an object.
		/// </summary>
		/// <param name="objectId">The ObjectId of an opened project</param>
		/// <param name="itemId">Id of the item</param>
		byte[] GetItemData(object objectId, string itemId);

		/// <summary>
		/// Gets the deserialized object as an object reference (which may need to be cast to a specific type)
		/// </summary>
		object GetItemDataAsObject(object objectId, string itemId);

		/// <summary>
		/// Sets a header object, used for project versioning control
		/// </summary>
		void WriteHeader(object objectId, ObjectHeader projectHeader);

		/// <summary>
		/// Sets the (byte) data for an object.
		/// </summary>
		/// <param name="objectId">The ObjectId of an opened project</param>
		/// <param name="itemId">The name/id of the item to write (not project-scope as in previous implementations)</param>
		/// <param name="itemData">The data to write</param>
		/// <returns>The size of the data</returns>
		int WriteItem(object objectId, string itemId, byte[] itemData);

		/// <summary>
		/// Sets the (byte) data for an object.
		/// </summary>
		/// <param name="objectId">The ObjectId of an opened project</param>
		/// <param name="itemId">The name/id of the item to write (not project-scope as in previous implementations)</param>
		/// <param name="serializableItem">The data to write</param>
		/// <returns>The size of the data</returns>
		int WriteItem(object objectId, string itemId, object serializableItem);
	}
}
