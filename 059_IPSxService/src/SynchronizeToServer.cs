/*
 * Synchronizes managed projects and their batches between a local service store and a remote
 * server. Run first reconciles the project lists in UpdateProjects, taking the remote list from
 * the server, or from DCoreAPI scan configurations when AppRootDir is "IPSxForJalnevo". Then, for
 * each returned project the caller may work on, Run either recovers batch states on the first
 * visit (RecoverBatches) or runs UpdateBatches. UpdateBatches pairs local and server batch
 * snapshots and dispatches at most one action per snapshot category per pass. The batch actions
 * mostly lock the batch on one or both sides, copy fields across, save and force-unlock, while
 * uploads and downloads also hold an interprocess counter on during the transfer.
 */
#region

using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using IPSxCore;
using IPSxServiceApi;

#endregion

namespace IPSxService
{
    /// <summary>
    /// Keeps projects and their batches in step between the local store (Service) and the remote
    /// server (Server). In Jalnevo mode, projects come from scan configurations and batches are
    /// never synchronized.
    /// </summary>
    class SynchronizeToServer
    {
        #region public method

        /// <summary>
        /// Builds a synchronizer over an existing server and local service. Client is left unset
        /// here, so the authorization checks in CanRequestBatch and CanUploadBatch pass a null
        /// Client unless Init is called afterwards.
        /// </summary>
        public SynchronizeToServer( ProjectManagerRemoteService server, ManagedProjectLocalService service )
        {
            Server = server;
            Service = service;
        }

        /// <summary>
        /// Creates the local service for User.AutoSyncUser and leaves Server null. Server must be
        /// supplied through Init before Run takes the non-Jalnevo path, because UpdateProjects and
        /// every batch method dereference it.
        /// </summary>
        public SynchronizeToServer()
        {
            _firstTimeSet = new HashSet<Guid>();
            Service = new ManagedProjectLocalService( User.AutoSyncUser );
            Server = null;
        }
        /// <summary>
        /// Precondition: remoteService must be a ProjectManagerRemoteService. The `as` cast yields
        /// null otherwise, and the CurrentUsername read on the next line would then throw. Client
        /// is stored before the login check because the batch rules later test activities against
        /// it.
        /// </summary>
        public void Init( ManagedProjectRemoteService remoteService, User clientUser )
        {
            Server = remoteService as ProjectManagerRemoteService;
            Client = clientUser;
            // The comparison is culture-invariant and case-sensitive. If the server session
            // already belongs to the client name, the login is skipped; any difference, including
            // case only ("Admin" vs "admin"), triggers a fresh Login with the client's
            // credentials.
            if ( string.Equals( Server.CurrentUsername, Client.Name, StringComparison.InvariantCulture ) )
            {
                return;
            }
            Server.Login( clientUser.Name, clientUser.Password );
        }

        /// <summary>
        /// Opens the DCoreAPI connection that Run checks through DCoreAPI.IsConnected and that
        /// UpdateProjects uses to explore and download scan configurations in Jalnevo mode.
        /// </summary>
        public void InitJalnevo()
        {
            DCoreAPI.Connect();
        }
        public void Run()
        {
            // In Jalnevo mode with no server, nothing can be synchronized until the platform
            // connection is up.
            if ( (Server == null) && (SystemVariables.AppRootDir == "IPSxForJalnevo") && !DCoreAPI.IsConnected )
            {
                return;
            }

            // Without a local service there is nothing to compare against. ProjectManager also
            // resolves through Service, so every later step needs it.
            if ( Service == null )
            {
                return;
            }
            // A fresh token is created on each call and nothing here cancels it. It is only handed
            // down to the private Run and on to the batch passes.
            var tokenSource = new CancellationTokenSource();

            Run( tokenSource.Token );
            return;
        }

