/*
 * Opens one configuration project, given either its folder or the path of its CID file inside the
 * Jalnevo subfolder, and keeps it open until Dispose. While the project is open, a lock file in
 * the project folder is held. The CID is loaded as a COM object and, when the project is injected,
 * a DDRoot is loaded from the Classification folder, and its version is kept in step with the CID
 * version. Saving runs in a set order: PrepareForSaving bumps the revision, then StoreCID writes a
 * new version-named CID file and StoreDD saves the DD, with verified backups under Jalnevo_Backup.
 * Recognition configurations are read from and written into the CID's "ConText" custom node.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using Zendelor.DCID.Interop;
using Zendelor.LibDGraph2.Interop;
using Zendelor.Configuration.Framework;
using System.IO;
using System.Runtime.InteropServices;

namespace Zendelor.Configuration.XClassify
{
    /// <summary>
    /// Ties three resources to one lifetime: the lock file, the CID COM object and the optional
    /// DDRoot. The constructor acquires them in that order and Dispose releases them, so every
    /// instance must be disposed for the project to be openable again.
    /// </summary>
    internal class Project : IProject, IDisposable
    {
        /// <summary>
        /// Marker file in the project folder. ProjectLocked only tests that it exists, the
        /// constructor creates it with CreateNew, and Dispose deletes it.
        /// </summary>
        private const string csLockFile = "ProjectIsActive.tmp";
        /// <summary>
        /// Subfolder holding the DD files root.xcc and data. It is also the repository root handed
        /// to the storage manager.
        /// </summary>
        private const string csXCfgFolder = "Classification";

        private string _projectName;
        private string _projectPath;

        /// <summary>
        /// Caller-supplied manager, used for every DDRoot load here, including the verification
        /// reloads in StoreDD.
        /// </summary>
        private IStorageManager _persistenceManager;

        /// <summary>
        /// Set to true only as the constructor's last step and reset by Dispose. The GetCID, GetDD
        /// and reco methods throw while it is false.
        /// </summary>
        private bool _projectOpened = false;
        /// <summary>
        /// Read from the CID's inject flag at open, then switched by Inject and Deinject. It
        /// decides whether _ddRoot is expected to be non-null.
        /// </summary>
        private bool _projectInjected = false;

        /// <summary>
        /// Starts as the file that was opened. After StoreCID it points to the newly written,
        /// version-named file, so a later backup moves that file.
        /// </summary>
        private string _cidPath;
        /// <summary>
        /// Version text of the CID as loaded, refreshed only by StoreCID. Callers pass it back to
        /// StoreDD to name the backup folder.
        /// </summary>
        private string _currentVersionStamp;
        private CID _CID = null;

        /// <summary>
        /// Captured once from the CID's current version in the constructor. The Assign calls below
        /// copy from this reference into _projectVersion.
        /// </summary>
        private Zendelor.DCID.Interop.IVersion _cidVersion;

        /// <summary>
        /// Refers to the DDRoot's Version when the project is injected, and otherwise to a Version
        /// built from _cidVersion. Its text forms the CID file name.
        /// </summary>
        private Version _projectVersion;

        private string _ddPath;
        private DDRoot _ddRoot = null;

        /// <summary>
        /// Stays System unless the constructor finds that the CID is not a system configuration
        /// project.
        /// </summary>
        private ProjectType _projectType = ProjectType.System;

        /// <summary>
        /// Kept open for the object's lifetime with FileShare.None, so no other process can open
        /// the lock file while this instance holds it.
        /// </summary>
        private StreamWriter _lockStream;

        private Project() { }

        /// <summary>
        /// The trace helpers all prefix the message with the class name and the calling member's
        /// name.
        /// </summary>
        internal static void trace(string csSource, string message)
        {
            System.Diagnostics.Trace.WriteLine("Zendelor.Configuration.Project::" + csSource + ": " + message);
        }

        /// <summary>
        /// Formats with string.Format, so a placeholder index with no matching argument throws
        /// FormatException.
        /// </summary>
        static private void trace(string source, string format, params object[] args)
        {
            string s = string.Format(format, args);
            System.Diagnostics.Trace.WriteLine("Zendelor.Configuration.Project::" + source + ": " + s);
        }

        internal static void traceException(string csSource, Exception exc)
        {
            System.Diagnostics.Trace.WriteLine("Zendelor.Configuration.Project::" + csSource + ": exception caught " + exc.ToString());
        }

        internal static void traceException(string csSource, Exception exc, string message)
        {
            System.Diagnostics.Trace.WriteLine("Zendelor.Configuration.Project::" + csSource + ": " + message + ": exception caught " + exc.ToString());
        }


        #region Ctor

        /// <summary>
        /// Accepts a .zip or .xml CID file path, or a project folder. It derives the project name
        /// and folder, takes the lock, loads the CID, checks that the project type matches the
        /// Cfg\Project.zip marker, and loads the DD if the project is injected. Any failure
        /// releases what was acquired and rethrows.
        /// </summary>
        public Project(string projectsRepositoryRoot, string projectPath, IStorageManager persistenceManager)
        {
            try
            {
                trace(".ctor", "open " + projectPath);

                // initialize from parameters
                if (isCidPath(projectPath))
                {
                    // With a file path, the file itself must exist. getCidPath then returns the
                    // path unchanged.
                    if (!File.Exists(projectPath))
                        throw new InvalidDataException("Invalid project path " + projectPath);
                    _cidPath = getCidPath(projectPath);
                    // Example: for C:\Repo\Sample\Jalnevo\Jalnevo_1.zip the directory splits into
                    // C:, Repo, Sample, Jalnevo, so the name taken from parts[Length - 2] is
                    // Sample.
                    string[] parts = Path.GetDirectoryName(projectPath).Split(Path.DirectorySeparatorChar);
                    // Fewer than three parts means there is no project folder above the CID's
                    // folder. For example, C:\Jalnevo\x.zip splits into only two parts.
                    if (parts.Length < 3)
                        throw new InvalidDataException("Invalid project path " + projectPath + ", ...\\<Project>\\Jalnevo\\JalnevoXXX.zip expected.");
                    _projectName = parts[parts.Length - 2];
                    // Goes up two levels, from the file to Jalnevo to the project folder. In the
                    // example this gives C:\Repo\Sample.
                    projectPath = Path.GetDirectoryName(Path.GetDirectoryName(projectPath));
                    trace(".ctor", "fixed projectPath " + projectPath);
                }
                else
                {
                    // With a folder path, the folder must exist, and getCidPath throws unless it
                    // has a Jalnevo subfolder.
                    if (!Directory.Exists(projectPath))
                        throw new InvalidDataException("Invalid project path " + projectPath);
                    _cidPath = getCidPath(projectPath);

                    string[] parts = projectPath.Split(Path.DirectorySeparatorChar);
                    // The project name is the last path segment. For C:\Repo\Sample it is Sample.
                    _projectName = parts[parts.Length - 1];
                }

                string lockFilePath = Path.Combine(projectPath, csLockFile);
                // Refuses to open when another instance, or a leftover file, has already marked
                // the project as active.
                if (ProjectLocked(persistenceManager, projectPath))
                    throw new InvalidOperationException("Lock file '" + lockFilePath + "' found");

                // CreateNew throws IOException if the lock file appears between the check above
                // and this call, so at most one opener gets the file.
                StreamWriter writer = new StreamWriter(new FileStream(lockFilePath, FileMode.CreateNew, FileAccess.Write, FileShare.None));
                writer.WriteLine("Editor");
                writer.Flush();
                // Stored only after the write succeeds. From here on, the catch block's
                // Dispose(false) deletes the lock file again.
                _lockStream = writer;

                _persistenceManager = persistenceManager;
                _projectPath = projectPath;
                _ddPath = Path.Combine(_projectPath, csXCfgFolder);

                trace(".ctor", "projectName=" + _projectName + " cidPath=" + _cidPath + " ddPath=" + _ddPath);

                // load CID
                _persistenceManager.SetRepositoryRoot(_ddPath);
                // The CID is loaded as XML here, while StoreCID writes it in PF_XCP format.
                _CID = new CIDClass();
                _CID.LoadFromFile(_cidPath, EPersistFormat.PF_XML);

                _cidVersion = _CID.Control.CurrentVersion;
                Version v = new Version(_cidVersion);
                // The stamp is the CID version's text at open time. StoreCID replaces it with the
                // newly saved version.
                _currentVersionStamp = v.ToString();

                // determine project type
                bool isSysCfgProject = Utilities.IsSysCfgProject(_CID);
                // Marker file whose presence separates a Jalnevo project from a system project.
                // The two mismatch checks below reject any disagreement with the CID.
                string sysCfgProjectPath = Path.Combine(_projectPath, @"Cfg\Project.zip");
                // This flag is true when Cfg\Project.zip is absent. The two checks below use it
                // with that meaning: a system project must not have the file, and an jalnevo
                // project must have it.
                bool hasSysCfgProjectPath = !File.Exists(sysCfgProjectPath);

                if (isSysCfgProject && !hasSysCfgProjectPath)
                    throw new InvalidDataException("Mismatch: system project " + _cidPath + " should not contain the file " + sysCfgProjectPath);

                if (!isSysCfgProject && hasSysCfgProjectPath)
                    throw new InvalidDataException("Mismatch: jalnevo project " + _cidPath + " must contain the file " + sysCfgProjectPath);

                // Only a project that passed the mismatch checks and is not a system project
                // becomes Jalnevo.
                if (!isSysCfgProject)
                    _projectType = ProjectType.Jalnevo;

                // check the project name from the path vs. the one in the CID
                string cidProjectName = _CID.Control.Client;
                // A client name differing from the folder name only produces a trace, not an
                // error. An empty client name skips the comparison.
                if (!string.IsNullOrEmpty(cidProjectName) && !cidProjectName.Equals(_projectName, StringComparison.OrdinalIgnoreCase))
                {
                    trace(".ctor", "mismatch projectName=" + _projectName + " vs. cidProjectName=" + cidProjectName);
                }

                _projectInjected = Utilities.IsProjectInjected(_CID);

                // An injected project must already have a loadable DD in the Classification
                // folder. Otherwise the DDRoot constructor's exception aborts the open.
                if (_projectInjected)
                {
                    // load DD
                    _ddRoot = new DDRoot(_ddPath, persistenceManager);
                    //  cross-check & sync
                    Utilities.CheckCIDvsDD(_CID, _ddRoot, false);

                    // For injected projects the DD's version object becomes the project version,
                    // so later Assign calls update the DD's version.
                    _projectVersion = _ddRoot.Version;

                    // check the project name from the path vs. the one in the DD
                    if (!_ddRoot.Name.Equals(_projectName, StringComparison.OrdinalIgnoreCase))
                    {
                        trace(".ctor", "warning: mismatch projectName=" + _projectName + " vs. ddProjectName=" + _ddRoot.Name);
                    }
                }
                else
                {
                    // Without a DD, the project version is built from the CID version.
                    _projectVersion = new Version(_cidVersion);
                }

                _projectOpened = true;
            }
            catch (Exception exc)
            {
                // Dispose(false) deletes the lock file only if it was created, and releases the
                // CID and DD if they were loaded, before the exception is rethrown.
                traceException(".ctor", exc, "opening projectPath=" + projectPath);
                Dispose(false);
                throw exc;
            }
        }

        #endregion
        #region Utility Methods

        public string CurrentCidPath
        {
            get
            {
                return _cidPath;
            }
        }

        /// <summary>
        /// Holds the version text as of opening or the last StoreCID, even after PrepareForSaving
        /// or SetVersion changed the CID version.
        /// </summary>
        public string CurrentVersionStamp
        {
            get
            {
                return _currentVersionStamp;
            }
        }

        /// <summary>
        /// Decides only by extension, ignoring case. "P.ZIP" and "p.xml" count as file paths, and
        /// so would a folder with such a name.
        /// </summary>
        private static bool isCidPath(string projectPath)
        {
            return Path.GetExtension(projectPath).Equals(".zip", StringComparison.OrdinalIgnoreCase) ||
                Path.GetExtension(projectPath).Equals(".xml", StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// A .zip or .xml path is used as it is. For a folder, the project file is picked from its
        /// Jalnevo subfolder, which must exist.
        /// </summary>
        private static string getCidPath(string projectPath)
        {
            // A file path is returned as given. Its existence is checked by the callers.
            if (isCidPath(projectPath))
                return projectPath;

            string jalnevoFolder = Path.Combine(projectPath, "Jalnevo");
            if (!Directory.Exists(jalnevoFolder))
                throw new InvalidDataException("Invalid project " + projectPath + ": subfolder Jalnevo does not exists");

            DirectoryInfo jalnevoDir = new DirectoryInfo(jalnevoFolder);

            return ProjectInfo.GetProjectFile(projectPath, jalnevoDir);
        }

        /// <summary>
        /// Uses the same extension rule as isCidPath: a file path must name an existing file, and
        /// anything else must be an existing folder.
        /// </summary>
        public static bool ProjectExists(IStorageManager persistenceManager, string projectPath)
        {
            if (isCidPath(projectPath))
                return File.Exists(projectPath);
            else
                return Directory.Exists(projectPath);
        }

        /// <summary>
        /// Resolves a file path to its project folder two levels up, then tests only whether the
        /// lock file exists. A leftover file from a crashed session also counts as locked.
        /// </summary>
        public static bool ProjectLocked(IStorageManager persistenceManager, string projectPath)
        {
            // get the project path
            if (isCidPath(projectPath))
            {
                if (!File.Exists(projectPath))
                    throw new InvalidDataException("Invalid project path " + projectPath);
                projectPath = Path.GetDirectoryName(Path.GetDirectoryName(projectPath));
            }

            string lockFilePath = Path.Combine(projectPath, csLockFile);
            return File.Exists(lockFilePath);
        }

        /// <summary>
        /// Returns the lock file path for either input form without checking that the lock file
        /// exists. It throws only when a given CID file is missing.
        /// </summary>
        public static string GetProjectLockDescriptor(IStorageManager persistenceManager, string projectPath)
        {
            // get the project path
            if (isCidPath(projectPath))
            {
                if (!File.Exists(projectPath))
                    throw new InvalidDataException("Invalid project path " + projectPath);
                projectPath = Path.GetDirectoryName(Path.GetDirectoryName(projectPath));
            }

            string lockFilePath = Path.Combine(projectPath, csLockFile);
            return lockFilePath;
        }

        /// <summary>
        /// Adds the CID file's size, the top-level files of DOCUMENTS and PAGES when both folders
        /// exist, and the top-level files of Classification. Example: a 1000-byte CID, PAGES
        /// missing, and Classification files of 50 and 70 bytes give 1120. An exception is traced
        /// and the sum reached so far is returned.
        /// </summary>
        public static long GetApproximateSize(IStorageManager persistenceManager, string projectPath)
        {
            long result = 0;
            long totalFileSize = 0;

            try
            {
                // First compute the size of all CID related files
                string cidPath = getCidPath(projectPath);
                FileInfo cidFileInfo = new FileInfo(cidPath);
                DirectoryInfo jalnevoDir = cidFileInfo.Directory;

                totalFileSize = cidFileInfo.Length;

                // Anticipated folders containing .data and .pdf corresponding to the cid.
                // Those kind folders could appear under the 'Jalnevo' folder
                string[] anticipatedFolder = new string[] { "DOCUMENTS", "PAGES" };
                // Both folders must exist. If either is missing, neither is counted.
                bool allAnticipatedFolderPresent = true;
                foreach (string folder in anticipatedFolder)
                {
                    string folderPath = Path.Combine(jalnevoDir.FullName, folder);
                    bool folderExists = Directory.Exists(folderPath);
                    allAnticipatedFolderPresent = allAnticipatedFolderPresent && folderExists;
                }

                if (allAnticipatedFolderPresent)
                {
                    // for each one we should sum the size of the .data and .pdf and thumb files
                    DirectoryInfo documentDirInfo = new DirectoryInfo(Path.Combine(jalnevoDir.FullName, "DOCUMENTS"));
                    DirectoryInfo pageDirInfo = new DirectoryInfo(Path.Combine(jalnevoDir.FullName, "PAGES"));

                    // GetFiles without a search option lists only the top level, so files in
                    // subfolders are not counted.
                    foreach (FileInfo fi in documentDirInfo.GetFiles())
                        totalFileSize += fi.Length;

                    foreach (FileInfo fi in pageDirInfo.GetFiles())
                        totalFileSize += fi.Length;
                }

                // Extract the project dir and calculate the total size related to the CLIX.
                string projectDir = isCidPath(projectPath) ? Path.GetDirectoryName(Path.GetDirectoryName(projectPath)) : projectPath;
                // The project folder is found the same way as in the constructor: two levels above
                // a CID file, or the folder path itself.
                string usPath = Path.Combine(projectDir, csXCfgFolder);
                // When Classification is missing only the CID and document sizes already summed
                // are returned.
                if (!Directory.Exists(usPath))
                    return totalFileSize;

                DirectoryInfo usDir = new DirectoryInfo(usPath);
                // TopDirectoryOnly: files in subfolders of Classification are not counted.
                FileInfo[] usFiles = usDir.GetFiles("*.*", SearchOption.TopDirectoryOnly);
                foreach (FileInfo usFi in usFiles)
                    result += usFi.Length;
            }
            catch (Exception exc)
            {
                traceException("GetApproximateSize", exc, "projectPath=" + projectPath);
            }

            // Both partial sums are added here, including after a caught exception, so the result
            // is an estimate that can be too low.
            return totalFileSize + result;
        }

        #endregion
        #region Save Methods

        /// <summary>
        /// Must run before StoreCID, since the file name comes from _projectVersion. It bumps the
        /// CID revision by one, copies the CID version into the project version, and for an
        /// injected project aligns the DD guid with the CID.
        /// </summary>
        public void PrepareForSaving()
        {
            ++_CID.Control.CurrentVersion.Revision;
            _projectVersion.Assign(_cidVersion);
            
            if (_projectInjected)
                syncProjects();
        }

        /// <summary>
        /// Puts the file next to the current CID. The name is "Jalnevo_" plus the project version's
        /// text plus ".zip", so each new revision gets a new file.
        /// </summary>
        private string generateCIDPath()
        {
            return Path.Combine(Path.GetDirectoryName(_cidPath), "Jalnevo_" + _projectVersion.ToString() + ".zip");
        }

        /// <summary>
        /// Returns the path the old CID was moved to, or an empty string when no backup was made or
        /// there was no old file.
        /// </summary>
        public string StoreCID(bool doBackup)
        {
            string backupFilePath = string.Empty;

            string cidPath = generateCIDPath();

            trace("StoreCID", "save into " + cidPath + ", doBackup=" + doBackup);

            if (doBackup)
            {
                // Jalnevo_Backup sits in the project folder, beside the Jalnevo folder.
                string backupDir = Path.Combine(Path.GetDirectoryName(Path.GetDirectoryName(_cidPath)), "Jalnevo_Backup");
                if (!Directory.Exists(backupDir))
                    Directory.CreateDirectory(backupDir);
                string bakPath = Path.Combine(backupDir, Path.GetFileNameWithoutExtension(_cidPath) + ".bak");
                // Appends ".bak" until the name is free. For example, Jalnevo_X.bak becomes
                // Jalnevo_X.bak.bak, so earlier backups are never overwritten.
                while (File.Exists(bakPath))
                    bakPath += ".bak";

                if (File.Exists(_cidPath))
                {
                    // The old file is moved, not copied. After a backup, only the newly saved file
                    // remains in the Jalnevo folder. If SaveToFile then throws, the previous
                    // version exists only in Jalnevo_Backup.
                    File.Move(_cidPath, bakPath);
                    backupFilePath = bakPath;
                }
            }

            // Written to the generated path. If that equals the old path and no backup was made,
            // the old file is overwritten.
            _CID.SaveToFile(cidPath, EPersistFormat.PF_XCP);
            // Later backups and saves start from the file just written.
            _cidPath = cidPath;
            _currentVersionStamp = _projectVersion.ToString();

            return backupFilePath;
        }

        /// <summary>
        /// Works in three stages. It copies root.xcc and data into a versioned backup folder and
        /// proves that the copy loads. It saves the DD and proves that the saved files reload. On
        /// any save failure it restores the verified backup and throws
        /// ConfigurationOperationException. The props entries switch on deliberate corruption for
        /// testing.
        /// </summary>
        public void StoreDD(bool doBackup, string currentVersionStamp, Dictionary<string, bool> props)
        {
            trace("StoreDD", "doBackup=" + doBackup);

            List<Exception> recordedExceptions = new List<Exception>();
            bool backupSucceeded = false;

            // do the backup first
            string backupDir = Path.Combine(Path.GetDirectoryName(Path.GetDirectoryName(_cidPath)), "Jalnevo_Backup");
            // Backup folder example: stamp S gives Jalnevo_Backup\Classification_S in the project
            // folder.
            backupDir = Path.Combine(backupDir, "Classification_" + currentVersionStamp);
            string backupXccPath = Path.Combine(backupDir, "root.xcc");
            string backupDataPath = Path.Combine(backupDir, "data");

            string xccPath = Path.Combine(Path.Combine(_projectPath, csXCfgFolder), "root.xcc");
            string dataPath = Path.Combine(Path.Combine(_projectPath, csXCfgFolder), "data");

            try
            {
                // A backup is made only when both DD files exist. Otherwise backupSucceeded stays
                // false, and a later save failure cannot be rolled back.
                if (File.Exists(dataPath) && File.Exists(xccPath))
                {
                    if (doBackup)
                    {
                        if (!Directory.Exists(backupDir))
                            Directory.CreateDirectory(backupDir);
                        // Overwrite is allowed, so saving twice with the same stamp reuses the
                        // same backup folder.
                        File.Copy(dataPath, backupDataPath, true);
                        File.Copy(xccPath, backupXccPath, true);

                        // data for the purpose of debugging the scenario of corrupt state upon .data.xprj file that
                        // leads to an unclosable state after the Configuration Editor failed to store the DD
                        if (props.ContainsKey("corrupt_clix_backup1") && props["corrupt_clix_backup1"])
                        {
                            trace("StoreDD", "TEST: corrupt_clix_backup1");
                            // Copies root.xcc over the backup data file, so the load check below
                            // is expected to fail.
                            File.Copy(backupXccPath, backupDataPath, true);
                        }
                        else if (props.ContainsKey("corrupt_clix_backup2") && props["corrupt_clix_backup2"])
                        {
                            trace("StoreDD", "TEST: corrupt_clix_backup2");
                            byte[] backupBytes = File.ReadAllBytes(backupDataPath);
                            // Cuts the last 64 bytes. A file shorter than that makes Array.Resize
                            // throw, and that exception takes the same catch path as a failed
                            // backup.
                            Array.Resize<byte>(ref backupBytes, backupBytes.Length - 64);
                            File.WriteAllBytes(backupDataPath, backupBytes);
                        }

                        // check if it can be succesfully loaded, if not throw the CorruptStateException
                        trace("StoreDD", "try to load a backup universe " + backupDir);
                        // The backup counts as good only if a DDRoot can be built from it. The
                        // instance is disposed at once, and backupSucceeded is set only after the
                        // load.
                        using (DDRoot backupRoot = new DDRoot(backupDir, _persistenceManager))
                        {
                            trace("StoreDD", "backup universe loaded");
                            backupSucceeded = true;
                        }
                    }
                }
            }
            catch (Exception backupExc)
            {
                // A failed or unloadable backup is recorded and deleted, so it cannot later be
                // copied back as a restore source.
                traceException("StoreDD", backupExc, "backup universe data");
                recordedExceptions.Add(backupExc);

                // purge the corrupted universe backup: caller is supposed to terminate the client
                try
                {
                    trace("StoreDD", "purge corrupted universe backup data " + backupDir);
                    if (File.Exists(backupXccPath))
                        File.Delete(backupXccPath);
                    if (File.Exists(backupDataPath))
                        File.Delete(backupDataPath);
                    if (Directory.Exists(backupDir))
                        Directory.Delete(backupDir, true);
                }
                catch (Exception purgeExc)
                {
                    recordedExceptions.Add(purgeExc);
                    traceException("StoreDD", purgeExc, "purge corrupted universe backup data");
                }
            }

            try
            {
                // Writes the live DD into the Classification folder. Any exception from here to
                // the reload triggers the recovery path.
                _ddRoot.Save();
                // data for the purpose of debugging the scenario of corrupt state upon .data.xprj file that
                // leads to an unclosable state after the Configuration Editor failed to store the DD
                if (props.ContainsKey("corrupt_clix_main1") && props["corrupt_clix_main1"])
                {
                    trace("StoreDD", "TEST: corrupt_clix_main1");
                    // Copies root.xcc over the saved data file, so the reload below is expected to
                    // fail.
                    File.Copy(xccPath, dataPath, true);
                }
                if (props.ContainsKey("corrupt_clix_main2") && props["corrupt_clix_main2"])
                {
                    trace("StoreDD", "TEST: corrupt_clix_main2");
                    FileInfo fi = new FileInfo(dataPath);
                    // Marks the saved data file read-only.
                    fi.IsReadOnly = true;
                }

                // check if it can be succesfully loaded, if not throw the CorruptStateException
                trace("StoreDD", "try to reload a saved universe " + _ddPath);
                // Proves that the saved files load, with a separate DDRoot that is disposed
                // immediately. The live _ddRoot is not replaced.
                using (DDRoot ddr = new DDRoot(_ddPath, _persistenceManager))
                {
                    trace("StoreDD", "universe loaded");
                }
            }
            catch (Exception exc)
            {
                traceException("StoreDD", exc, "writing universe data");

                bool universeRecovered = false;

                // Restores only from a backup that was shown to load. Each file is copied
                // separately, and a failure of either one clears universeRecovered.
                if (backupSucceeded)
                {
                    trace("StoreDD", "recovery universe data files");

                    universeRecovered = true;

                    try
                    {
                        trace("StoreDD", "  universe file '" + backupDataPath + "' => '" + dataPath);
                        File.Copy(backupDataPath, dataPath, true);
                    }
                    catch (Exception recoveryExc)
                    {
                        universeRecovered = false;
                        recordedExceptions.Add(recoveryExc);
                        traceException("StoreDD", recoveryExc, "restore universe data");
                    }

                    try
                    {
                        trace("StoreDD", "  universe file '" + backupXccPath + "' => '" + xccPath);
                        File.Copy(backupXccPath, xccPath, true);
                    }
                    catch (Exception recoveryExc)
                    {
                        universeRecovered = false;
                        recordedExceptions.Add(recoveryExc);
                        traceException("StoreDD", recoveryExc, "restore universe data");
                    }
                }

                // Wraps the save failure with any backup, purge and restore exceptions.
                // Recoverable and the backup paths are set only for a verified backup, and the
                // recovered paths only when both restores succeeded.
                ConfigurationOperationException cfgExc = new ConfigurationOperationException("Project save operation failed", exc);
                if (recordedExceptions.Count > 0)
                    cfgExc.AddExceptions(recordedExceptions);
                cfgExc.Operation = ConfigurationOperation.Store;
                cfgExc.Recovered = universeRecovered;
                if (backupSucceeded) // backup files are intact
                {
                    cfgExc.Recoverable = true;
                    cfgExc.Data.Add("backupfile_clix1", backupXccPath);
                    cfgExc.Data.Add("backupfile_clix2", backupDataPath);
                }
                if (universeRecovered) // main files are recovered
                {
                    cfgExc.Data.Add("recoveredfile_clix1", xccPath);
                    cfgExc.Data.Add("recoveredfile_clix2", dataPath);
                }

                // A failed save always ends in this exception, and a successful one returns
                // normally.
                throw cfgExc;
            }
        }

        /// <summary>
        /// Passes straight through to DDRoot.Save with the given manager and path. No backup or
        /// reload check runs.
        /// </summary>
        public void StoreDD(IStorageManager persistenceManager, string projectPath)
        {
            _ddRoot.Save(persistenceManager, projectPath);
        }

        /// <summary>
        /// Makes the DD carry the same guid as the CID's "dd" custom node. An existing "guid"
        /// attribute is parsed and applied. If the attribute is empty, a new guid is created, set
        /// on the DD and written back into the CID. A non-guid text makes new Guid throw
        /// FormatException.
        /// </summary>
        private void syncProjects()
        {
            DGraph baseNode = (DGraph)_CID.BaseConfiguration.get_CustomNode("dd");		// dnode
	        string s = ((IDNode)((IDGraph)baseNode).Root).get_Attribute("guid");
	        if (s.Length > 0)
	        {
		        Guid guid = new Guid(s);
		        _ddRoot.Guid = guid;
	        }
	        else
	        {
		        Guid guid = Guid.NewGuid();
		        _ddRoot.Guid = guid;
		        ((IDNode)((IDGraph)baseNode).Root).set_Attribute("guid", guid.ToString());
		        // The custom node is written back only when the attribute was changed here.
		        _CID.BaseConfiguration.set_CustomNode("dd", baseNode);
	        }
        }

        #endregion
        #region IProject Members

        public string Name
        {
            get { return _projectName; }
        }

        public ProjectType ProjectType
        {
            get
            {
                return _projectType;
            }
        }

        public Zendelor.Configuration.Framework.IVersion Version
        {
            get 
            {
                return _projectVersion;
            }
        }

        /// <summary>
        /// Saves the current version into the CID history before overwriting its fields, then
        /// copies the new values into the project version. CurrentVersionStamp keeps its old value
        /// until StoreCID.
        /// </summary>
        public void SetVersion(int major, int minor, int revision, string description)
        {
            _CID.Control.History.Push();
            _CID.Control.CurrentVersion.Description = description;
            _CID.Control.CurrentVersion.Major = major;
            _CID.Control.CurrentVersion.Minor = minor;
            _CID.Control.CurrentVersion.Revision = revision;

            _projectVersion.Assign(_cidVersion);
        }

        /// <summary>
        /// Reading this property also refreshes the project version from the CID version, so the
        /// returned path always reflects the CID's current version.
        /// </summary>
        string IProject.CIDPath
        {
            get
            {
                _projectVersion.Assign(_cidVersion);
                return generateCIDPath();
            }
        }

        /// <summary>
        /// Builds a new list on each call, wrapping every CID history entry in a Version in the
        /// CID's enumeration order.
        /// </summary>
        public List<Zendelor.Configuration.Framework.IVersion> GetHistory()
        {
            List<Zendelor.Configuration.Framework.IVersion> versions = new List<Zendelor.Configuration.Framework.IVersion>();

            foreach (Zendelor.DCID.Interop.IVersion cidVersion in _CID.Control.History)
                versions.Add(new Version(cidVersion));

            return versions;
        }

        public bool IsInjected
        {
            get
            {
                return _projectInjected;
            }
        }

        /// <summary>
        /// Builds a new DD in the Classification folder under the project name. syncProjects needs
        /// _ddRoot to be set already. The DD's version object then becomes the project version and
        /// takes the CID's version values.
        /// </summary>
        private void createDD()
        {
            // load DD
            _ddRoot = new DDRoot(_projectName, _ddPath, _persistenceManager);
            //  cross-check & sync

            syncProjects();

            //  set version
            _projectVersion = _ddRoot.Version;
            _projectVersion.Assign(_cidVersion);
        }

        /// <summary>
        /// Sets the CID's inject flag before creating the DD, and only then marks the instance as
        /// injected.
        /// </summary>
        public void Inject()
        {
            if (_projectInjected)
                throw new InvalidOperationException("The project is already injected.");

            Utilities.SetInjectFlag(_CID, true);

            createDD();
         
			_projectInjected = true;
        }

        /// <summary>
        /// Clears the CID flag, disposes the DD and builds the project version from the CID again.
        /// The DD files on disk are not deleted here.
        /// </summary>
        public void Deinject()
        {
            if (!_projectInjected)
                throw new InvalidOperationException("The project is not injected.");

            Utilities.SetInjectFlag(_CID, false);

            // drop the DD
            _ddRoot.Dispose();
            _ddRoot = null;

            // reset the shadow version
            _projectVersion = new Version(_cidVersion);
            _projectInjected = false;
        }

        /// <summary>
        /// Purges the DD data only if the Classification folder exists, then disposes the DD and
        /// creates a fresh one. syncProjects gives the new DD the guid already stored in the CID.
        /// </summary>
        public void ResetXConfiguration()
        {
            if (!_projectInjected)
                throw new InvalidOperationException("The project is not injected.");

            // discard/replace/recreate the container directory
            if (Directory.Exists(_ddPath))
                _ddRoot.PurgeData();

            _ddRoot.Dispose();
            _ddRoot = null;

            createDD();
        }

        /// <summary>
        /// Throws a plain Exception while the project is not open. After Dispose it throws as well.
        /// </summary>
        public object GetCID()
        {
            if (!_projectOpened)
				 throw new Exception("The method or operation is not implemented.");
            return _CID;
        }

        /// <summary>
        /// Returns null when the project is open but not injected.
        /// </summary>
        public object GetDD()
        {
            if (!_projectOpened)
				throw new Exception("The method or operation is not implemented.");
            return _ddRoot;
        }

        #region reco configurations

        /// <summary>
        /// Tests the ConText entry's Name by prefix, ignoring case. "XClassify_FR8" matches and
        /// "FR7" does not.
        /// </summary>
        private bool isXClassifyConTextNode(DNode ctxNode)
        {
            string ctxNodeName = ((IDNode)((IDNode)ctxNode).GetDescendant("Name")).GetValueString();
            return ctxNodeName.StartsWith("XClassify_", StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Lists classifier names from every ConText entry when all is true, and otherwise only
        /// from entries whose name has the XClassify_ prefix. The list is empty when the CID has no
        /// ConText node.
        /// </summary>
        ReadOnlyCollection<string> IProject.GetRecoConfigList(bool all)
        {
			if (!_projectOpened)
				 throw new Exception("The method or operation is not implemented.");

            List<string> recoConfigs = new List<string>();

            DGraph custNode = null;
				
			// context reco lists
			custNode = (DGraph)_CID.BaseConfiguration.get_CustomNode("ConText");
			if(custNode != null)
			{
				byte[]	conTextBytes = ((IDGraph)custNode).SaveToXMLBuffer();

				foreach (DNode conTextNode in ((IDNode)((IDGraph)custNode).Root).GetDescendants("ConText"))
				{
					string node_name = ((IDNode)((IDNode)conTextNode).GetDescendant("Name")).GetValueString();
					string node_display = ((IDNode)((IDNode)conTextNode).GetDescendant("Display")).GetValueString();
					string node_version = ((IDNode)((IDNode)conTextNode).GetDescendant("Version")).GetValueString();

					if (all || isXClassifyConTextNode(conTextNode))
					{
                        foreach (DNode theNode in ((IDNode)conTextNode).GetDescendants("Classifiers/Classifier"))
						{
							string name = ((IDNode)((IDNode)theNode).GetDescendant("Name")).GetValueString();
                            recoConfigs.Add(name);
						}
                    }
				}
					
				// Releases the COM wrapper for the custom node. custNode must not be used after
				// this call.
				if (Marshal.IsComObject(custNode)) Marshal.FinalReleaseComObject(custNode);
				custNode = null;
			}

            return new ReadOnlyCollection<string>(recoConfigs);
        }

        /// <summary>
        /// Yields one entry per ConText node, built from its Name, Display and Version, not one per
        /// classifier. The same prefix filter as GetRecoConfigList applies.
        /// </summary>
        ReadOnlyCollection<RecoConfigInfo> IProject.GetRecoConfigInfoList(bool all)
        {
            if (!_projectOpened)
                throw new Exception("The method or operation is not implemented.");

            List<RecoConfigInfo> recoConfigInfos = new List<RecoConfigInfo>();

            DGraph custNode = null;

            // context reco lists
            custNode = (DGraph)_CID.BaseConfiguration.get_CustomNode("ConText");
            if (custNode != null)
            {
                byte[] conTextBytes = ((IDGraph)custNode).SaveToXMLBuffer();

                foreach (DNode conTextNode in ((IDNode)((IDGraph)custNode).Root).GetDescendants("ConText"))
                {
                    string node_name = ((IDNode)((IDNode)conTextNode).GetDescendant("Name")).GetValueString();
                    string node_display = ((IDNode)((IDNode)conTextNode).GetDescendant("Display")).GetValueString();
                    string node_version = ((IDNode)((IDNode)conTextNode).GetDescendant("Version")).GetValueString();

                    if (all || isXClassifyConTextNode(conTextNode))
                        recoConfigInfos.Add(new RecoConfigInfo(node_name, node_display, node_version));
                }

                if (Marshal.IsComObject(custNode)) Marshal.FinalReleaseComObject(custNode);
                custNode = null;
            }

            return new ReadOnlyCollection<RecoConfigInfo>(recoConfigInfos);
        }

        /// <summary>
        /// Searches every ConText entry, ignoring the prefix filter, for a classifier whose Name
        /// equals recoId ignoring case. It returns the first match's entry info with Id set to
        /// recoId, and throws when there is no match.
        /// </summary>
        RecoConfigInfo IProject.GetRecoConfigInfo(string recoId)
        {
            Guard.ArgumentNonEmptyString(recoId, "recoId");

            if (!_projectOpened)
                throw new Exception("The method or operation is not implemented.");


            RecoConfigInfo recoConfigInfo = null;

            DGraph custNode = null;

            // context reco lists
            custNode = (DGraph)_CID.BaseConfiguration.get_CustomNode("ConText");
            if (custNode != null)
            {
                byte[] conTextBytes = ((IDGraph)custNode).SaveToXMLBuffer();

                foreach (DNode conTextNode in ((IDNode)((IDGraph)custNode).Root).GetDescendants("ConText"))
                {
                    string node_name = ((IDNode)((IDNode)conTextNode).GetDescendant("Name")).GetValueString();
                    string node_display = ((IDNode)((IDNode)conTextNode).GetDescendant("Display")).GetValueString();
                    string node_version = ((IDNode)((IDNode)conTextNode).GetDescendant("Version")).GetValueString();

                    // find the descendant with the specified name
                    foreach (DNode theNode in ((IDNode)conTextNode).GetDescendants("Classifiers/Classifier"))
                    {
                        string name = ((IDNode)((IDNode)theNode).GetDescendant("Name")).GetValueString();
                        if (name.Equals(recoId, StringComparison.OrdinalIgnoreCase))
                        {
                            recoConfigInfo = new RecoConfigInfo(node_name, node_display, node_version);
                            recoConfigInfo.Id = recoId;
                            break;
                        }
                    }

                    // Leaves the outer loop once the inner loop has found a match.
                    if (recoConfigInfo != null)
                        break;
                }

                if (Marshal.IsComObject(custNode)) Marshal.FinalReleaseComObject(custNode);
                custNode = null;
            }

            if(recoConfigInfo == null)
                throw new InvalidOperationException("No freetext classifiers with Id=" + recoId + " defined");

            return recoConfigInfo;
        }

        /// <summary>
        /// Removes the whole ConText custom node, including entries without the XClassify_ prefix.
        /// </summary>
        void IProject.ClearRecoConfigs()
        {
            if (!_projectOpened)
                throw new Exception("The method or operation is not implemented.");

            _CID.BaseConfiguration.set_CustomNode("ConText", null);
        }

        /// <summary>
        /// Older single-argument form. It delegates with fixed name, display name and version
        /// values.
        /// </summary>
        string IProject.SetRecoConfig(byte[] recoConfig)
        {
            trace("SetRecoConfig", "a legacy method used - fall back to FR8");
            return ((IProject)this).SetRecoConfig(recoConfig, "XClassify_FR8", "XClassify Finereader 8", "1.0.0");
        }

        /// <summary>
        /// Puts recoConfig into the first ConText entry with the XClassify_ prefix, creating the
        /// entry if none exists. It overwrites the entry's name fields, replaces its Classifiers
        /// with a single classifier and returns the new id.
        /// </summary>
        string IProject.SetRecoConfig(byte[] recoConfig, string cfgName, string cfgDisplayName, string cfgVersion)
        {
            Guard.ArgumentNotNull(recoConfig, "recoConfig");
            // A null array is already rejected by the guard. This check also rejects an empty
            // array.
            if (recoConfig == null || recoConfig.Length < 1)
                throw new ArgumentException("argument may not be empty", "recoConfig");

            if (!_projectOpened)
                throw new Exception("The method or operation is not implemented.");

			DGraph custNode;

            DNode xclsfNode = null;

			custNode = (DGraph)_CID.BaseConfiguration.get_CustomNode("ConText");
			if(custNode == null)
				custNode = new DGraphClass();

			// nodes in context
			foreach (DNode theNode in ((IDNode)((IDGraph)custNode).Root).GetDescendants("ConText"))
			{
				string node_name = ((IDNode)((IDNode)theNode).GetDescendant("Name")).GetValueString();
				string node_display = ((IDNode)((IDNode)theNode).GetDescendant("Display")).GetValueString();
				string node_version = ((IDNode)((IDNode)theNode).GetDescendant("Version")).GetValueString();

					// find the descendant with the specified name
				if(isXClassifyConTextNode(theNode))
				{
					xclsfNode = theNode;
					break;
				}
			}

            // Entries without the prefix are never reused or modified. A new entry is added beside
            // them.
            if (xclsfNode == null)
            {
                // create XClassify node
                xclsfNode = ((IDGraph)custNode).CreateChild("ConText", false);
                ((IDNode)((IDNode)xclsfNode).CreateDescendant("Name")).SetValueString(cfgName);
                ((IDNode)((IDNode)xclsfNode).CreateDescendant("Display")).SetValueString(cfgDisplayName);
                ((IDNode)((IDNode)xclsfNode).CreateDescendant("Version")).SetValueString(cfgVersion);
            }
            else
            {
                // replace existing FR7 node with FR8 XClassify node
                ((IDNode)((IDNode)xclsfNode).GetDescendant("Name")).SetValueString(cfgName);
                ((IDNode)((IDNode)xclsfNode).GetDescendant("Display")).SetValueString(cfgDisplayName);
                ((IDNode)((IDNode)xclsfNode).GetDescendant("Version")).SetValueString(cfgVersion);
            }

		    // The id is computed from the configuration bytes. It is the value GetRecoConfig and
		    // GetRecoConfigInfo later match on.
		    string recoId = Zendelor.XClassify.CLIX.RecoEngine.CalculateRecoConfigId(recoConfig);

			((IDNode)xclsfNode).RemoveDescendant("Classifiers");
			DNode FreetextClassifierNode = ((IDNode)xclsfNode).CreateDescendant("Classifiers/Classifier[0]/Name");
			((IDNode)FreetextClassifierNode).SetValueString(recoId);

			// The buffer is parsed into its own graph so its nodes can be merged under DReco.
			DGraph reco = new DGraphClass();
			((IDGraph)reco).LoadFromBuffer(ref recoConfig);

			DNode dclassifierNode = ((IDNode)xclsfNode).CreateDescendant("Classifiers/Classifier[0]/DReco");
			((IDNode)dclassifierNode).MergeDescendants(reco);

			// Stores the node back into the CID. This is needed when the graph was newly created
			// above.
			_CID.BaseConfiguration.set_CustomNode("ConText", custNode);
            return recoId;
        }

        /// <summary>
        /// Looks through all ConText entries without breaking, so if several classifiers have the
        /// id, ignoring case, the last one wins. Its DReco/DCLASSIFIER subtree is cloned and
        /// returned as XML, and the method throws if nothing matches.
        /// </summary>
        byte[] IProject.GetRecoConfig(string recoId)
        {
            Guard.ArgumentNonEmptyString(recoId, "recoId");

            if (!_projectOpened)
                throw new Exception("The method or operation is not implemented.");


            byte[] buf = null;

            DGraph custNode = null;

            // context reco lists
            custNode = (DGraph)_CID.BaseConfiguration.get_CustomNode("ConText");
            if (custNode != null)
            {
                byte[] conTextBytes = ((IDGraph)custNode).SaveToXMLBuffer();
					
                DNode xclsfNode = null;
                foreach (DNode conTextNode in ((IDNode)((IDGraph)custNode).Root).GetDescendants("ConText"))
                {
                    string node_name = ((IDNode)((IDNode)conTextNode).GetDescendant("Name")).GetValueString();
                    string node_display = ((IDNode)((IDNode)conTextNode).GetDescendant("Display")).GetValueString();
                    string node_version = ((IDNode)((IDNode)conTextNode).GetDescendant("Version")).GetValueString();

                        // find the descendant with the specified name
                    foreach (DNode theNode in ((IDNode)conTextNode).GetDescendants("Classifiers/Classifier"))
                    {
                        string name = ((IDNode)((IDNode)theNode).GetDescendant("Name")).GetValueString();
                        if (name.Equals(recoId, StringComparison.OrdinalIgnoreCase))
                        {
                            xclsfNode = theNode;
                        }
                    }
                }
					
                if (xclsfNode != null)
                {
                    DGraph reco;
                    reco = ((IDNode)((IDNode)xclsfNode).GetDescendant("DReco/DCLASSIFIER")).CloneSubGraph();
                    buf = ((IDGraph)reco).SaveToXMLBuffer();
                    if (Marshal.IsComObject(reco)) Marshal.FinalReleaseComObject(reco);
                }
					
                if (Marshal.IsComObject(custNode)) Marshal.FinalReleaseComObject(custNode);
                custNode = null;
            }

            if (buf == null)
                throw new InvalidOperationException("No freetext classifiers Id=" + recoId + " defined");

            return buf;
        }


        #endregion

        #endregion
        #region IDisposable Members

        /// <summary>
        /// Kept outside the disposal test, so repeated Dispose calls, including the constructor's
        /// Dispose(false), do nothing after the first.
        /// </summary>
        bool disposed = false;

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Both public Dispose and the constructor's failure path use this method. The disposing
        /// flag does not change what is released.
        /// </summary>
        private void Dispose(bool disposing)
        {
            if (!disposed)
            {
                if (_lockStream != null)
                {
                    string lockFilePath = Path.Combine(_projectPath, csLockFile);
                    // The stream is closed before the delete because the file was opened with
                    // FileShare.None.
                    _lockStream.Dispose();
                    _lockStream = null;
                    File.Delete(lockFilePath);
                }

                if (_CID != null)
                {
                    // Frees the COM object now instead of leaving it to the finalizer.
                    if (Marshal.IsComObject(_CID)) Marshal.FinalReleaseComObject(_CID);
                    _CID = null;
                }

                if (_ddRoot != null)
                {
                    _ddRoot.Dispose();
                    _ddRoot = null;
                }

                _projectOpened = false;
            }
            disposed = true;
        }

        #endregion
    }
}
