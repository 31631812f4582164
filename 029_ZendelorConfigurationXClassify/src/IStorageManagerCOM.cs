/*
 * Declares the COM-visible storage manager contract: setting the repository root, opening and
 * closing a provider session, checking, purging and transferring projects, opening a project
 * instance, and managing a project's file groups. Several parameters are typed object rather than
 * strings or arrays, so COM callers can pass variants.
 */
using System;
using System.Runtime.InteropServices;

namespace Zendelor.Configuration.XClassify
{
    [Guid("26ee7b22-cd80-4ad7-8129-1f8c54cc11df")]
    public interface IStorageManagerCOM
    {
        #region [ Persistence API ]
        void SetRepositoryRoot(string repositoryRoot);
        string RepositoryRoot { get; }
        void OpenStorage(string providerName, object providerArgs);
        void CloseStorage();
        bool ProjectExists(string objectPath);
        void PurgeProject(string objectPath);
        void TransferProject(string objectPath, string targetProvider, string targetRepository, string targetProjectPath, object providerArgs);
        /// <summary>
        /// Transfers to a manager the caller has already opened, instead of opening a target from a
        /// provider name, repository and arguments.
        /// </summary>
        void TransferProject2 (string objectPath, IStorageManagerCOM targetManager, string targetProjectPath);
        ConfigRootWrapper OpenProjectInstance(string objectPath, string configType);
        void UploadFileGroup(string objectPath, object fileNames, object fileLocations);
        void PurgeFileGroup(string objectPath);
        object GetFileGroupList(string objectPath);
        void GetFileGroup(string objectPath, object fileNames, object fileLocations);
        void Dispose2();
        #endregion        
    }
}