        /// <summary>
        /// Reconciles the project lists by id. Local-only shared projects are deleted, remote-only
        /// shared projects are downloaded, and projects present on both sides are refreshed when
        /// their timestamps differ. Returns null when no remote list is available, otherwise the
        /// common projects plus the newly added ones; deleted projects are never in the result.
        /// Example: local {A,B} and remote {B,C} delete A, refresh B if needed, add C, and return
        /// [B,C] when C is shared.
        /// </summary>
        public IEnumerable<ManagedProject> UpdateProjects()
        {

            ManagedProjectTO[] serverProjectTOs = null;

            // The local list is refreshed before the remote one is read, so the diff below runs on
            // current data from both sides.
            Service.UpdateManagedProjects();

            if ( SystemVariables.AppRootDir == "IPSxForJalnevo" )
            {
                // The null-conditional keeps a null exploration result as null, which the check
                // below turns into an early null return.
                serverProjectTOs = DCoreAPI.ExploreScanConfigurations()?.ToArray();
            }
            else
            {
                Server.UpdateManagedProjects();
                serverProjectTOs = Server.Projects.ToArray();
            }
            var clientProjectTOs = Service.Projects.ToArray();


            // Returning here, before any deletion, means an unavailable remote list never empties
            // the local store. Enumerating Except or Intersect with a null sequence would also
            // throw ArgumentNullException.
            if ( serverProjectTOs == null )
            {
                return null;
            }
            // _projectIdTOComparer decides which transfer objects count as the same project. These
            // LINQ queries are deferred and only run when the foreach loops below enumerate them.
            var projectToDelete = clientProjectTOs.Except( serverProjectTOs, _projectIdTOComparer );
            var projectToAdd    = serverProjectTOs.Except( clientProjectTOs, _projectIdTOComparer );
            var projectToUpdate = serverProjectTOs.Intersect( clientProjectTOs, _projectIdTOComparer );

            var ret = new List<ManagedProject>( );

            foreach ( var managedProjectTO in projectToDelete )
            {
                var clientManagedProject = Service.GetManagedProject( managedProjectTO.Id );
                // Only projects marked ShareProject are deleted locally. A local-only project that
                // was never shared, or one the service no longer returns, is left alone.
                if ( ( clientManagedProject == null ) || ! clientManagedProject.ShareProject )
                {
                    continue;
                }
                Log.TraceInformation( "Project " + managedProjectTO.Name + ": deleting..." );
                // RunSynchronously makes the deletion finish before the "deleted." line is logged
                // and before the next project is handled.
                Service.DeleteManagedProject( clientManagedProject.Id ).RunSynchronously();
                Log.TraceInformation( "Project " + managedProjectTO.Name + ": deleted." );
            }

            foreach ( var commonProjectTO in projectToUpdate )
            {
                // The project is looked up in the in-memory ProjectManager configuration rather
                // than in Service, so the instance changed here is the same one that SaveProject
                // persists.
                var clientManagedProject = ProjectManager.ManagedProjects.FirstOrDefault(t => ( t.Id == commonProjectTO.Id ) );
                if ( clientManagedProject == null )
                {
                    continue;
                }
                // Refresh happens when the UTC modification times differ or the local copy is not
                // yet shared. Example: local 10:00Z and remote 10:05Z triggers a refresh, while
                // equal times on a shared project skip straight to adding it to the result.
                if ( ( DateTime.Compare( clientManagedProject.ModificationDateTime.ToUniversalTime( ), commonProjectTO.ModificationDateTime.ToUniversalTime( ) ) != 0 ) || !clientManagedProject.ShareProject )
                {
                    if ( SystemVariables.AppRootDir == "IPSxForJalnevo" )
                    {
                        Log.TraceInformation( "Project " + commonProjectTO.Name + ": updating Jalnevo project..." );
                        string projectDir = SystemVariables.GetProjectDir( );
                        // The scan configuration files are downloaded into the project directory.
                        // A null or empty path skips the file copy, but the timestamp and save
                        // below still run, so this project will not be refreshed again until the
                        // remote time changes.
                        string xmlProjectPath = DCoreAPI.DownloadFilesScanConfigurationFiles( commonProjectTO.JalnevoApplicationID, commonProjectTO.Name, commonProjectTO.Id.ToString( ), projectDir);
                        if ( !String.IsNullOrEmpty( xmlProjectPath ) )
                        {
                            // The downloaded project.ipsx is loaded with problems caught, stamped
                            // with the application id, saved under the project id, and its
                            // description is copied to the managed project. Then the whole folder,
                            // except files with the "counters" extension, is copied into the
                            // repository's Projects/<id> folder.
                            Project serverProject = ProjectCollection.Instance.Load( Path.Combine( xmlProjectPath, "project.ipsx" ), catchProblem:true);
                            serverProject.JalnevoApplicationID = commonProjectTO.JalnevoApplicationID;
                            serverProject.Save( projectId:commonProjectTO.Id.ToString());
                            clientManagedProject.Description = serverProject.Description;
                            FileIO.CopyFiles( xmlProjectPath, Path.Combine( ProjectManager.RepositoryPath, "Projects", commonProjectTO.Id.ToString( ) ), excludeExtensions:new []{"counters"} );
                        }
                    }
                    else
                    {
                        Log.TraceInformation( "Project " + commonProjectTO.Name + ": updating activities..." );
                        // Pulls activity definitions from the server. Marking the project shared
                        // means the next pass only re-runs this when the timestamps differ.
                        clientManagedProject.UpdateActivitiesFromService( Server );
                        clientManagedProject.ShareProject = true;
                    }
                    // Copying the remote timestamp makes both sides compare equal on the next
                    // UpdateProjects, so this refresh does not repeat.
                    clientManagedProject.ModificationDateTime = commonProjectTO.ModificationDateTime;
                    ProjectManager.SaveProject( clientManagedProject );
                    Log.TraceInformation( "Project " + commonProjectTO.Name + ": activities updated." );
                }
                // Every common project found in the configuration is returned, whether or not it
                // needed refreshing, so its batches are still synchronized.
                ret.Add( clientManagedProject );
            }

            if ( SystemVariables.AppRootDir == "IPSxForJalnevo" )
            {
                // For each new remote project, the scan configuration is fetched and only shared
                // ones are kept. Files are copied from projectDir/<name> into Projects/<id> in the
                // repository, the remote timestamp is copied, the Jalnevo activity defaults are
                // applied, and the project is saved.
                foreach ( var managedProjectTO in projectToAdd )
                {
                    string projectDir = SystemVariables.GetProjectDir( );
                    var serverManagedProject = DCoreAPI.GetScanConfiguration( managedProjectTO.JalnevoApplicationID, managedProjectTO.Name, managedProjectTO.Id.ToString(), projectDir);
                    if ( ( serverManagedProject != null ) && serverManagedProject.ShareProject )
                    {
                        Log.TraceInformation( "Project " + serverManagedProject.Name + ": downloading..." );
                        FileIO.CopyFiles( Path.Combine( projectDir, serverManagedProject.Name ), Path.Combine( ProjectManager.RepositoryPath, "Projects", managedProjectTO.Id.ToString() ) );
                        serverManagedProject.ModificationDateTime = managedProjectTO.ModificationDateTime;
                        UpdateIPSxForJalnevoProjectActivities( serverManagedProject );
                        ProjectManager.SaveProject( serverManagedProject );
                        Log.TraceInformation( "Project " + serverManagedProject.Name + ": downloaded." );
                        ret.Add( serverManagedProject );
                    }
                }
            }
            else
            {
                // Non-Jalnevo additions fetch the full project from the server and keep it only
                // when it is shared. Its files are downloaded before the project is saved and
                // returned.
                foreach ( var managedProjectTO in projectToAdd )
                {
                    var managedProject = Server.GetManagedProject( managedProjectTO.Id );
                    if ( ( managedProject != null ) && managedProject.ShareProject )
                    {
                        Log.TraceInformation( "Project " + managedProjectTO.Name + ": downloading..." );
                        Server.DownloadProjectFiles( managedProject );
                        ProjectManager.SaveProject( managedProject );
                        Log.TraceInformation( "Project " + managedProjectTO.Name + ": downloaded." );
                        ret.Add( managedProject );
                    }
                }
            }
            return ret;
        }

        /// <summary>
        /// Opens the Capture and Validation activities to Group.AllUserId, and restricts
        /// Exportation to Group.ServiceGroupId with manual execution. All three activities must
        /// exist, because each GetActivity result is dereferenced directly.
        /// </summary>
        void UpdateIPSxForJalnevoProjectActivities( ManagedProject serverProject )
        {
            serverProject.Activities.GetActivity( "Capture" ).AuthorizedGroup = Group.AllUserId;
            serverProject.Activities.GetActivity( "Validation" ).AuthorizedGroup = Group.AllUserId;
            var exportationActivity = serverProject.Activities.GetActivity( "Exportation" );
            exportationActivity.ExecutionMode = ExecutionMode.Manual;
            exportationActivity.AuthorizedGroup = Group.ServiceGroupId;
        }
        #endregion

        #region private method

