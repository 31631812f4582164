/*
 * Moves project and batch files between the local machine and a project service, and wraps the
 * service's create and delete calls in tasks. Upload and Download are the core. Each compares
 * fingerprints first and does nothing more when local and remote files match. In local mode they
 * copy into or out of the configured repository folder; otherwise they stream bytes through the
 * MTOM service. The project methods (PutProject, GetProject, DownloadProjectFiles) and the batch
 * methods (check-in, check-out, sync) build remote paths of the form Projects/<id>[/Versions/<id>]
 * or Batches/<projectId>/<batchId> and loop these two calls over file lists.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.ServiceModel;
using System.Threading;
using System.Threading.Tasks;
using IPSxCore;
using IPSxCore.Exceptions;
using WPFLocalizeExtension.Engine;


namespace IPSxServiceApi
{
    /// <summary>
    /// Most Task-returning members create tasks with new Task(...), so the task is returned
    /// unstarted and does nothing until the caller starts it. UploadAsync and DownloadAsync are the
    /// exceptions: their work is already running when they return.
    /// </summary>
    public class ProjectAsyncService : IProjectAsyncService
    {
        /// <summary>
        /// Carries the request/response calls: listing folders, fingerprints, file dates, deletes,
        /// and managed project and batch records.
        /// </summary>
        private readonly IProjectServiceHttp _httpService;
        /// <summary>
        /// Carries the bulk transfer calls, Upload and Download, which move file contents as
        /// streams.
        /// </summary>
        private readonly IProjectServiceMtom _mtomService;
        private IIdentificationTokenSource identificationTokenSource;
        /// <summary>
        /// Local paths of the images that RemoteExport uploaded during the current check-in.
        /// BatchCheckInAsync clears it, reads its count for ImageCount, and deletes each listed
        /// file afterwards. Because it is instance state, two check-ins running on the same
        /// instance would share it.
        /// </summary>
        private readonly List<string> _exportedImages = new List<string>();
        /// <summary>
        /// Read for RepositoryPath in local mode and passed to ManagedBatch.Write. The constructor
        /// does not check it for null; only BatchCheckInAsync tests it before use.
        /// </summary>
        private readonly ProjectManager _currentConfig;
        /// <summary>
        /// Fixed at construction. When true, Upload and Download copy files within RepositoryPath
        /// instead of calling the MTOM service.
        /// </summary>
        private readonly bool _isLocal;

        /// <summary>
        /// Throws a localized exception when the token source or either service is null. Local mode
        /// is chosen by the runtime type of the token source.
        /// </summary>
        public ProjectAsyncService(IIdentificationTokenSource identificationTokenSource, ProjectManager config, IProjectServiceHttp httpService, IProjectServiceMtom mtomService)
        {
            if (identificationTokenSource == null)
                throw new Exception(Babl.GetString("TokenSourceError"));

            _isLocal = identificationTokenSource is ManagedProjectLocalService;

            if (httpService == null)
                throw new Exception(Babl.GetString("HttpError"));

            if (mtomService == null)
                throw new Exception(Babl.GetString("MTOMError"));

            this.identificationTokenSource = identificationTokenSource;
            _currentConfig = config;
            _httpService = httpService;
            _mtomService = mtomService;
        }

        #region IProjectAsyncService members
        /// <summary>
        /// Reactualizar project
        /// <param name="cancellationToken">Cancelacion para el async task</param>
        /// </summary>
        public Task<Project> GetProject(CancellationToken cancellationToken)
        {
            // Fetches the project held in ManagedProjectServiceFacade.ManagedProject into the
            // shared data folder, not into its LocalPath, because toLocalStorage is false.
            return GetProject(ManagedProjectServiceFacade.ManagedProject, false, cancellationToken);
        }

        /// <summary>
        /// CreateManagedBatch
        /// </summary>
        /// <param name="batchName">batchName</param>
        /// <param name="projectId">projectId</param>
        /// <param name="batchId">batchId</param>
        /// <param name="cancellationToken">Cancelacion para el async task</param>
        public Task<ManagedBatch> CreateManagedBatch(string batchName, Guid projectId, Guid batchId, CancellationToken cancellationToken)
        {
            // The token is read when the task runs, not when this method is called, so a token
            // refreshed in between is used.
            return new Task<ManagedBatch>(() =>
            {
                return _httpService.CreateManagedBatch(identificationTokenSource.Token, batchName, projectId, batchId);
            }, cancellationToken, TaskCreationOptions.AttachedToParent);
        }

        /// <summary>
        /// CreateManagedProject
        /// </summary>
        /// <param name="template">template</param>
        /// <param name="cancellationToken">Cancelacion para el async task</param>
        public Task CreateManagedProject(ManagedProject template, CancellationToken cancellationToken)
        {
            return new Task(() =>
            {
                _httpService.CreateManagedProject(identificationTokenSource.Token, template);
            }, cancellationToken, TaskCreationOptions.AttachedToParent);
        }

        /// <summary>
        /// FingerPrint
        /// </summary>
        /// <param name="filePath">El archivo remoto</param>
        public string GetFingerPrint(string filePath)
        {
            // Synchronous call. FileEqualsSync treats a null or empty result as "files differ",
            // which forces a transfer.
            return _httpService.GetFingerPrint(identificationTokenSource.Token, filePath);
        }

        /// <summary>
        /// FileDateTime
        /// </summary>
        /// <param name="filePath">File path</param>
        public long GetFileDateTime(string filePath)
        {
            return _httpService.GetFileDateTime(identificationTokenSource.Token, filePath);
        }
        
        /// <summary>
        /// Async Delete ManagedBatch
        /// </summary>
        public Task DeleteManagedBatch(Guid batchId, CancellationToken cancellationToken)
        {
            return new Task(() =>
            {
                _httpService.DeleteManagedBatch(identificationTokenSource.Token, batchId);
            }, cancellationToken, TaskCreationOptions.AttachedToParent);
        }


        /// <summary>
        /// Walks the node tree depth-first and uploads the disk file of every ExternalFile item
        /// into the flat folder remoteDestination, keeping only the file name. It returns the
        /// summed sizes that Upload reports. If a node's file is missing on disk, the method
        /// returns 0 at that node without visiting the node's children.
        /// </summary>
        private long RemoteExport(Node batch, string remoteDestination, CancellationToken cancellationToken)
        {
            long bytesTransferred = 0;
            if (batch.Item != null && batch.Item is ExternalFile)
            {
                ExternalFile file = batch.Item as ExternalFile;
                if (file == null)
                {
                    return 0;
                }
                string localSource = file.PathOnDisk;
                if (!System.IO.File.Exists(localSource))
                {
                    return 0;
                }
                cancellationToken.ThrowIfCancellationRequested();
                string remoteDest = System.IO.Path.Combine(remoteDestination, System.IO.Path.GetFileName(localSource));
                // Upload returns the file's length even when it skips an identical file, so the
                // total counts every exported file, not only the bytes actually sent.
                bytesTransferred += Upload(localSource, remoteDest, cancellationToken);
                file.RemoveCustomLink();
                // Recorded after the upload succeeds, so BatchCheckInAsync deletes only files that
                // were uploaded.
                _exportedImages.Add(localSource);
            }
            if (!batch.HasChildren())
            {
                return bytesTransferred;
            }

            foreach (Node node in batch.Children)
            {
                cancellationToken.ThrowIfCancellationRequested();
                bytesTransferred += RemoteExport(node, remoteDestination, cancellationToken);
            }

            return bytesTransferred;
        }

        public Task UploadAsync(string localSource, string remoteDestination,
            CancellationToken cancellationToken)
        {
            // The file is read and the UploadData built on the caller's thread, so a missing or
            // locked file throws right away rather than faulting the task. No fingerprint
            // comparison is made here, unlike Upload.
            byte[] bytes = File.ReadAllBytes(localSource);
            UploadData uploadData = new UploadData(identificationTokenSource.Token, remoteDestination, new MemoryStream(bytes));
            return Task.Factory.StartNew(() =>
            {
                _mtomService.Upload(uploadData);
            }, cancellationToken, TaskCreationOptions.AttachedToParent, TaskScheduler.Current);
        }

        /// <summary>
        /// Transmite una copia de <paramref name="localSource"/> al servicio, si su fingerprint difiere del archivo remoto.
        /// </summary>
        /// <param name="localSource">Ruta completa del archivo fuente (aquel que esta en el equipo local).</param>
        /// <param name="remoteDestination">Ruta del destino en el servicio, relativa a la carpeta data del servicio.
        /// </param>
        /// <param name="cancellationToken">Cancellation object</param>
        public long Upload(string localSource, string remoteDestination, CancellationToken cancellationToken)
        {
            // Throws if localSource does not exist, before any comparison. The returned value is
            // always the local file's length, whether the file was copied, sent, or skipped.
            FileInfo fi = new FileInfo(localSource);
            long bytesTransferred = fi.Length;
            
            // Identical fingerprints mean the remote copy is already current, so nothing is
            // transferred.
            if (FileEqualsSync(localSource, remoteDestination) )
            {
                return bytesTransferred;
            }

            // FingerPrint diferente, Upload
            
            if (_isLocal)
            {
                // remoteDestination is relative, so in local mode it resolves under the repository
                // folder. For example, Batches/p/b.idx becomes <RepositoryPath>/Batches/p/b.idx.
                string dest = Path.Combine(_currentConfig.RepositoryPath, remoteDestination);
                FileIO.PrepareWrite(dest, CopyFlags.DontReplace | CopyFlags.DestinationDirectoryIsValid);
                // File.Copy without the overwrite flag throws if dest already exists.
                File.Copy(localSource, dest);

                return bytesTransferred;
            }

            var started = DateTime.Now;

            byte[] bytes = File.ReadAllBytes(localSource);

            UploadData uploadData = new UploadData(identificationTokenSource.Token, remoteDestination, new MemoryStream(bytes));
            
            _mtomService.Upload(uploadData);

            var elapsed = DateTime.Now - started;
            // Throughput example: 2048 bytes is 2 kB; sent in 500 ms, that gives 2*1000/500 = 4
            // kB/s. Elapsed is a double, so a 0 ms transfer produces Infinity rather than an
            // exception.
            double kbytes = bytesTransferred / 1024.0;
            double kbps = Math.Round(kbytes*1000/elapsed.TotalMilliseconds,3);
            Log.TraceInformation("ul: {0,6:0} kB in {1,6:0} ms = {2,10:0.0} kB / s", kbytes, elapsed.TotalMilliseconds, kbps);
            return bytesTransferred;
        }

        /// <summary>
        /// Returns true only when both fingerprints are non-empty and match by ordinal comparison.
        /// A missing local or remote file, or any empty fingerprint, gives false, so callers take
        /// that as "transfer needed". Note the argument order: local path first, then the
        /// service-relative path.
        /// </summary>
        public bool FileEqualsSync(string localPath, string remotePath)
        {
            string localHash = ProjectManagerService.ComputeFingerPrint(localPath);
                
            if (string.IsNullOrEmpty(localHash))
            {
                return false;
            }
            
            string remoteHash = GetFingerPrint(remotePath);
            
            if (string.IsNullOrEmpty(remoteHash))
            {
                return false;
            }
            
            return String.Equals(localHash, remoteHash);
        }

        /// <summary>
        /// Descarga un archivo del servicio y lo almacena en el sistema local.
        /// </summary>
        /// <param name="remoteSource">
        /// Ruta del origen en el servicio, relativa al directorio base de data del servicio.
        /// </param>
        /// <param name="localDestination">
        /// Ruta del archivo de destino en el sistema local.
        /// </param>
        /// <param name="cancellationToken">Cancellation Token</param>
        public Task<int> DownloadAsync(string remoteSource, string localDestination,
            CancellationToken cancellationToken)
        {
            // The token is captured now, at call time. The remote read begins through the
            // Begin/End pair and the file is written in the continuation.
            DownloadParameters downloadParameters = new DownloadParameters(identificationTokenSource.Token, remoteSource);
            return Task<DownloadData>.Factory.FromAsync(_mtomService.BeginDownload, _mtomService.EndDownload,
                    downloadParameters, cancellationToken)
                .ContinueWith(t =>
                {
                    // t.Result rethrows the download's failure (wrapped in AggregateException) if
                    // the Begin/End call faulted.
                    if (!t.Result.stream.CanRead)
                    {
                        throw new Exception(Babl.GetString("DataStreamError"));
                    }

                    FileIO.PrepareWrite(localDestination, CopyFlags.DontReplace | CopyFlags.DestinationDirectoryIsValid);

                    try
                    {
                        // FileMode.Create truncates any existing file. The returned count is the
                        // written length cast to int.
                        using (FileStream fileStream = new FileStream(localDestination, FileMode.Create))
                        {
                            t.Result.stream.CopyTo(fileStream, ProjectClient.BlockSize);
                            return (Int32)fileStream.Length;
                        }
                    }
                    finally
                    {
                        // The service stream is closed in every case, including when the copy
                        // throws.
                        t.Result.stream.Close();
                    }
                }, cancellationToken, TaskContinuationOptions.AttachedToParent, TaskScheduler.Current);
        }

        /// <summary>
        /// Returns 0 without touching disk when the local file already matches the remote
        /// fingerprint. Otherwise it returns the copied file's length. Callers that sum the results
        /// therefore count only files that actually changed.
        /// </summary>
        public int Download(string remoteSource, string localDestination,
            CancellationToken cancellationToken)
        {
            if (FileEqualsSync(localDestination, remoteSource))
            {
                return 0;
            }

            if (_isLocal)
            {
                string src = Path.Combine(_currentConfig.RepositoryPath,remoteSource);

                // In local mode, a missing source is reported as a UserException naming the full
                // path.
                if (!File.Exists(src))
                {
                    throw new UserException(Babl.GetString("FileExistError") + src);
                }
                try
                {
                    FileIO.PrepareWrite(localDestination, CopyFlags.DontReplace | CopyFlags.DestinationDirectoryIsValid);
                    File.Copy(src, localDestination);
                }
                catch (Exception ex)
                {
                    // Only IOExceptions, such as a file already existing at the destination, are
                    // logged and turned into UserExceptions with the same message. Other
                    // exceptions propagate unchanged in type.
                    if (ex is IOException)
                    {
                        Log.TraceException(ex);
                        throw new UserException(ex.Message, ex);
                    }
                    throw ex;
                }

                FileInfo fi = new FileInfo(localDestination);
                return (int) fi.Length;
            }
            
            DateTime started = DateTime.Now;

            DownloadParameters downloadParameters = new DownloadParameters(identificationTokenSource.Token, remoteSource);
            DownloadData downloadData = _mtomService.Download(downloadParameters);
            // The stream is checked before PrepareWrite, so an unreadable stream leaves the local
            // destination untouched.
            if (!downloadData.stream.CanRead)
            {
                throw new Exception(Babl.GetString("DataStreamError"));
            }

            FileIO.PrepareWrite(localDestination, CopyFlags.DontReplace | CopyFlags.DestinationDirectoryIsValid);

            try
            {
                using (FileStream fileStream = new FileStream(localDestination, FileMode.Create))
                {
                    downloadData.stream.CopyTo(fileStream, ProjectClient.BlockSize);
                    Int32 bytesTransferred = (Int32) fileStream.Length;
                    TimeSpan elapsed = DateTime.Now-started;
                    double kbytes = bytesTransferred/1024.0;
                    double kbps = Math.Round(kbytes*1000/elapsed.TotalMilliseconds,3);
                    Log.TraceInformation("dl: {0,6:0} kB in {1,6:0} ms = {2,10:0.0} kB / s", kbytes, elapsed.TotalMilliseconds, kbps);
                    return bytesTransferred;
                }
            }
            finally
            {
                downloadData.stream.Close();
            }
        }

        public Task DeleteManagedProject(Guid projectId, CancellationToken cancellationToken)
        {
            return new Task(() =>
            {
                _httpService.DeleteManagedProject(identificationTokenSource.Token,projectId);
            }, cancellationToken, TaskCreationOptions.AttachedToParent);
        }

        /// <summary>
        /// Publishes the local project folder data/Projects/&lt;DisplayName&gt; to the service. The
        /// steps run in order: for a new project, script files are pulled into the project folder;
        /// then the target is chosen (the last version folder if versions exist); then stale remote
        /// files are pruned; then each file is uploaded. Upload skips files whose fingerprints
        /// already match.
        /// </summary>
        public Task PutProject(ManagedProject managedProject, Project project, bool isNew, CancellationToken cancellationToken)
        {
            return new Task(() =>
            {
                if (managedProject == null)
                {
                    throw new Exception(Babl.GetString("ManagedBatchNotDefinedError"));
                }
                //Si es nuevo copiar al proyecto todos los scripttype que no esten dentro del proyecto
                if (isNew)
                {
                    // Script paths may be relative to project.Path. Scripts whose folder is
                    // neither project.Path nor one of its subfolders are copied into the project
                    // root, so the project is self-contained on the service. Scripts already
                    // inside the tree are left alone.
                    foreach (ScriptType scriptType in project.ScriptTypes)
                    {
                        string scriptPath = scriptType.Path;
                        if (!Path.IsPathRooted(scriptPath))
                        {
                            scriptPath = Path.Combine(project.Path, scriptPath);
                        }
                        if (System.IO.File.Exists(scriptPath))
                        {
                            // Normalizes to a full local path so the folder comparisons below
                            // match the form Directory.EnumerateDirectories returns.
                            scriptPath = Path.GetFullPath(new Uri(scriptPath).LocalPath);
                            var scriptDirectoryPath = Path.GetDirectoryName(scriptPath);
                            if (!project.Path.Equals(scriptDirectoryPath) && !Directory.EnumerateDirectories(
                                project.Path, "*", SearchOption.AllDirectories).Contains(scriptDirectoryPath))
                            {
                                var newScriptPath = Path.Combine(project.Path, Path.GetFileName(scriptPath));
                                File.Copy(scriptPath, newScriptPath, true);
                                // A script copied into the root is stored as a bare file name,
                                // relative to the project; otherwise the full path is kept.
                                scriptType.Path = Path.GetDirectoryName(newScriptPath) == project.Path ? Path.GetFileName(newScriptPath) : newScriptPath;
                            }

                            cancellationToken.ThrowIfCancellationRequested();
                        }
                    }
                }
                
                // Si el proyecto tiene versiones subir los archivos a Versions/idVersions
                string remoteDestination = Path.Combine("Projects", managedProject.Id.ToString());
                // With versions, the target becomes Projects/<id>/Versions/<lastVersionId>;
                // without them, Projects/<id>. LastVersion being null while Versions is non-empty
                // is treated as an error.
                if (managedProject.Versions != null && managedProject.Versions.Any())
                {
                    Version version = managedProject.LastVersion;
                    if (version == null)
                    {
                        throw new Exception(Babl.GetString("LastVersionError"));
                    }
                    remoteDestination = Path.Combine(remoteDestination, "Versions", version.Id.ToString());
                }
                // Obtener archivos del proyecto
                string projectPath = Path.Combine(SystemVariables.GetDataDir(), "Projects", project.DisplayName);
                // Paths are made relative to projectPath, so the same relative path addresses the
                // local file and, under remoteDestination, the remote one. An empty folder raises
                // NoFilesProjectDirError.
                List<string> files = null;
                string[] directoryFiles = Directory.GetFiles(projectPath, "*", SearchOption.AllDirectories);
                if (directoryFiles.Any())
                {
                    files = directoryFiles.Select(f => ProjectManagerService.MakeRelativePath(projectPath, f)).ToList();
                }
                if (files == null || !files.Any())
                {
                    throw new Exception(string.Format(Babl.GetString("NoFilesProjectDirError"), projectPath));
                }
                //Si el proyecto está compartido, no borrar ninguno de los archivos del servicio
                if (!isNew && !managedProject.ShareProject)
                {
                    //Borrar todos los archivos en data/Projects/id del servicio que no se encuentren en data/Projects/TemplateName
                    string[] remoteFiles = _httpService.ListContentDir(identificationTokenSource.Token, remoteDestination);
                    // For an existing, unshared project, each remote file with no local
                    // counterpart is deleted, except names starting with "counters". A shared
                    // project, or a new one, keeps all remote files.
                    if (remoteFiles != null)
                    {
                        foreach (string remoteFile in remoteFiles)
                        {
                            string localFile = Path.Combine(projectPath, remoteFile);
                            string remoteFilePath = Path.Combine(remoteDestination, remoteFile);
                            if (!File.Exists(localFile) && !(Path.GetFileName(localFile).StartsWith("counters")))
                            {
                                _httpService.DeleteFile(identificationTokenSource.Token, remoteFilePath);
                                cancellationToken.ThrowIfCancellationRequested();
                            }
                        }
                    }
                    
                }

                // The test is on the relative path, so only entries whose path begins with
                // "counters" at the project root are skipped.
                foreach (string file in files)
                {
                    // No subir los archivos de counters, se suben al cerrar el proyecto.
                    if (!(file.StartsWith("counters")))
                    {
                        string localFile = Path.Combine(projectPath, file);
                        string remoteFile = Path.Combine(remoteDestination, file);
                        Upload(localFile, remoteFile, cancellationToken);
                        cancellationToken.ThrowIfCancellationRequested();
                    }
                }
            }, cancellationToken, TaskCreationOptions.AttachedToParent);
        }
        
        public Task<Project> GetProject(ManagedProject managedProject, CancellationToken cancellationToken)
        {
            return GetProject(managedProject, false, cancellationToken);
        }

        public Task<Project> DownloadProject(ManagedProject managedProject, CancellationToken cancellationToken)
        {
            return GetProject(managedProject, true, cancellationToken);
        }

        /// <summary>
        /// Downloads a project's files and returns a Project whose FilePath points to project.ipsx.
        /// It returns null when the service lists nothing for the folder. With versions, the last
        /// version's folder is used, and that version must also appear in Versions.
        /// </summary>
        private Task<Project> GetProject(ManagedProject managedProject, bool toLocalStorage, CancellationToken cancellationToken)
        {
            return new Task<Project>(() =>
            {
                if (managedProject == null)
                {
                    throw new Exception(Babl.GetString("ManagedProjectNotDefinedError"));
                }
                
                string remotePath = Path.Combine("Projects", managedProject.Id.ToString());
                // Si el proyecto tiene versiones en el servicio (managedProject.Versions != null)
                if (managedProject.Versions != null && managedProject.Versions.Any())
                {
                    // Cual es la ultima version
                    Guid versionId = managedProject.LastVersion.Id;
                    // Si esta esta nula
                    if (managedProject.Versions.FirstOrDefault(x => x.Id.Equals(versionId)) == null)
                    {
                        throw new Exception(string.Format(Babl.GetString("ProjectVersionIdError"), versionId));
                    }
                    remotePath = Path.Combine(remotePath, "Versions", versionId.ToString()); 
                }
                string file = DownloadProjectFiles(remotePath, managedProject, toLocalStorage, cancellationToken);
                if (!String.IsNullOrEmpty(file))
                {
                    Project proj = new Project(null, true) {FilePath = file};
                    return proj;
                }
                return null;
            }, cancellationToken, TaskCreationOptions.AttachedToParent);
        }
        
        
        /// <summary>
        /// Downloads a specific version into data/Projects/&lt;DisplayName&gt;. Versions must be
        /// non-null and contain versionId, or the task fails.
        /// </summary>
        public Task<Project> GetProject(ManagedProject managedProject, Guid versionId, CancellationToken cancellationToken)
        {
            return new Task<Project>(() =>
            {
                if (managedProject == null)
                {
                    throw new Exception(Babl.GetString("ManagedProjectNotDefinedError"));
                }
                if (managedProject.Versions.FirstOrDefault(x => x.Id.Equals(versionId)) == null)
                {
                    throw new Exception(string.Format(Babl.GetString("ProjectVersionIdError"), versionId));
                }
                string remotePath = Path.Combine("Projects", managedProject.Id.ToString(), "Versions", versionId.ToString());
                string file = DownloadProjectFiles(remotePath, managedProject, false, cancellationToken);
                if (!string.IsNullOrEmpty(file))
                {
                    Project proj = new Project(null, true) { FilePath = file };
                    return proj;
                }
                return null;
            }, cancellationToken, TaskCreationOptions.AttachedToParent);
        }
    
        /// <summary>
        /// Decides whether to sync, then downloads file by file. A sync runs when the local and
        /// remote recursive file counts differ. For example, 10 local and 12 remote files trigger a
        /// full pass. With equal counts, it runs only when project.ipsx's fingerprints differ. If
        /// counts match and the listing has no project.ipsx, nothing is downloaded. The returned
        /// path is always &lt;localPath&gt;/project.ipsx, whether or not that file exists.
        /// </summary>
        private string DownloadProjectFiles(string remotePath, ManagedProject managedProject, bool toLocalStorage, CancellationToken cancellationToken)
        {
            // Agarrar la lista de archivos de remoto
            string[] files = _httpService.ListContentDir(identificationTokenSource.Token, remotePath);
            // A null listing tells callers the project could not be read; they return no Project.
            if(files == null)
            {
                return null;
            }
            string localPath = toLocalStorage
                ? managedProject.LocalPath
                : Path.Combine(SystemVariables.GetDataDir(), "Projects", managedProject.DisplayName);
            // Contar archivos en local
            int localFileCount = 0;
            if (Directory.Exists(localPath))
            {
                localFileCount = Directory.GetFiles(localPath, "*", SearchOption.AllDirectories).Length;
            }
            int remoteFileCount = files.Length;
            bool dl = localFileCount != remoteFileCount;
            //si tienen la misma cantidad de archivos, seguir aca
            string projectFileName = files.FirstOrDefault(f => string.Equals(Path.GetFileName(f), "project.ipsx"));
            if (!dl && !String.IsNullOrEmpty(projectFileName))
            {
                // Comparar el archivo project.ipsx en Remoto con el del origen local, comparar por fingerprint
                string remoteProject = Path.Combine(remotePath, projectFileName);
                string localProject = Path.Combine(localPath, projectFileName);
                dl = !FileEqualsSync(localProject, remoteProject);
            }
            if (dl)
            {
                foreach (string file in files)
                {
                    //por cada archivo Comparar fingerprint con el mismo archivo en local. Si no existe descargar
                    string localFile = Path.Combine(localPath, file);
                    // Skips any listed name that resolves outside localPath, such as one
                    // containing "..", so downloads stay within the project folder.
                    if (!IsInsideDirectory(localPath, localFile))
                    {
                        continue;
                    }
                    string remoteFile = Path.Combine(remotePath, file);
                    // Each file is fetched through Download, so files already identical locally
                    // are skipped even during a full pass.
                    Download(remoteFile, localFile, cancellationToken);
                }
            }
            // en este punto ya tenemos todos los archivos actualizados, tanto de batches como de projeto, llave y counters
            return Path.Combine(localPath, "project.ipsx");
        }
        
        /// <summary>
        /// Same as DownloadProjectFiles below, but targets data/Projects/&lt;DisplayName&gt;
        /// instead of the project's LocalPath. Both run synchronously and ignore versions.
        /// </summary>
        public string GetProjectFiles(ManagedProject managedProject, CancellationToken cancellationToken)
        {
            if (managedProject == null)
            {
                throw new Exception(Babl.GetString("ManagedProjectNotDefinedError"));
            }
            string remotePath = Path.Combine("Projects", managedProject.Id.ToString());
            return DownloadProjectFiles(remotePath, managedProject, false, cancellationToken);
        }

        public string DownloadProjectFiles(ManagedProject managedProject, CancellationToken cancellationToken)
        {
            if (managedProject == null)
            {
                throw new Exception(Babl.GetString("ManagedProjectNotDefinedError"));
            }
            string remotePath = Path.Combine("Projects", managedProject.Id.ToString());
            return DownloadProjectFiles(remotePath, managedProject, true, cancellationToken);
        }

        private void RemoteImport(Node batchNode, string remoteSource, CancellationToken cancellationToken)
        {
            if (batchNode.Item != null && batchNode.Item is ExternalFile)
            {
                ExternalFile file = batchNode.Item as ExternalFile;
                if (file == null)
                {
                    return;
                }
                string dest = file.PathOnDisk;
                // The file name is taken before RemoveCustomLink, and PathOnDisk is read again
                // after it. The download goes to the path the item reports after that call, under
                // the name it had before.
                string fileName = Path.GetFileName(dest);
                string fileRemotePath = Path.Combine(remoteSource, fileName);
                file.RemoveCustomLink();
                cancellationToken.ThrowIfCancellationRequested();
                dest = file.PathOnDisk;
                Download(fileRemotePath, dest, cancellationToken);
            }
            if (!batchNode.HasChildren())
            {
                return;
            }

            foreach (Node node in batchNode.Children)
            {
                RemoteImport(node, remoteSource, cancellationToken);
            }
        }
        
        //recibe los guid de projectId y batchId, y la raiz del batch
        public Task BatchCheckOutAsync(Guid projectId, Guid batchId, Node rootNode, CancellationToken cancellationToken)
        {
            // path es data/Batches/id del project/id del batch
            string batchPath = Path.Combine("Batches", projectId.ToString(), batchId.ToString());
            
            // The remote paths are plain strings: Batches/<projectId>/<batchId> with .idx or .dat
            // appended by ChangeExtension, since a Guid string has no dot. Images come from the
            // folder Batches/<projectId>/<batchId>.
            return new Task(() =>
            {
                // The reverse of the check-in: the batch's .idx and .dat come into the cache (<cache>\<batch>.idx), its tree
                // is read from them, its images come into its folder (<cache>\<batch>\), and only then is it put below the root.
                string localPath = Path.Combine(SystemVariables.CacheDirectory, batchId.ToString());
                Download(Path.ChangeExtension(batchPath, ".idx"), Path.ChangeExtension(localPath, ".idx"), cancellationToken);
                Download(Path.ChangeExtension(batchPath, ".dat"), Path.ChangeExtension(localPath, ".dat"), cancellationToken);
                cancellationToken.ThrowIfCancellationRequested();

                Node batchNode = Storage.Load(localPath);
                RemoteImport(batchNode, batchPath, cancellationToken);
                // The node is marked locked and checked in, then attached to rootNode. The attach
                // happens on the task's thread, so rootNode.Children changes when the task runs,
                // not when this method returns.
                batchNode.IsLocked = true;
                batchNode.IsCheckedIn = true;
                batchNode.Parent = rootNode;
                rootNode.Children.Add(batchNode);
            }, cancellationToken, TaskCreationOptions.AttachedToParent);
        }

        /// <summary>
        /// Saves the batch tree to disk and uploads its .idx and .dat, then its images into
        /// Batches/&lt;projectId&gt;/&lt;batchGuid&gt;. It then updates the matching ManagedBatch
        /// (size, image count, name, SubstituteId) and deletes the local copies. The ManagedBatch
        /// lookup comes after all uploads, so a missing ManagedBatch fails the task only once the
        /// files are already on the service.
        /// </summary>
        public Task BatchCheckInAsync(ManagedProject managedProject, Node batchNode, CancellationToken cancellationToken)
        {
            return new Task(() =>
            {
                // path es data/Batches/id del project/id del batch
                string remoteDestination = Path.Combine("Batches", managedProject.Id.ToString(), batchNode.Item.Guid.ToString());
                
                // Item.Serialization is set globally to WriteToDisk before Storage.Save, and it
                // stays set after this task.
                Progress.SetCompletion(0);
                // Grabar los archivos .idx, .dat y .jpg/.tif del batch actual
                Item.Serialization = Serialization.WriteToDisk;
                
                string localPath;
                ScanningContext scContext = batchNode.Item.ScanningContext;
                if (scContext == null)
                {
                    // Without a scanning context the batch is written under the cache, named by
                    // the item Guid. Otherwise it is written next to the scanning folder:
                    // ChangeExtension on <dir> gives <dir>.idx and <dir>.dat beside it.
                    localPath = Path.Combine(SystemVariables.CacheDirectory, batchNode.Item.Guid.ToString());
                }
                else
                {
                    localPath = scContext.DirectoryName;
                }
                
                string localIdxPath = Path.ChangeExtension(localPath, ".idx");
                string localDatPath = Path.ChangeExtension(localPath, ".dat");

                Storage.Save(batchNode, localPath);
                long bytesTransferred = 0;
                bytesTransferred += Upload(localIdxPath, Path.ChangeExtension(remoteDestination, ".idx"), cancellationToken);
                bytesTransferred += Upload(localDatPath, Path.ChangeExtension(remoteDestination, ".dat"), cancellationToken);
                
                cancellationToken.ThrowIfCancellationRequested();
                
                Statistics statistics = new Statistics(batchNode, false);

                // Guardar resultados
                _exportedImages.Clear();
                // el bytes transferred son el tamano del archivo idx+dat+jpgs
                bytesTransferred += RemoteExport(batchNode, remoteDestination, cancellationToken);
                
                // Actualizar el ManagedBatch con los datos del batchNode
                ManagedBatch managedBatch = managedProject.Batches.FirstOrDefault(b => b.Id.Equals(batchNode.Item.Guid));
                // Batches are matched on the item Guid; the ManagedBatch must already exist in
                // managedProject.Batches.
                if (managedBatch == null)
                {
                    throw new Exception(Babl.GetString("ManagedBatchNodeError"));
                }
                // Size is the sum of the .idx, .dat and image file lengths, counting unchanged
                // files too. ImageCount is the number of images RemoteExport uploaded.
                managedBatch.Size = bytesTransferred;
                managedBatch.ImageCount = _exportedImages.Count;
                if (!Equals(managedBatch.Name,batchNode.Name))
                {
                    managedBatch.Name = batchNode.Name;
                }
                managedBatch.SubstituteId = batchNode.Item.Guid;
                
                if (_currentConfig != null)
                {
                    managedBatch.Write(_currentConfig);
                }


                
                // Cleanup is best-effort: the local .idx, .dat and each exported image are removed
                // through TryDelete.
                FileIO.TryDelete(localIdxPath);
                FileIO.TryDelete(localDatPath);
                
                if (_exportedImages.Any())
                {
                    foreach (string image in _exportedImages)
                    {
                        FileIO.TryDelete(image);
                    }
                }
                
                if (scContext != null)
                {
                    string sPath = scContext.DirectoryName;
                    if (Directory.Exists(sPath))
                    {
                        DirectoryInfo tempdir = new DirectoryInfo(sPath);
                        // Only the top level is checked: the scanning folder is removed when it
                        // holds no files, whatever subfolders it has.
                        if (tempdir.GetFiles().Length == 0)
                        {
                            Log.TraceInformation(string.Format("CheckIn - deleting {0}", sPath));
                            FileIO.TryDeleteDirectory(sPath, "*.*");
                        }
                    }
                }
            }, cancellationToken, TaskCreationOptions.AttachedToParent);
            
        }
        #endregion

        /// <summary>
        /// Compares full paths case-insensitively against the base with exactly one trailing
        /// separator. For example, base C:\data\proj matches C:\data\proj\a.txt but not
        /// C:\data\proj2\a.txt. An empty base means the current directory.
        /// </summary>
        private static bool IsInsideDirectory(string baseDirectory, string path)
        {
            string basePath = Path.GetFullPath(string.IsNullOrEmpty(baseDirectory) ? "." : baseDirectory)
                .TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar;
            string fullPath = Path.GetFullPath(path);
            return fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// True once the list holds at least one .idx, one .dat and one .jpg or .tif, in any order,
        /// checked case-insensitively. It returns at the first point all three are seen. An empty
        /// list gives false.
        /// </summary>
        private static bool IsValidBatchFiles(IEnumerable<string> fileList)
        {
            bool idx = false, dat = false, image = false;

            foreach (string file in fileList)
            {
                String extension = System.IO.Path.GetExtension(file).ToLower();

                // Each flag is set only while false, so once found it stays true for the rest of
                // the scan.
                if (!idx)
                {
                    idx = (extension == ".idx");
                }
                if (!dat)
                {
                    dat = (extension == ".dat");
                }

                if (!image)
                {
                    image = (extension == ".jpg");
                }

                if (!image)
                {
                    image = (extension == ".tif");
                }

                if (idx && dat && image)
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Collects the batch's top-level files, Batches/&lt;projectId&gt;/&lt;batchId&gt;*, minus
        /// the excluded kinds, and adds every file in Batches/&lt;projectId&gt;/&lt;batchId&gt;/
        /// prefixed with the batch id. It requires a valid .idx/.dat/image set, then mirrors the
        /// files under LocalRepositoryPath. The result sums Download's return values, so files
        /// already identical locally add 0.
        /// </summary>
        public long DownloadBatchSync(Guid projectId, Guid batchId, CancellationToken cancellationToken)
        {
            string remoteProjectDir = System.IO.Path.Combine("Batches", projectId.ToString());

            string remoteBatchDir = System.IO.Path.Combine("Batches", projectId.ToString(), batchId.ToString());
            string batchFileSearch = batchId.ToString() + "*";

            List<string> files = new List<string>();

            IEnumerable<string> fileList = this._httpService.ListContentDir(this.identificationTokenSource.Token, remoteProjectDir, batchFileSearch);
            if (fileList.Any())
            {
                foreach (string file in fileList)
                {
                    // The .cs and .ac tests are substring matches anywhere in the name, while the
                    // other three compare the whole extension.
                    if (!String.Equals(System.IO.Path.GetExtension(file), ".ipmx", StringComparison.InvariantCultureIgnoreCase) &&
                        !String.Equals(System.IO.Path.GetExtension(file), ".lock", StringComparison.InvariantCultureIgnoreCase) &&
                        !String.Equals(System.IO.Path.GetExtension(file), ".stat", StringComparison.InvariantCultureIgnoreCase) &&
                        !file.Contains(".cs") && !file.Contains(".ac"))
                    {
                        files.Add(file);
                    }
                }
            }

            cancellationToken.ThrowIfCancellationRequested();

            fileList = this._httpService.ListContentDir(this.identificationTokenSource.Token, remoteBatchDir, "*");
            if (fileList.Any())
            {
                // Folder entries are prefixed with the batch id, so every collected path is
                // relative to Batches/<projectId> and maps onto both the remote and the local
                // tree.
                files.AddRange(fileList.Select(f => System.IO.Path.Combine(batchId.ToString(), f)));
            }

            if (!IsValidBatchFiles(files.ToArray()))
            {
                throw new Exception(String.Format(Babl.GetString("BatchEmptyError0"), batchId));
            }

            cancellationToken.ThrowIfCancellationRequested();

            string localRepository = System.IO.Path.Combine(ProjectManager.LocalRepositoryPath, remoteProjectDir);
            long bytesTransferred = 0;

            foreach (string file in files)
            {
                string localFilePath = System.IO.Path.Combine(localRepository, file);
                if (!IsInsideDirectory(localRepository, localFilePath))
                {
                    continue;
                }
                string remoteFilePath = System.IO.Path.Combine(remoteProjectDir, file);

                bytesTransferred += Download(remoteFilePath, localFilePath, cancellationToken);
            }

            return bytesTransferred;
        }

        /// <summary>
        /// Local counterpart of DownloadBatchSync. It applies the same filtering and validation,
        /// with paths relative to &lt;LocalRepositoryPath&gt;/Batches/&lt;projectId&gt;, and
        /// uploads each file. Directory.GetFiles throws if the project folder or the batch folder
        /// does not exist.
        /// </summary>
        public long UploadBatchSync(Guid projectId, Guid batchId, CancellationToken cancellationToken)
        {
            string projPart = System.IO.Path.Combine("Batches", projectId.ToString());
            
            string localProjFolder = System.IO.Path.Combine(ProjectManager.LocalRepositoryPath, "Batches", projectId.ToString());
            string localBatch = System.IO.Path.Combine(localProjFolder, batchId.ToString());
            
            string batchFileSearch = String.Format("{0}*", batchId);
            List<string> files = new List<string>();

            // The name pattern is applied in every subfolder, not only at the top level.
            IEnumerable<string> fileList = System.IO.Directory.GetFiles(localProjFolder, batchFileSearch, SearchOption.AllDirectories);
            if (fileList.Any())
            {
                foreach (string file in fileList)
                {
                    if (!String.Equals(System.IO.Path.GetExtension(file), ".ipmx", StringComparison.InvariantCultureIgnoreCase) &&
                        !String.Equals(System.IO.Path.GetExtension(file), ".lock", StringComparison.InvariantCultureIgnoreCase) &&
                        !String.Equals(System.IO.Path.GetExtension(file), ".stat", StringComparison.InvariantCultureIgnoreCase) &&
                        !file.Contains(".cs") && !file.Contains(".ac"))
                    {
                        files.Add(ProjectManagerService.MakeRelativePath(localProjFolder, file));
                    }
                }
            }

            cancellationToken.ThrowIfCancellationRequested();

            fileList = System.IO.Directory.GetFiles(localBatch, "*", SearchOption.TopDirectoryOnly);
            if (fileList.Any())
            {
                files.AddRange(fileList.Select(f => ProjectManagerService.MakeRelativePath(localProjFolder, f)));
            }

            if (!IsValidBatchFiles(files.ToArray()))
            {
                throw new Exception(String.Format(Babl.GetString("BatchEmptyError0"), batchId));
            }

            long bytesTransferred = 0;
            // Upload returns each file's length even when it skips an identical file, so the total
            // equals the combined size of all listed files.
            foreach (string file in files)
            {
                string localFilePath = System.IO.Path.Combine(localProjFolder, file);
                string remoteFilePath = System.IO.Path.Combine(projPart, file);

                bytesTransferred += Upload(localFilePath, remoteFilePath, cancellationToken);
            }

            return bytesTransferred;
        }
    }
}
