/*
 * Implements the configuration controller on top of one storage provider: the constructors open a
 * CManager session, which the project queries, OpenProject and Dispose then share. CreateProject
 * builds project folders and starting instance files on disk. Designer projects are also recorded
 * in a designer configuration XML, whose location comes from a registry override, a legacy
 * program-files path or the common application data folder. GetProjectList, RemoveProject and
 * project creation all read that XML's PROJECTS/PROJECT entries through DGraph objects.
 * SaveProject writes a project's instance and device details; on failure it restores the instance
 * file from the backup StoreCID returned, then throws a ConfigurationOperationException.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Collections.ObjectModel;

using Zendelor.LibDGraph2.Interop;
using Zendelor.Configuration.Framework;

namespace Zendelor.Configuration.XClassify
    {
	/// <summary>
    /// Zendelor configuration module "XClassify.Config" - implements IConfigurationController interface
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(false)]
    public class CController : Framework.IConfigurationController, IDisposable
    {
        #region [ Public Methods ]

        /// <summary>
        /// Opens storage with the default provider and an empty argument array, so the controller
        /// can be used right after construction.
        /// </summary>
        public CController()
        {
            SetRepositoryProvider("XFS");
        }
        /// <summary>
        /// An unsupported provider name makes SetRepositoryProvider throw
        /// InvalidOperationException, so construction itself fails.
        /// </summary>
        public CController(string providerName, params object[] providerArgs)
        {
            SetRepositoryProvider(providerName, providerArgs);
        }

        #region [ Tracing ]
        /// <summary>
        /// Each trace line is prefixed with the class name and the calling method, so this
        /// controller's output can be told apart in shared trace listeners.
        /// </summary>
        internal void trace(string csSource)
        {
            System.Diagnostics.Trace.WriteLine("Zendelor.Configuration.CController::" + csSource);
        }
        internal void trace(string csSource, string message)
        {
            System.Diagnostics.Trace.WriteLine("Zendelor.Configuration.CController::" + csSource + ": " + message);
        }
        /// <summary>
        /// The exception overloads append exc.ToString(), so the trace carries the exception type,
        /// message and stack trace.
        /// </summary>
        internal static void traceException(string csSource, Exception exc)
        {
            System.Diagnostics.Trace.WriteLine("Zendelor.Configuration.CController::" + csSource + ": exception caught " + exc.ToString());
        }
        internal static void traceException(string csSource, Exception exc, string message)
        {
            System.Diagnostics.Trace.WriteLine("Zendelor.Configuration.CController::" + csSource + ": " + message + ": exception caught " + exc.ToString());
        }
        #endregion

        /// <summary>
        /// Uses the indexer rather than Add, so setting the same name twice overwrites the earlier
        /// value instead of throwing; SaveProject passes the whole dictionary to StoreDD.
        /// </summary>
        public void SetProperty(string name, bool value)
        {
            _props[name] = value;
        }
        public ReadOnlyCollection<string> GetAvailableProviderList()
        {
            return CManager.GetAvailableProviderList();
        }
        /// <summary>
        /// Validates the name, then opens a new CManager session with providerArgs. The literal
        /// "XFS" is what goes to OpenStorage, so a caller's spelling such as "xfs" still opens the
        /// same provider.
        /// </summary>
        public void SetRepositoryProvider(string providerName, params object[] providerArgs)
        {            
            Guard.ArgumentNonEmptyString(providerName, "providerName");
            if (!providerName.Equals("XFS", StringComparison.OrdinalIgnoreCase))
            {
                throw new InvalidOperationException("provider " + providerName + " not supported (XFS only)");
            }
            _persistenceManager = new CManager();
            _persistenceManager.OpenStorage("XFS", providerArgs);
        }
        /// <summary>
        /// Returns the session opened by SetRepositoryProvider; it is null after Dispose.
        /// </summary>
        public IStorageManager StorageManager
        {
            get
            {
                return _persistenceManager;
            }
        }
        /// <summary>
        /// The root must be absolute. It is stored only for OpenProject, which hands it to each
        /// Project it creates.
        /// </summary>
        public void SetProjectsRepositoryRoot(string projectsRepositoryRoot)
        {
            Guard.ArgumentNonEmptyString(projectsRepositoryRoot, "providerName");
            checkProjectsRepositoryRoot(projectsRepositoryRoot);
            _repositoryRoot = projectsRepositoryRoot;
        }
        /// <summary>
        /// These project-state queries delegate to static Project helpers and pass them the current
        /// storage session.
        /// </summary>
        public bool ProjectExists(string projectPath)
        {
            return Project.ProjectExists(_persistenceManager, projectPath);
        }
        public bool ProjectLocked(string projectPath)
        {
            return Project.ProjectLocked(_persistenceManager, projectPath);
        }
        public string GetProjectLockDescriptor(string projectPath)
        {
            return Project.GetProjectLockDescriptor(_persistenceManager, projectPath);
        }
        private void checkProjectsRepositoryRoot(string projectsRepositoryRoot)
        {
            // IsPathRooted accepts forms such as C:\Data or \\server\share and rejects Projects\A;
            // whether the folder exists is not checked.
            if (!Path.IsPathRooted(projectsRepositoryRoot))
            {
                throw new System.InvalidOperationException("project repository path " + projectsRepositoryRoot + " invalid");
            }
        }
        /// <returns>legacy path, or new common application data path (if legacy is not defined)</returns>
        private string getDesignerCfgFilePath()
        {
            // The default is a file under the program-files folder. A string ProjectDir value
            // under the registry key replaces it with ProjectDir\Cfg\DesignerCfg.xml.
            string sFullPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles), @"Zendelor\Jalnevo\Designer\Cfg\DesignerCfg.xml");
            // allow for registry override
            Microsoft.Win32.RegistryKey key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(@"Software\Zendelor\Jalnevo\Designer");
            if (key != null)
            {
                object oRegVal = key.GetValue("ProjectDir");
                // Registry values that are not strings, such as a DWORD, are ignored, and the
                // program-files default is kept.
                if (oRegVal != null && oRegVal is string)
                {
                    sFullPath = (string) oRegVal;
                    sFullPath = Path.Combine(sFullPath, @"Cfg\DesignerCfg.xml");
                    trace("getDesignerCfgFilePath", "override DesignerCfgPath=" + sFullPath);
                }
            }
            // If the chosen candidate does not exist, the common application data path is
            // returned, even when that file is missing as well; every caller checks File.Exists
            // itself.
            if (File.Exists(sFullPath))
            {
                trace("getDesignerCfgFilePath", "use a legacy path to DesignerCfg.xml: " + sFullPath);
            }
            else
            {
                sFullPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), @"Zendelor\Designer\Cfg\DesignerCfg.xml");
            }
            return sFullPath;
        }
        /// <summary>
        /// A missing designer configuration file yields an empty list rather than an error.
        /// </summary>
        public ReadOnlyCollection<string> GetProjectList()
        {
            Collection<string> listProjects = new Collection<string>();
            // An ordinal, case-sensitive comparison against the open provider's Name.
            if (_persistenceManager.Provider.Name != "XFS")
            {
                throw new InvalidOperationException("Persistence provider " + _persistenceManager.Provider.Name + ": the repository is not browsable.");
            }
            string designerCfgFilePath = getDesignerCfgFilePath();
            if (File.Exists(designerCfgFilePath))
            {
                DGraph dgDesignerCfg = new DGraphClass();
	            dgDesignerCfg.LoadFromFile(designerCfgFilePath);
	            string sName, sWorkingDirectory;
	            // Each entry's folder is WORKINGDIRECTORY combined with NAME: D:\Work and Invoices
	            // give D:\Work\Invoices, which is the string that gets listed.
	            foreach (DNode projectDesinerCfgNode in dgDesignerCfg.GetDescendants("PROJECTS/PROJECT"))
	            {
		            sName = projectDesinerCfgNode.get_Attribute("NAME");
		            sWorkingDirectory = projectDesinerCfgNode.get_Attribute("WORKINGDIRECTORY");
                    sWorkingDirectory = Path.Combine(sWorkingDirectory, sName);
                    DirectoryInfo di = new DirectoryInfo(Path.Combine(sWorkingDirectory, "Jalnevo"));
                    // An entry whose instance subfolder does not exist is skipped without any
                    // trace.
                    if (di != null && di.Exists)
                    {
                        FileInfo[] zips = di.GetFiles("*.zip", SearchOption.TopDirectoryOnly);
                        FileInfo[] xmls = di.GetFiles("*.xml", SearchOption.TopDirectoryOnly);
                        // A registered folder is listed only if its Jalnevo subfolder holds at
                        // least one top-level .zip or .xml file; registered entries without one
                        // are skipped.
                        if ((zips.Length + xmls.Length) > 0)
                        {
                            listProjects.Add(sWorkingDirectory);
                        }
                    }
	            }
	            // Releases the COM graph at once instead of waiting for its runtime wrapper to be
	            // collected; the IsComObject check lets a graph that is not a COM object pass
	            // untouched.
	            if (System.Runtime.InteropServices.Marshal.IsComObject(dgDesignerCfg)) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(dgDesignerCfg);
            }
            return new ReadOnlyCollection<string>(listProjects);
        }
        /// <summary>
        /// projectDir is cut to its parent before matching, so the entry removed is the one whose
        /// WORKINGDIRECTORY\NAME equals that parent. For D:\Work\Invoices\x that is
        /// D:\Work\Invoices.
        /// </summary>
        private void removeProjectFromDesignerCfg(string projectDir)
        {
            // Any failure, including a load or save error, is only traced, so RemoveProject never
            // reports it to its caller.
            try
            {
                string designerCfgFilePath = getDesignerCfgFilePath();
                if (File.Exists(designerCfgFilePath))
                {
		            projectDir = Path.GetDirectoryName(projectDir);
                    DGraph dgDesignerCfg = new DGraphClass();
                    dgDesignerCfg.LoadFromFile(designerCfgFilePath);
                    DNode nodeProjectInfoDesignerCfg = null;
                    string sName, sWorkingDirectory;
                    foreach (DNode projectDesinerCfgNode in dgDesignerCfg.GetDescendants("PROJECTS/PROJECT"))
                    {
                        sName = projectDesinerCfgNode.get_Attribute("NAME");
                        sWorkingDirectory = projectDesinerCfgNode.get_Attribute("WORKINGDIRECTORY");
                        sWorkingDirectory = Path.Combine(sWorkingDirectory, sName);
                        // Case-insensitive match; the loop stops at the first hit, so only that
                        // entry is removed.
                        if (sWorkingDirectory.Equals(projectDir, StringComparison.OrdinalIgnoreCase))
                        {
                            trace("removeProjectFromDesignerCfg", "project path " + sWorkingDirectory + " found in DesignerCfg.xml");
                            nodeProjectInfoDesignerCfg = projectDesinerCfgNode;
                            break;
                        }
                    }
                    if (nodeProjectInfoDesignerCfg != null)
                    {
                        nodeProjectInfoDesignerCfg.RemoveFromGraph(true);
                        // The file is rewritten only when a matching entry was found.
                        dgDesignerCfg.WriteFormattedXML = true;
                        dgDesignerCfg.SaveToXMLFile(designerCfgFilePath);
                    }
                    if (System.Runtime.InteropServices.Marshal.IsComObject(dgDesignerCfg)) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(dgDesignerCfg);
                }
            }
            catch(Exception ex)
            {
                trace("removeProjectFromDesignerCfg", "exception occurs: " + ex.ToString());
            }
        }
        private void addProjectToDesignerCfg(string projectName, string projectDir)
        {
            try
            {
                string designerCfgFilePath = getDesignerCfgFilePath();
                if (File.Exists(designerCfgFilePath))
                {
                    // The parent becomes WORKINGDIRECTORY: for D:\Work\Invoices it stores D:\Work
                    // with NAME Invoices, and GetProjectList later rebuilds D:\Work\Invoices from
                    // them.
                    projectDir = Path.GetDirectoryName(projectDir);
                    DGraph dgDesignerCfg = new DGraphClass();
                    dgDesignerCfg.LoadFromFile(designerCfgFilePath);
                    string sName, sWorkingDirectory;
                    foreach (DNode projectDesinerCfgNode in dgDesignerCfg.GetDescendants("PROJECTS/PROJECT"))
                    {
                        sName = projectDesinerCfgNode.get_Attribute("NAME");
                        sWorkingDirectory = projectDesinerCfgNode.get_Attribute("WORKINGDIRECTORY");
                        sWorkingDirectory = Path.Combine(sWorkingDirectory, sName);
                        // On a case-insensitive match the method returns early and the file is not
                        // saved.
                        if (sWorkingDirectory.Equals(projectDir, StringComparison.OrdinalIgnoreCase))
                        {
                            trace("addProjectToDesignerCfg", "project path " + sWorkingDirectory + " already registered in DesignerCfg.xml");
                            return;
                        }
                    }
                    
                    // register a project which is not yet known
                    DNode nodeProjectsDesignerCfg = dgDesignerCfg.Root.CreateDescendant("PROJECTS");
                    DNode nodeProjectInfoDesignerCfg = nodeProjectsDesignerCfg.CreateChild("PROJECT", false);
                    nodeProjectInfoDesignerCfg.set_Attribute("NAME", projectName);
                    nodeProjectInfoDesignerCfg.set_Attribute("WORKINGDIRECTORY", projectDir);                    
                    dgDesignerCfg.WriteFormattedXML = true;
                    dgDesignerCfg.SaveToXMLFile(designerCfgFilePath);
                    if (System.Runtime.InteropServices.Marshal.IsComObject(dgDesignerCfg)) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(dgDesignerCfg);
                }
            }
            catch(Exception ex)
            {
                trace("addProjectToDesignerCfg", "exception occurs: " + ex.ToString());
            }
        }
        /// <summary>
        /// Validates every argument and requires projectLocation to exist before anything is
        /// created. The project folder is projectLocation combined with projectName.
        /// Directory.CreateDirectory does not fail on folders that already exist.
        /// </summary>
        public void CreateProject(string projectName, string projectLocation, Framework.ProjectType projectType, string baseCfgFile)
        {
            Guard.ArgumentNonEmptyString(projectName, "projectName");
            Guard.ArgumentNonEmptyString(projectLocation, "projectLocation");
            Guard.ArgumentNonEmptyString(baseCfgFile, "baseCfgFile");
            // Rejects integers cast to ProjectType that name no defined member. The switch default
            // still throws for defined values that have no case.
            if (!Enum.IsDefined(typeof(ProjectType), projectType))
            {
                throw new ArgumentException("projectType");
            }
            if (!Directory.Exists(projectLocation))
            {
                throw new InvalidOperationException("project location " + projectLocation + " does not exist");
            }
            Guard.DirectoryCanBeDeleted(projectLocation);
            switch (projectType)
            {
                case ProjectType.Designer:
                    {
                        // Designer layout: the project folder holds the instance folder, its
                        // backup folder, Benchmark, Cfg, and an Images tree with five subfolders.
                        string projectDirectory = Path.Combine(projectLocation, projectName);
                        Directory.CreateDirectory(projectDirectory);
                        Directory.CreateDirectory(Path.Combine(projectDirectory, "Jalnevo"));
                        Directory.CreateDirectory(Path.Combine(projectDirectory, "Jalnevo_Backup"));
                        Directory.CreateDirectory(Path.Combine(projectDirectory, "Benchmark"));
                        Directory.CreateDirectory(Path.Combine(projectDirectory, "Cfg"));
                        Directory.CreateDirectory(Path.Combine(projectDirectory, "Images"));
                        Directory.CreateDirectory(Path.Combine(projectDirectory, @"Images\Original_Images"));
                        Directory.CreateDirectory(Path.Combine(projectDirectory, @"Images\Original_Pagetypes"));
                        Directory.CreateDirectory(Path.Combine(projectDirectory, @"Images\Rotated_Images"));
                        Directory.CreateDirectory(Path.Combine(projectDirectory, @"Images\Rotated_Pagetypes"));
                        Directory.CreateDirectory(Path.Combine(projectDirectory, @"Images\Temp"));

                        DCID.Interop.CID cid = new DCID.Interop.CIDClass();
                        // Designer projects start from baseCfgFile, read as text. The version
                        // fields below then reset it to the project's first instance.
                        cid.LoadFromFile(baseCfgFile, EPersistFormat.peText);
                        // The new instance starts at version 0.0.1, matching the file name
                        // Jalnevo_0_0_1.zip.
                        cid.BaseConfiguration.Version = 1;
                        cid.Control.CurrentVersion.Major = 0;
                        cid.Control.CurrentVersion.Minor = 0;
                        cid.Control.CurrentVersion.Revision = 1;
                        string cfgInstanceFile = Path.Combine(projectDirectory, "Jalnevo", "Jalnevo_0_0_1.zip");
                        cid.SaveToFile(cfgInstanceFile, EPersistFormat.pexml | EPersistFormat.penetDGraph);

	                    DGraph dgProject = new DGraphClass();
	                    // Project.zip stores the benchmark and image folders as relative paths,
	                    // .\Benchmark and .\Images, rather than absolute ones.
	                    dgProject.CreateDescendant("/BENCHMARK").CreateChild("BATCHDIRECTORY", false).SetValueString(@".\Benchmark");
	                    dgProject.CreateDescendant("/IMAGES").set_Attribute("PATH", @".\Images");
	                    dgProject.CreateDescendant("/REGIONTEMPLATES");
	                    dgProject.CreateDescendant("/DOCTEMPLATES");
	                    dgProject.CreateDescendant("/REGULAREXPRESSIONTEMPLATES");
	                    dgProject.CreateDescendant("/IMAGECATCHER");
	                    dgProject.CreateDescendant("/SETTINGS").set_Attribute("IMAGETYPE", "TIF");
	                    dgProject.CreateDescendant("SERIALIZATION").CreateChild("ASKED_FOR_CID_SPLIT", false).SetValueBool(true);
	                    dgProject.SaveToFile(EPersistFormat.pexml | EPersistFormat.penetDGraph, Path.Combine(projectDirectory, @"Cfg\Project.zip"));

                        // Registration runs last, and its errors are only traced. A project whose
                        // folders and files were written is therefore kept even if registration
                        // fails.
                        addProjectToDesignerCfg(projectName, projectDirectory);
                        break;
                    }
                // Server projects get only the Jalnevo folders, start from a fresh instance instead
                // of baseCfgFile, and are not registered in DesignerCfg.xml.
                case ProjectType.Server:
			        {
                        string projectDirectory = Path.Combine(projectLocation, projectName);
                        Directory.CreateDirectory(projectDirectory);
                        Directory.CreateDirectory(Path.Combine(projectDirectory, "Jalnevo"));
                        Directory.CreateDirectory(Path.Combine(projectDirectory, "Jalnevo_Backup"));

                        // Only Revision is set on the version here. Major and Minor keep the
                        // values a new CID starts with.
                        DCID.Interop.CID JalnevoCID = new DCID.Interop.CIDClass();
	                    JalnevoCID.BaseConfiguration.Version = 1;
                        JalnevoCID.BaseConfiguration.LanguageID = 1033;
	                    JalnevoCID.Control.CurrentVersion.Revision = 1;
                        Utilities.SetSysCfgFlag(JalnevoCID, true);
                        string cfgInstanceFile = Path.Combine(projectDirectory, "Jalnevo", "Jalnevo_0_0_1.zip");
	                    JalnevoCID.SaveToFile(cfgInstanceFile, EPersistFormat.pexml | EPersistFormat.penetDGraph);
                        break;
			        }
                default:
                    throw new ArgumentException("projectType");
            }
        }
        public void AddProject(string projectPath, string projectName)
        {
		    throw new Exception("The method or operation is not implemented.");
        }
        public void CloneProject(string projectPath, string clonedProjectName, string clonedProjectPath)
        {
		    throw new Exception("The method or operation is not implemented.");
	    }
        /// <summary>
        /// Removes only the designer configuration entry, and no files on disk. A missing entry or
        /// file raises no error.
        /// </summary>
        public void RemoveProject(string projectPath)
        {
            removeProjectFromDesignerCfg(projectPath);
        }
        public void PurgeProject(string projectPath)
        {
            throw new Exception("The method or operation is not implemented.");
        }
        /// <summary>
        /// Builds a new ProjectInfo on each call, with no caching.
        /// </summary>
        public IProjectInfo GetProjectInfo(string projectPath)
        {
            return new ProjectInfo(this, projectPath);
        }
        /// <summary>
        /// Each call creates a new Project bound to _repositoryRoot, which stays null until
        /// SetProjectsRepositoryRoot has run.
        /// </summary>
        public IProject OpenProject(string projectPath)
        {
            return new Project(_repositoryRoot, projectPath, _persistenceManager);
        }
        /// <summary>
        /// project must be a Project: for any other IProject the as cast yields null, and the first
        /// member access throws inside the try, where the exception is wrapped. initialPath is
        /// captured before PrepareForSaving and StoreCID, because CurrentCidPath can then point at
        /// an interim file.
        /// </summary>
        public void SaveProject(IProject project, bool doBackup)
        {
            trace("SaveProject", "doBackup=" + doBackup);
            string initialPath = string.Empty, interimPath = string.Empty, backupPath = string.Empty;
            bool designerConfigSaved = false;
            try
            {
                #region [ save the main configuration instance ]
                Project _project = (project as Project);
                initialPath = _project.CurrentCidPath;
                // Without a backup, the fixed string ":::" is passed to StoreDD in place of the
                // current version stamp.
                string _currentVs = doBackup ? _project.CurrentVersionStamp : ":::";
                _project.PrepareForSaving();
                backupPath = _project.StoreCID(true);
                interimPath = _project.CurrentCidPath;
                #endregion

                #region [ save the device details ]
                if (_project.IsInjected)
                {
                    // The flag is set before StoreDD runs. A failure inside StoreDD therefore
                    // still counts as device details written, and Recovered stays false below.
                    designerConfigSaved = true;
                    _project.StoreDD(doBackup, _currentVs, _props);
                }
                #endregion
            }
            catch (Exception exc)
            {
                traceException("SaveProject", exc);

                ConfigurationOperationException configOpExc;
                bool modifyException = false;
                // A ConfigurationOperationException is rethrown as it is, keeping its own
                // Recoverable and Recovered values. Any other exception is wrapped as a Save
                // failure.
                if (exc is ConfigurationOperationException)
                {
                    configOpExc = exc as ConfigurationOperationException;
                }
                else
                {
                    modifyException = true;
                    configOpExc = new ConfigurationOperationException("Project save operation failed", exc);
                    configOpExc.Operation = ConfigurationOperation.Save;
                }

				// Restoring is attempted only when StoreCID returned a backup. A failure before
				// that leaves backupPath empty, and the exception is thrown with no restore data.
				if (!string.IsNullOrEmpty(backupPath))
                {
                    configOpExc.Data.Add("backupfile_cid1", backupPath);

					if (modifyException)
					{
						configOpExc.Recoverable = true;
					}

					try
					{	
						// restore CID from the backup
						File.Copy(backupPath, initialPath, true);

						// Recovered is set only on a wrapped exception and only when device
						// details were not being written, because copying the instance file back
						// cannot undo them.
						if (modifyException && designerConfigSaved == false)
						{
							configOpExc.Recovered = true;
						}

						configOpExc.Data.Add("recoveredfile_cid1", initialPath);

						// if different from the backup one, delete the interim file created for saving
						if (File.Exists(interimPath) && !interimPath.Equals(initialPath, StringComparison.OrdinalIgnoreCase))
						{
							File.Delete(interimPath);
						}
					}
					catch (Exception exc2)
					{
						// A failed restore is added to the same exception rather than replacing
						// it, so callers still catch the original save error.
						traceException("SaveProject", exc2, "recovering CID file " + backupPath);

						configOpExc.AddException(exc2);
					}
                }
                throw configOpExc;
            }
        }
        /// <summary>
        /// Opens a separate CManager on the target provider, disposed by the using block. Device
        /// details are written only for injected projects; for other projects nothing is written.
        /// </summary>
        public void ExportProject(IProject project, string targetProvider, string targetRepository, string targetProjectPath, ConfigurationParts cfgParts, params object[] providerArgs)
        {
            Project _project = (project as Project);
            using (IStorageManager target = new CManager())
            {
                target.OpenStorage(targetProvider, providerArgs);
                target.SetRepositoryRoot(targetRepository);
                // Writability is checked after SetRepositoryRoot, so the check applies to
                // targetRepository.
                if (!target.IsWritable())
                {
                    throw new InvalidOperationException("StorageManager " + targetProvider + " " + targetRepository + " is not writable");
                }
                if (project.IsInjected)
                {
                    _project.StoreDD(target, targetProjectPath);
                }
            }
        }
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        #endregion

        #region [ Private Members ]
        /// <summary>
        /// The storage session shared by the project queries, OpenProject and StorageManager.
        /// SetRepositoryProvider replaces it, and Dispose closes it.
        /// </summary>
        private CManager _persistenceManager = null;

        private string _repositoryRoot;

        private bool disposed = false;
        /// <summary>
        /// Named flags set through SetProperty, handed as a whole to StoreDD during SaveProject.
        /// </summary>
        private Dictionary<string, bool> _props = new Dictionary<string, bool>();
        /// <summary>
        /// Closes storage before disposing the manager. Setting disposed makes repeated Dispose
        /// calls do nothing.
        /// </summary>
        private void Dispose(bool disposing)
        {
            if (!disposed)
            {
                if (_persistenceManager != null)
                {
                    _persistenceManager.CloseStorage();
                    ((IDisposable)_persistenceManager).Dispose();
                    _persistenceManager = null;
                }
            }
            disposed = true;
        }
        #endregion
    }
}