        /// <summary>
        /// Runs one synchronization cycle and stops when there are no projects to process. A
        /// project qualifies when the caller has "Administrate" permission, or when at least one
        /// activity is authorized in general or for Client. Batches are never touched in Jalnevo
        /// mode. On a project's first visit only recovery runs, so its regular batch passes begin
        /// on the following Run.
        /// </summary>
        void Run( CancellationToken cancellationToken )
        {

            var projects = UpdateProjects();
            if ((projects == null) || !projects.Any() )
            {
                return;
            }

            foreach ( var project in projects )
            {
                bool hasPermission = SecurityManager.HasPermissions( "Administrate" );
                if ( !hasPermission )
                {
                    // Any single authorized activity is enough. IsAuthorized is tried first, and
                    // IsAuthorizedFor(Client) is the fallback.
                    hasPermission = project.Activities.Any( a => a.IsAuthorized||a.IsAuthorizedFor(Client) );
                }

                if ( hasPermission && SystemVariables.AppRootDir != "IPSxForJalnevo" )
                {
                    // _firstTimeSet records which projects have already been recovered during this
                    // instance's lifetime. Recovery therefore happens once per project id per
                    // instance.
                    if ( _firstTimeSet.Contains( project.Id ) )
                    {
                        UpdateBatches( project, cancellationToken );
                    }
                    else
                    {
                        _firstTimeSet.Add( project.Id );
                        RecoverBatches( project, cancellationToken );
                    }
                }
            }
        }

        /// <summary>
        /// Repairs batch state left behind by interrupted transfers. Only batches present on both
        /// sides are examined. Failed transfer states are reset, and batches still checked out are
        /// force-unlocked where the side allows it. A single "Nothing to recover" line is logged
        /// when no batch needed any of these steps.
        /// </summary>
        void RecoverBatches( ManagedProject project, CancellationToken cancellationToken )
        {
            Log.TraceWarning( "Recovering stage" );

            var syncSnapshots = new SyncBatchSnapshotList( project, Service.GetBatchSnapshots( project.Id ), Server.GetBatchSnapshots( project.Id ) );
            bool anyRecovery = false;
            foreach ( var t in syncSnapshots )
            {
                var clientBatch = Service.GetManagedBatch( project.Id, t.Id );
                if ( clientBatch == null )
                {
                    continue;
                }
                var serverBatch = Server.GetManagedBatch( project.Id, t.Id );
                if ( serverBatch == null )
                {
                    continue;
                }
                // A failed download whose server copy is complete goes back to ServerComplete, the
                // state RequestBatch gives a newly requested local batch. The upload check below
                // is independent, so one snapshot can trigger both resets.
                if ( t.ServerCompletedServiceFailed )
                {
                    Log.TraceWarning( $"Recovering - Service side - {clientBatch.Name}: resetting failed download" );
                    clientBatch.ContentState = ContentState.ServerComplete;
                    Service.SaveManagedBatchState( clientBatch );
                    anyRecovery = true;
                }
                // A failed upload with an empty server side goes back to ServiceComplete, so the
                // local content is treated as ready again.
                if ( t.ServerEmptyServiceFailed )
                {
                    Log.TraceWarning( $"Recovering - Service side - {clientBatch.Name}: resetting failed upload" );
                    clientBatch.ContentState = ContentState.ServiceComplete;
                    Service.SaveManagedBatchState( clientBatch );
                    anyRecovery = true;
                }
                // The unlock is forced (third argument true) only when CanUnlockBatch allows it.
                // Success or failure is logged, and either outcome counts as a recovery step.
                if ( clientBatch.CheckedOut && Service.CanUnlockBatch( clientBatch.Id ) )
                {
                    Log.TraceWarning( $"Recovering - Service side - {clientBatch.Name}: trying to unlock batch owned by {clientBatch.OwnerName}..." );
                    bool us = Service.TryUnlockBatch( project.Id, clientBatch, true );
                    Log.TraceWarning( $"Recovering - Service side - {clientBatch.Name}: ... {(us ? "success" : "failure" )}" );
                    anyRecovery = true;
                }
                if ( serverBatch.CheckedOut && Server.CanUnlockBatch( serverBatch.Id ) )
                {
                    Log.TraceWarning( $"Recovering - Server side - {serverBatch.Name}: trying to unlock batch owned by {serverBatch.OwnerName}..." );
                    bool us = Server.TryUnlockBatch( project.Id, serverBatch, true );
                    Log.TraceWarning( $"Recovering - Server side - {serverBatch.Name}: ... {(us ? "success" : "failure" )}" );
                    anyRecovery = true;
                }
            }
            if ( ! anyRecovery )
            {
                Log.TraceWarning( "Nothing to recover" );
            }
        }

        /// <summary>
        /// Uploads one batch and reports success as a bool. Any exception is logged with
        /// TraceException and turned into false, so callers never see it. Speed is bytes / (1024 ×
        /// seconds) in kB/s, or -1 when no time elapsed. Example: 2,048,000 bytes in 2.0 s gives
        /// 1000.00 kB/s. Delta is transferred bytes minus the recorded batch size.
        /// </summary>
        bool UploadSync( Guid projectId, ManagedBatch batch )
        {
            bool failed = false;
            try
            {
                var beginTime = DateTime.Now;
                long trans = Server.UploadBatchSync( projectId, batch.Id );
                double time = ( DateTime.Now - beginTime ).TotalSeconds;
                double speed = -1;
                if ( time > 0 )
                {
                    speed = trans/(1024.0*time);
                }
                Log.TraceInformation($"{batch.Name} ({batch.ImageCount} images): upload - bw {speed:0.00} kB/s - trans {trans/1024} kB - time {time:0.00} s - batch {batch.Size/1024} kB - delta {trans-batch.Size} B" );

            }
            catch ( Exception e )
            {
                failed = true;
                Log.TraceException( e, $"{batch.Name}: upload..." );
            }
            return !failed;
        }

        /// <summary>
        /// Pulls server-side metadata (history, name, size, image count) into the local batch. This
        /// only happens when the server state is ServiceComplete and the activity status or name
        /// differs. When the local lock cannot be taken nothing changes, and a later pass can try
        /// again.
        /// </summary>
        void UpdateServiceBatch( Guid projectId, Guid batchId )
        {
            var clientManagedBatch = Service.GetManagedBatch( projectId, batchId );
            if ( clientManagedBatch == null )
            {
                return;
            }
            var serverManagedBatch = Server.GetManagedBatch( projectId, clientManagedBatch.Id );
            if ( serverManagedBatch == null )
            {
                return;
            }
            if ( serverManagedBatch.ContentState != ContentState.ServiceComplete )
            {
                return;
            }
            // Only status and name are compared here. A difference in size or image count alone
            // does not trigger an update from this method.
            if ( ( serverManagedBatch.BatchActivityStatus == clientManagedBatch.BatchActivityStatus ) &&
                ( serverManagedBatch.Name == clientManagedBatch.Name ) )
            {
                return;
            }
            Log.TraceInformation( clientManagedBatch.Name + ": updating service batch..." );
            if ( !Service.TryLockBatch( projectId, clientManagedBatch ) )
            {
                Log.TraceInformation( clientManagedBatch.Name + ": unable to lock service batch..." );
                return;
            }

            clientManagedBatch.HistoryLog = serverManagedBatch.HistoryLog;
            clientManagedBatch.Name = serverManagedBatch.Name;
            clientManagedBatch.Size = serverManagedBatch.Size;
            clientManagedBatch.ImageCount = serverManagedBatch.ImageCount;
            Log.TraceInformation( $"{serverManagedBatch.Name}: size {serverManagedBatch.Size} Bytes - {serverManagedBatch.ImageCount} images" );
            Service.UpdateManagedBatch( clientManagedBatch );
            // The unlock is forced, so the lock taken above is released even if ownership checks
            // would otherwise refuse it.
            Service.TryUnlockBatch( projectId, clientManagedBatch, true );
            _updated = true;
            Log.TraceInformation( clientManagedBatch.Name + ": service batch updated." );
        }

