using System;
using System.Collections.ObjectModel;
using System.Runtime.InteropServices;

namespace Zendelor.Configuration.Framework
{
	/// <summary>
	/// Interface for the ConfigurationController class.
	/// </summary>
	[ComVisible(false)]
	public interface IConfigurationController : IDisposable
	{
		/// <summary>
		/// Returns a list of registered Persistence Providers that is available.
		/// </summary>
		ReadOnlyCollection<string> GetAvailableProviderList();

		/// <summary>
		/// Temporarily sets an available repository provider.
		/// </summary>
		/// <param name="providerName">Name of the provider to use.</param>
		/// <param name="providerArgs">Arguments to pass to the provider.</param>
		void SetRepositoryProvider(string providerName, params object[] providerArgs);

		/// <summary>
		/// Gets the currently used persistence provider object.
		/// </summary>
		IStorageManager StorageManager { get; }

		/// <summary>
		/// Sets the projects repository root.
		/// Note: can only be changed once
		/// </summary>
		/// <param name="projectsRepositoryRoot">The projects repository root.</param>
		void SetProjectsRepositoryRoot(string projectsRepositoryRoot);

		/// <summary>
		/// Does the project exist?
		/// </summary>
		/// <param name="projectPath">Path to the project, relative to current projects repositories root.</param>
		bool ProjectExists(string projectPath);

		/// <summary>
		/// Is a project being used by someone?
		/// Use getProjectLockDescriptor to find out who.
		/// </summary>
		/// <param name="projectPath">Path to the project, relative to current projects repositories root.</param>
		bool ProjectLocked(string projectPath);

		/// <summary>
		/// Gets the client name, username and current date.
		/// </summary>
		string GetProjectLockDescriptor(string projectPath);

		/// <summary>
		/// Gets the project list.
		/// </summary>
		ReadOnlyCollection<string> GetProjectList();

		/// <summary>
		/// Create new project
		/// Write directory structures, and confignfo.xml, and default config files.
		/// </summary>
		void CreateProject(string projectName, string projectLocation, ProjectType projectType, string baseCfgFile);

		/// <summary>
		/// Add project
		/// Create new project within dirstructure and add a name to the project file.
		/// Actually this function adds an existing project source to the project list.
		/// When the project is created it is added to the projectlist anyway.
		/// </summary>
		void AddProject(string projectPath, string projectName);

		/// <summary>
		/// Clone project
		/// Clone an existing project to new directory and add project information to the XML
		/// </summary>
		void CloneProject(string projectPath, string clonedProjectName, string clonedProjectPath);

		/// <summary>
		/// Remove project
		/// </summary>
		void RemoveProject(string projectPath);

		/// <summary>
		/// Completely purge a project from the source repository,
		/// including projectinfo and any other data stored outside the 
		/// projects structure, like Injections, R&amp;D archives etc.
		/// </summary>
		/// <param name="projectPath">Path to the project, relative to the root of project archives</param>
		void PurgeProject(string projectPath);

		/// <summary>
		/// Gets project information
		/// </summary>
		IProjectInfo GetProjectInfo(string projectPath);

		/// <summary>
		/// Opens a project.
		/// </summary>
		/// <param name="projectPath">The project path.</param>
		IProject OpenProject(string projectPath);

		/// <summary>
		/// Save project.
		/// May create backup of last saved project, and removed obsolete backups
		/// according to setup parameters.
		/// </summary>
		/// <param name="project">The project.</param>
		/// <param name="doBackup">if set to <c>true</c> do backup.</param>
		void SaveProject(IProject project, bool doBackup);

		/// <summary>
		/// Exports the project.
		/// Creates a copy of project with all entities in project in another
		/// location and/or another source provider.
		/// </summary>
		/// <param name="project">The project to export.</param>
		/// <param name="targetProvider">The name of the target provider</param>
		/// <param name="targetRepository">The repository within the storage to export to</param>
		/// <param name="targetProjectPath">The name of the target project</param>
		/// <param name="providerArgs">Arguments to the provider.</param>
		void ExportProject(IProject project, string targetProvider, string targetRepository, string targetProjectPath, ConfigurationParts cfgParts, params object[] providerArgs);
	}
}