        /// <summary>
        /// Creates a server record with the same id and name as the local batch, marked
        /// ServerComplete and carrying the local history, size and image count. UpdateManagedBatch
        /// then records the local activity status under the current user with the "Status" label,
        /// and the new batch is force-unlocked. No content is transferred.
        /// </summary>
        void CreateServerBatch( Guid projectId, Guid batchId )
        {
            var clientManagedBatch = Service.GetManagedBatch( projectId, batchId );
            if ( clientManagedBatch == null )
            {
                return;
            }

            var serverManagedBatch = Server.CreateManagedBatchSync( clientManagedBatch.Name, projectId, batchId );
            serverManagedBatch.ContentState = ContentState.ServerComplete;
            Log.TraceInformation( clientManagedBatch.Name + ": creating server batch..." );
            serverManagedBatch.HistoryLog = clientManagedBatch.HistoryLog;
            serverManagedBatch.Size = clientManagedBatch.Size;
            serverManagedBatch.ImageCount = clientManagedBatch.ImageCount;
            Log.TraceInformation( $"{clientManagedBatch.Name}: size {serverManagedBatch.Size} Bytes - {clientManagedBatch.ImageCount} images" );
            Server.UpdateManagedBatch( serverManagedBatch, clientManagedBatch.CurrentActivityStatus, ProjectManager.CurrentUser.Id, "Status" );
            Server.TryUnlockBatch( projectId, serverManagedBatch, true );
            _updated = true;
            Log.TraceInformation( clientManagedBatch.Name + ": server batch created." );
        }

        /// <summary>
        /// Mirror of UpdateServiceBatch: pushes local history, name, size and image count to the
        /// server. This requires the server state to be ServerComplete and a difference in status,
        /// name or size. Without the server lock it logs and returns, leaving the work for a later
        /// pass.
        /// </summary>
        void UpdateServerBatch( Guid projectId, Guid batchId )
        {
            var clientManagedBatch = Service.GetManagedBatch( projectId, batchId );
            if ( clientManagedBatch == null )
            {
                return;
            }
            var serverManagedBatch = Server.GetManagedBatch( projectId, batchId);
            if ( serverManagedBatch == null )
            {
                return;
            }
            if ( serverManagedBatch.ContentState != ContentState.ServerComplete )
            {
                return;
            }
            if ( ( serverManagedBatch.BatchActivityStatus == clientManagedBatch.BatchActivityStatus ) &&
                ( serverManagedBatch.Name == clientManagedBatch.Name ) && (serverManagedBatch.Size == clientManagedBatch.Size ))
            {
                return;
            }
            Log.TraceInformation( clientManagedBatch.Name + ": updating server batch..." );
            if ( !Server.TryLockBatch( projectId, serverManagedBatch ) )
            {
                Log.TraceInformation( clientManagedBatch.Name + ": unable to lock server batch..." );
                return;
            }

            serverManagedBatch.HistoryLog = clientManagedBatch.HistoryLog;
            serverManagedBatch.Name = clientManagedBatch.Name;
            serverManagedBatch.Size = clientManagedBatch.Size;
            serverManagedBatch.ImageCount = clientManagedBatch.ImageCount;
            Log.TraceInformation( $"{clientManagedBatch.Name}: size {serverManagedBatch.Size} Bytes - {clientManagedBatch.ImageCount} images" );
            Server.UpdateManagedBatch( serverManagedBatch, clientManagedBatch.CurrentActivityStatus, ProjectManager.CurrentUser.Id, "Status" );
            Server.TryUnlockBatch( projectId, serverManagedBatch, true );
            _updated = true;
            Log.TraceInformation( clientManagedBatch.Name + ": server batch updated." );
            return;
        }

        // client side changed activity status to cancel
        // update service side batch state to default 
        void UpdateBatchClientCanceled( Guid projectId, Guid batchId )
        {
            var clientManagedBatch = Service.GetManagedBatch( projectId, batchId );
            if ( clientManagedBatch == null )
            {
                return;
            }
            var serverManagedBatch = Server.GetManagedBatch( projectId, batchId);
            if ( serverManagedBatch == null )
            {
                return;
            }
            Log.TraceInformation( clientManagedBatch.Name + ": updating server and service states, batch canceled by client..." );
            clientManagedBatch.ContentState = ContentState.Default;
            Service.SaveManagedBatchState( clientManagedBatch );
            serverManagedBatch.ContentState = ContentState.ServiceComplete;
            Server.SaveManagedBatchState( serverManagedBatch );
            _updated = true;
            Log.TraceInformation( clientManagedBatch.Name + ": server and service states batch updated." );
        }

        // client side changed activity status to cancel when discarded state
        // update server side batch
        void UpdateServerBatchClientDiscarded( Guid projectId, Guid batchId )
        {
            var clientManagedBatch = Service.GetManagedBatch( projectId, batchId );
            if ( clientManagedBatch == null )
            {
                return;
            }
            var serverManagedBatch = Server.GetManagedBatch(projectId, batchId);
            if ( serverManagedBatch == null )
            {
                return;
            }
            if ( serverManagedBatch.ContentState != ContentState.ServerComplete )
            {
                return;
            }
            if ( ( serverManagedBatch.BatchActivityStatus == clientManagedBatch.BatchActivityStatus ) &&
                ( serverManagedBatch.Name == clientManagedBatch.Name ) && ( serverManagedBatch.Size == clientManagedBatch.Size ) )
            {
                return;
            }
            Log.TraceInformation( clientManagedBatch.Name + ": updating server batch, batch discarded by client..." );
            if ( !Server.TryLockBatch( projectId, serverManagedBatch ) )
            {
                Log.TraceInformation( clientManagedBatch.Name + ": unable to lock server batch..." );
                return;
            }

            serverManagedBatch.HistoryLog = clientManagedBatch.HistoryLog;
            Server.UpdateManagedBatch( serverManagedBatch, clientManagedBatch.CurrentActivityStatus, ProjectManager.CurrentUser.Id, "Status" );
            Server.TryUnlockBatch( projectId, serverManagedBatch, true );
            _updated = true;
            Log.TraceInformation( clientManagedBatch.Name + ": server batch updated." );
            return;
        }

        /// <summary>
        /// Requires the server state to be ServiceComplete and a difference in status, name or
        /// size. Under the local lock, it takes the server's history and resets the local state to
        /// Default.
        /// </summary>
        void UpdateServiceBatchClientDiscarded( Guid projectId, Guid batchId )
        {
            var clientManagedBatch = Service.GetManagedBatch( projectId, batchId );
            if ( clientManagedBatch == null )
            {
                return;
            }
            var serverManagedBatch = Server.GetManagedBatch( projectId, batchId );
            if ( serverManagedBatch == null )
            {
                return;
            }
            if ( serverManagedBatch.ContentState != ContentState.ServiceComplete )
            {
                return;
            }
            if ( ( serverManagedBatch.BatchActivityStatus == clientManagedBatch.BatchActivityStatus ) &&
                ( serverManagedBatch.Name == clientManagedBatch.Name ) && ( serverManagedBatch.Size == clientManagedBatch.Size ) )
            {
                return;
            }
            if ( !Service.TryLockBatch( projectId, clientManagedBatch ) )
            {
                Log.TraceInformation( clientManagedBatch.Name + ": unable to lock service batch..." ); 
                return;
            }
            clientManagedBatch.HistoryLog = serverManagedBatch.HistoryLog;
            clientManagedBatch.ContentState = ContentState.Default;
            Service.UpdateManagedBatch( clientManagedBatch );
            Service.TryUnlockBatch( projectId, clientManagedBatch, true );
            _updated = true;
            _updated = true;
            Log.TraceInformation( clientManagedBatch.Name + ": server batch updated." );
            return;
        }

        /// <summary>
        /// Copies a server batch into the local store under the same id. The server batch is locked
        /// first, and a failed lock returns silently so a later pass retries. The local copy is
        /// created as ServerComplete with the server's history, size, image count and activity
        /// status, labelled "Available". Both locks are then force-released.
        /// </summary>
        void RequestBatch( ManagedProject project, Guid batchId )
        {
            var serverManagedBatch = Server.GetManagedBatch( project.Id, batchId );
            if ( serverManagedBatch == null )
            {
                return;
            }
            // The project reference is attached before the lock and the copy, so the server batch
            // is tied to this project while it is being handled.
            serverManagedBatch.SetProjectRef( project );
            Log.TraceInformation( serverManagedBatch.Name + ": requesting..." );
            if ( !Server.TryLockBatch( project.Id, serverManagedBatch ) )
            {
                return;
            }
            Log.TraceInformation( $"{serverManagedBatch.Name}: requesting - size {serverManagedBatch.Size} Bytes - {serverManagedBatch.ImageCount} images" );
            var clientManagedBatch = Service.CreateManagedBatchSync( serverManagedBatch.Name, project.Id, serverManagedBatch.Id );
            clientManagedBatch.ContentState = ContentState.ServerComplete;
            clientManagedBatch.HistoryLog = serverManagedBatch.HistoryLog;
            clientManagedBatch.Size = serverManagedBatch.Size;
            clientManagedBatch.ImageCount = serverManagedBatch.ImageCount;
            Service.UpdateManagedBatch( clientManagedBatch, serverManagedBatch.CurrentActivityStatus, ProjectManager.CurrentUser.Id, "Available" );
            Service.TryUnlockBatch( project.Id, clientManagedBatch, true );
            Server.TryUnlockBatch( project.Id, serverManagedBatch, true );
            _updated = true;
            Log.TraceInformation( serverManagedBatch.Name + ": requested." );
            return;
        }

        /// <summary>
        /// Uploads a local batch to a server batch in state ServerComplete. Locks are taken local
        /// first, then server, and a failed server lock releases the local one. After a successful
        /// transfer the server becomes ServiceComplete and the local copy is deleted. Any exception
        /// in that phase releases both locks and turns the counter off before rethrowing.
        /// </summary>
        void UploadBatch( Guid projectId, Guid batchId )
        {
            var clientManagedBatch = Service.GetManagedBatch( projectId, batchId );
            if ( clientManagedBatch == null )
            {
                return;
            }
            var serverManagedBatch = Server.GetManagedBatch( projectId, batchId );
            if ( serverManagedBatch == null )
            {
                return;
            }
            if ( serverManagedBatch.ContentState != ContentState.ServerComplete )
            {
                return;
            }
            if ( !Service.TryLockBatch( projectId, clientManagedBatch ) )
            {
                return;
            }
            if ( !Server.TryLockBatch( projectId, serverManagedBatch ) )
            {
                Service.TryUnlockBatch( projectId, clientManagedBatch, true );
                return;
            }
            
            // The counter is bound to SystemVariables.ActivitySemaphore before each SetOn. Each
            // exit path below that follows this point calls SetOff.
            _backgroundActivityCounter.Init( SystemVariables.ActivitySemaphore );
            _backgroundActivityCounter.SetOn();
            Log.TraceInformation( clientManagedBatch.Name + ": uploading..." );
            if ( !UploadSync( projectId, clientManagedBatch ) )
            {
                Log.TraceInformation( clientManagedBatch.Name + ": unable to upload batch." );
                // A failed upload removes whatever reached the server; Delete swallows its own
                // errors. The local batch is then marked ServiceFailed, which RecoverBatches can
                // later reset.
                Delete( Server, clientManagedBatch.Id );
                clientManagedBatch.ContentState = ContentState.ServiceFailed;
                Service.SaveManagedBatchState( clientManagedBatch );
                Service.TryUnlockBatch( projectId, clientManagedBatch, true );
                _backgroundActivityCounter.SetOff();
                return;
            }
            try
            {
            // Full metadata is pushed only when status, name, size or image count differ.
            // Otherwise just the new ServiceComplete state is saved, which avoids a status update
            // entry.
            if ( ( serverManagedBatch.BatchActivityStatus != clientManagedBatch.BatchActivityStatus )
                || ( serverManagedBatch.Name != clientManagedBatch.Name ) || ( serverManagedBatch.Size != clientManagedBatch.Size )
                || (serverManagedBatch.ImageCount != clientManagedBatch.ImageCount) )
            {
                serverManagedBatch.ContentState = ContentState.ServiceComplete;
                serverManagedBatch.HistoryLog = clientManagedBatch.HistoryLog;
                serverManagedBatch.Name = clientManagedBatch.Name;
                serverManagedBatch.Size = clientManagedBatch.Size;
                serverManagedBatch.ImageCount = clientManagedBatch.ImageCount;
                Log.TraceInformation( $"{clientManagedBatch.Name}: size {serverManagedBatch.Size} Bytes - {clientManagedBatch.ImageCount} images" );
                Server.UpdateManagedBatch( serverManagedBatch, clientManagedBatch.CurrentActivityStatus, ProjectManager.CurrentUser.Id, "Status" );
            }
            else
            {
                serverManagedBatch.ContentState = ContentState.ServiceComplete;
                Server.SaveManagedBatchState( serverManagedBatch );
            }
            // The local content is removed only after the server has the upload. If that deletion
            // fails, the local batch is marked ServiceFailed and unlocked so the next cycle can
            // deal with it.
            if ( !Delete( Service, clientManagedBatch.Id ) )
            {
                Log.TraceInformation( clientManagedBatch.Name + ": unable to delete service batch." );
                clientManagedBatch.ContentState = ContentState.ServiceFailed;
                Service.SaveManagedBatchState( clientManagedBatch );
                Service.TryUnlockBatch( projectId, clientManagedBatch, true );
            }
            }
            catch
            {
                Service.TryUnlockBatch( projectId, clientManagedBatch, true );
                Server.TryUnlockBatch( projectId, serverManagedBatch, true );
                _backgroundActivityCounter.SetOff();
                throw;
            }
            Server.TryUnlockBatch( projectId, serverManagedBatch, true );
            _updated = true;
            Log.TraceInformation( clientManagedBatch.Name + ": uploaded." );
            _backgroundActivityCounter.SetOff();
            return;

        }

        /// <summary>
        /// Downloads server content into an existing local batch. The counter goes on first and is
        /// turned off on every early exit. The local lock is taken, then a server lock on the same
        /// batch id; failing the second marks the local batch ServiceFailed. Inside the try, the
        /// finally block releases both locks and the counter even on early returns.
        /// </summary>
        void DownloadBatch( Guid projectId, Guid batchId )
        {
            _backgroundActivityCounter.Init(SystemVariables.ActivitySemaphore);
            _backgroundActivityCounter.SetOn();
            var clientManagedBatch = Service.GetManagedBatch(projectId, batchId);
            if (clientManagedBatch == null)
            {
                _backgroundActivityCounter.SetOff();
                return;
            }
            Log.TraceInformation(clientManagedBatch.Name + ": downloading...");
            if (!Service.TryLockBatch(projectId, clientManagedBatch))
            {
                _backgroundActivityCounter.SetOff();
                return;
            }
            if (!Server.TryLockBatch(projectId, clientManagedBatch))
            {
                Log.TraceInformation(clientManagedBatch.Name + ": unable to unlock server batch...");
                clientManagedBatch.ContentState = ContentState.ServiceFailed;
                Service.SaveManagedBatchState(clientManagedBatch);
                Service.TryUnlockBatch(projectId, clientManagedBatch, true);
                _backgroundActivityCounter.SetOff();
                return;
            }
            Log.TraceInformation(clientManagedBatch.Name + ": downloading - batch succefuly locked...");

            try
            {
                var serverManagedBatch = Service.GetManagedBatch(projectId, clientManagedBatch.Id);
                if (serverManagedBatch == null)
                {
                    return;
                }
                // The server's current content state decides whether this download is still
                // needed. Anything other than ServiceComplete means the transfer already happened
                // elsewhere, and the local batch is set back to ServerComplete.
                clientManagedBatch.ContentState = Server.LoadManagedBatchState(clientManagedBatch);
                if (clientManagedBatch.ContentState != ContentState.ServiceComplete)
                {
                    Log.TraceInformation(clientManagedBatch.Name + ": already downloaded by someone else.");
                    // download has been done by someone else
                    // set back batch to it default content state
                    clientManagedBatch.ContentState = ContentState.ServerComplete;
                    Service.SaveManagedBatchState(clientManagedBatch);
                    return;
                }
                if (!DownloadSync(projectId, clientManagedBatch))
                {
                    Log.TraceInformation(clientManagedBatch.Name + ": unable to download server batch...");
                    clientManagedBatch.ContentState = ContentState.ServiceFailed;
                    Service.SaveManagedBatchState(clientManagedBatch);
                    return;
                }
                // DeleteBatch marks a batch ServiceDeleted when it cannot lock it. Re-reading the
                // local state here keeps a deletion requested during the download from being
                // overwritten by ServiceComplete.
                if (Service.LoadManagedBatchState(clientManagedBatch) != ContentState.ServiceDeleted)
                {
                    clientManagedBatch.ContentState = ContentState.ServiceComplete;
                    Service.SaveManagedBatchState(clientManagedBatch);
                    serverManagedBatch = Server.GetManagedBatch(projectId, clientManagedBatch.Id);
                    if (serverManagedBatch == null)
                    {
                        return;
                    }
                    // After a finished download the server side returns to ServerComplete and the
                    // local side becomes ServiceComplete.
                    serverManagedBatch.ContentState = ContentState.ServerComplete;
                    Server.SaveManagedBatchState(serverManagedBatch);
                    _updated = true;
                    Log.TraceInformation(clientManagedBatch.Name + ": downloaded.");
                }
            }
            finally
            {
                Server.TryUnlockBatch( projectId, clientManagedBatch, true );
                Service.TryUnlockBatch( projectId, clientManagedBatch, true );
                _backgroundActivityCounter.SetOff();
            }
            return;
        }

        /// <summary>
        /// Deletes a batch on both sides. If the local batch is locked elsewhere, it is only marked
        /// ServiceDeleted, once, so the holder (for example DownloadBatch) can honour it. Otherwise
        /// the server lock is taken, then the local copy is deleted, then the server copy. A failed
        /// local delete releases both locks, and a failed server delete releases only the server
        /// lock.
        /// </summary>
        void DeleteBatch( Guid projectId, Guid batchId )
        {
            var clientManagedBatch = Service.GetManagedBatch( projectId, batchId );
            if ( clientManagedBatch == null )
            {
                return;
            }
            if ( !Service.TryLockBatch( projectId, clientManagedBatch ) )
            {
                if ( clientManagedBatch.ContentState == ContentState.ServiceDeleted )
                {
                    return;
                }
                Log.TraceInformation( clientManagedBatch.Name + ": asking for deletion..." );
                clientManagedBatch.ContentState = ContentState.ServiceDeleted;
                Service.SaveManagedBatchState( clientManagedBatch );
                _updated = true;
                return;
            }
            Log.TraceInformation( clientManagedBatch.Name + ": deleting..." );

            if ( !Server.TryLockBatch( projectId, clientManagedBatch ) )
            {
                Log.TraceInformation( clientManagedBatch.Name + ": unable to unlock server batch..." );
                Service.TryUnlockBatch( projectId, clientManagedBatch, true );
                return;
            }
            if ( !Delete( Service, clientManagedBatch.Id ) )
            {
                Log.TraceInformation( clientManagedBatch.Name + ": unable to delete service batch..." );
                Service.TryUnlockBatch( projectId, clientManagedBatch, true );
                Server.TryUnlockBatch( projectId, clientManagedBatch, true );
                return;
            }
            if ( !Delete( Server, clientManagedBatch.Id ) )
            {
                Log.TraceInformation( clientManagedBatch.Name + ": unable to delete server batch..." );
                Server.TryUnlockBatch( projectId, clientManagedBatch, true );
            }
            _updated = true;
            Log.TraceInformation( clientManagedBatch.Name + ": deleted." );
            return;
        }

        /// <summary>
        /// Deletes only the local copy, under the local lock. If the lock cannot be taken, nothing
        /// happens on this pass.
        /// </summary>
        void DeleteServiceBatch( Guid projectId, Guid batchId )
        {
            var clientManagedBatch = Service.GetManagedBatch(projectId, batchId);
            if (clientManagedBatch == null)
            {
                return;
            }
            if (!Service.TryLockBatch(projectId, clientManagedBatch))
            {
                return;
            }
            Log.TraceInformation(clientManagedBatch.Name + ": deleting service batch...");

            if (!Delete(Service, clientManagedBatch.Id))
            {
                Log.TraceInformation(clientManagedBatch.Name + ": unable to delete service batch.");
                Service.TryUnlockBatch( projectId, clientManagedBatch, true );
                return;
            }
            _updated = true;
            Log.TraceInformation(clientManagedBatch.Name + ": deleted service batch.");
            return;
        }

        /// <summary>
        /// Sets and saves a local content state without locking. UpdateBatches uses it to mark
        /// batches ServiceDeleted or ServiceFailed.
        /// </summary>
        void SetStateServiceBatch(Guid projectId, Guid batchId, ContentState state)
        {
            var clientManagedBatch = Service.GetManagedBatch( projectId, batchId );
            if ( clientManagedBatch == null)
            {
                return;
            }
            Log.TraceInformation( clientManagedBatch.Name + ": set service batch to "+state+"...");
            clientManagedBatch.ContentState = state;
            Service.SaveManagedBatchState( clientManagedBatch );
            _updated = true;
            Log.TraceInformation( clientManagedBatch.Name + ": service batch set to " + state + "." );
            return;
        }

        /// <summary>
        /// Downloads one batch and reports success as a bool. Exceptions are logged by message only
        /// and returned as false. Elapsed time is truncated to whole seconds and divided as longs.
        /// Example: 3,000,000 bytes over 2.7 s gives time 2 and speed 3,000,000 / 2048 = 1464. Any
        /// transfer under one second logs speed -1.
        /// </summary>
        bool DownloadSync( Guid projectId, ManagedBatch batch )
        {
            bool failed = false;
            try
            {
                var beginTime = DateTime.Now;
                long trans = Server.DownloadBatchSync(projectId, batch.Id );
                long time = (long)( DateTime.Now - beginTime ).TotalSeconds;
                double speed = -1;
                if ( time > 0 )
                {
                    speed = trans / ( 1024 * time );
                }
                Log.TraceInformation( $"{batch.Name} ({batch.ImageCount} images): download - speed {speed:0.00} kB/s - trans {trans/1024} kB - time {time:0.00} s - batch {batch.Size/1024} kB - delta {trans-batch.Size} B" );
            }
            catch ( Exception e )
            {
                failed = true;
                Log.TraceInformation(batch.Name + ": download - " + e.Message);
            }
            return !failed;
        }

        /// <summary>
        /// Works with either store through IManagedProjectService. The deletion task runs
        /// synchronously, and any exception becomes a false result with its message captured, so
        /// callers only branch on the bool.
        /// </summary>
        bool Delete( IManagedProjectService service, Guid batchId )
        {
            bool failed = false;
            string error = string.Empty;
            try
            {
                service.DeleteManagedBatch(batchId).RunSynchronously();
            }
            catch ( Exception e )
            {
                failed = true;
                error = e.Message;
            }
            return !failed;
        }

        /// <summary>
        /// Decides whether a local batch with an empty server side should be uploaded rather than
        /// only having its metadata pushed. A rejected batch this client is not authorized for is
        /// always uploaded, which hands it back. Otherwise the status must be Valid, the activity
        /// must not be exportation, it must not be validation on an invoiced project, and Count
        /// must be nonzero. Example: a Valid capture batch with Count 3 uploads; with Count 0 it
        /// does not.
        /// </summary>
        bool CanUploadBatch( ManagedProject project, SyncBatchSnapshot synSnapshot )
        {
            if (synSnapshot.Status == ActivityStatus.Rejected && !synSnapshot.Activity.IsAuthorized && !synSnapshot.Activity.IsAuthorizedFor(Client))
            {
                return true;
            }
            if ( synSnapshot.Status != ActivityStatus.Valid )
            {
                return false;
            }
            if ( synSnapshot.Activity.IsValidation && project.Invoice )
            {
                return false;
            }
            if ( synSnapshot.Activity.IsExportation )
            {
                return false;
            }
            if ( synSnapshot.Count == 0 )
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Decides whether a server batch should be pulled locally. Valid batches never are.
        /// Canceled batches qualify only when their activity is authorized for User.ServerUser. Any
        /// other status qualifies when the activity is authorized in general or for Client.
        /// </summary>
        bool CanRequestBatch(SyncBatchSnapshot syncSnapshot)
        {
            if (syncSnapshot.Status == ActivityStatus.Valid)
            {
                return false;
            }
            if ( syncSnapshot.Status == ActivityStatus.Canceled )
            {
                return syncSnapshot.Activity.IsAuthorizedFor( User.ServerUser );
            }
            return syncSnapshot.Activity.IsAuthorized|| syncSnapshot.Activity.IsAuthorizedFor(Client);

        }
        /// <summary>
        /// Pairs local and server snapshots and handles at most one snapshot per category in each
        /// pass, in the fixed order below. Passes repeat while batches.Count differs from the count
        /// taken before the first pass, up to 10 passes. Because count is never refreshed, a list
        /// that changed once keeps looping until the limit. Example: 5 snapshots becoming 4 run all
        /// 10 passes, while an unchanged list stops after one.
        /// </summary>
        void UpdateBatches( ManagedProject project, CancellationToken cancellationToken )
        {
            var batches = new SyncBatchSnapshotList( project, Service.GetBatchSnapshots( project.Id ), Server.GetBatchSnapshots( project.Id ) );
            int count = batches.Count;
            if ( count == 0 )
            {
                return;
            }
            // Upper bound on passes, so a list that keeps changing cannot loop forever.
            int iter = 10;
            do
            {
            // server has completed
                // service is requesting

                SyncBatchSnapshot synSnapshot = batches.GetOne( t => t.ServerComplete && CanRequestBatch( t ) );
                if ( synSnapshot != null )
                {
                    RequestBatch( project, synSnapshot.Id );
                }
                // service has completed and is no more requested
                //      -- create a new batch on server with no content to keep track of activities
                synSnapshot = batches.GetOne( t => t.ServiceComplete && (!t.Activity.IsExportation || (t.Status!=ActivityStatus.Valid) ) );
                if ( synSnapshot != null )
                {
                    CreateServerBatch( project.Id, synSnapshot.Id );
                }
                // service is not complete
                //      -- because service may be disconnected
                synSnapshot = batches.GetOne( t => t.ServiceNotComplete  );
                if ( synSnapshot != null )
                {
                    DeleteServiceBatch( project.Id, synSnapshot.Id );
                }
                // client has canceled the batch
                //      -- reset server and service states
                synSnapshot = batches.GetOne( t => t.ServerAnyServiceCanceled  );
                if ( synSnapshot != null )
                {
                    UpdateBatchClientCanceled( project.Id, synSnapshot.Id );
                }
                // server has just deleted the batch (with no content)
                synSnapshot = batches.GetOne( t => t.ServerDeletedServiceComplete  );
                if ( synSnapshot != null )
                {
                    DeleteBatch( project.Id, synSnapshot.Id );
                }
                synSnapshot = batches.GetOne( t => t.ServerDeletedServiceNotComplete  );
                if ( synSnapshot != null )
                {
                    DeleteServiceBatch( project.Id, synSnapshot.Id );
                }

                // server says that service has requested the batch
                synSnapshot = batches.GetOne( t => t.ServerCompleteServiceRequested );
                if ( synSnapshot != null )
                {
                    DownloadBatch( project.Id, synSnapshot.Id );
                }
                // service has requested and discarded the batch
                //      -- update server side
                synSnapshot = batches.GetOne( t => t.ServerEmptyServiceCompleteDiscarded );
                if ( synSnapshot != null )
                {
                    UpdateServerBatchClientDiscarded( project.Id, synSnapshot.Id );
                }
                // service has requested and discarded the batch
                //      -- update service side
                synSnapshot = batches.GetOne( t => t.ServerCompleteServiceCompleteDiscarded );
                if ( synSnapshot != null )
                {
                    UpdateServiceBatchClientDiscarded( project.Id, synSnapshot.Id );
                }
                // server and service have just completed the request
                synSnapshot = batches.GetOne( t => t.ServerCompleteServiceComplete );
                // A batch complete on both sides is marked locally as ServiceDeleted rather than
                // deleted at once.
                if ( synSnapshot != null )
                {
                    SetStateServiceBatch( project.Id, synSnapshot.Id,ContentState.ServiceDeleted);
                }

                // service send a new batch
                synSnapshot = batches.GetOne( t => t.ServerCompleteServiceEmpty && CanRequestBatch( t ) );
                if ( synSnapshot != null )
                {
                    UpdateServiceBatch( project.Id, synSnapshot.Id );
                }
                synSnapshot = batches.GetOne( t => t.ServerCompleteServiceEmpty && !CanRequestBatch( t ) );
                if ( synSnapshot != null )
                {
                    DeleteServiceBatch( project.Id, synSnapshot.Id );
                }
                synSnapshot = batches.GetOne( t => t.ServerCompleteServiceDeleted );
                if ( synSnapshot != null )
                {
                    DeleteServiceBatch( project.Id, synSnapshot.Id );
                }

                // server has requested for deletion
                synSnapshot = batches.GetOne( t => t.ServerEmptyServiceRequested );
                if ( synSnapshot != null )
                {
                    // The local batch is marked ServiceFailed, one of the states that
                    // RecoverBatches may reset on a later first visit.
                    SetStateServiceBatch( project.Id, synSnapshot.Id, ContentState.ServiceFailed );
                }

                // server and service have both requested for deletion
                //      -- delete the batch
                synSnapshot = batches.GetOne( t => t.ServerEmptyServiceEmpty  );
                if ( synSnapshot != null )
                {
                    DeleteServiceBatch( project.Id, synSnapshot.Id );
                }

                // service has completed the batch
                //      -- client is not requested -> update server
                synSnapshot = batches.GetOne( t => t.ServerEmptyServiceComplete && !CanUploadBatch( project, t ) );
                if ( synSnapshot != null )
                {
                    UpdateServerBatch( project.Id, synSnapshot.Id );
                }

                // service has completed the batch
                //      -- client is requested -> upload it
                synSnapshot = batches.GetOne( t => t.ServerEmptyServiceComplete && CanUploadBatch( project, t ) );
                if ( synSnapshot != null )
                {
                    UploadBatch( project.Id, synSnapshot.Id );
                }
                synSnapshot = batches.GetOne( t => t.ServerEmptyServiceDeleted );
                if ( synSnapshot != null )
                {
                    DeleteBatch( project.Id, synSnapshot.Id );
                }
                
                iter -= 1;
            } while ( (iter >=1) && (batches.Count!=count)  );

        }
        #endregion
        #region private property

        /// <summary>
        /// Interprocess counter held on while UploadBatch or DownloadBatch transfers content, bound
        /// to SystemVariables.ActivitySemaphore before each use.
        /// </summary>
        IInterprocessCounter _backgroundActivityCounter = new InterprocessCounter();
        /// <summary>
        /// Set true by each batch action that changed state on either side.
        /// </summary>
        bool _updated;
        /// <summary>
        /// Matches project transfer objects for the Except and Intersect calls in UpdateProjects.
        /// </summary>
        readonly ProjectTOIdComparer _projectIdTOComparer = new ProjectTOIdComparer();
        /// <summary>
        /// Ids of projects already recovered by this instance. It decides between RecoverBatches
        /// and UpdateBatches in Run.
        /// </summary>
        HashSet<Guid> _firstTimeSet = new HashSet<Guid>();


        /// <summary>
        /// Resolved through Service on every access, so it reflects the local service's current
        /// configuration and needs Service to be non-null.
        /// </summary>
        ProjectManager ProjectManager => Service.ProjectManagerService.CurrentConfiguration;
        ProjectManagerRemoteService Server { get; set; }
        ManagedProjectLocalService Service { get; set; }

        /// <summary>
        /// User whose rights CanRequestBatch, CanUploadBatch and Run test. It is set only by Init.
        /// </summary>
        User Client { get; set; }
        #endregion
    }
}
