/*
 * Passes every IFileSystemService call, for both the server file system and the virtual one,
 * straight to the wrapped service and returns its result unchanged. No cache is kept, so listings
 * of roots, parents and children are fetched anew on each call.
 */
using TorroVan.Messages;
using TorroVan.Services;
using System.Collections.Generic;

namespace TorroVan.Services.Cache
{
    public class PresentationFileSystemService : IFileSystemService
    {
        /// <summary>
        /// The only state; the constructor sets it and every member uses it.
        /// </summary>
        private IFileSystemService fileSystemService;
        
        public PresentationFileSystemService(IFileSystemService fileSystemService)
        {
            this.fileSystemService = fileSystemService;
        }

        public IList<MFileSystemEntry> GetRootsOfServerFileSystem()
        {
            return this.fileSystemService.GetRootsOfServerFileSystem();
        }

        public IList<MFileSystemEntry> GetRootsOfVirtualFileSystem()
        {
            return this.fileSystemService.GetRootsOfVirtualFileSystem();
        }

        public IList<MFileSystemEntry> GetParentInServerFileSystem(MPath tmpparampath)
        {
            return this.fileSystemService.GetParentInServerFileSystem(tmpparampath);
        }

        public IList<MFileSystemEntry> GetChildrenInServerFileSystem(MPath tmpparampath)
        {
            return this.fileSystemService.GetChildrenInServerFileSystem(tmpparampath);
        }

        public IList<MFileSystemEntry> GetParentInVirtualFileSystem(MPath tmpparampath)
        {
            return this.fileSystemService.GetParentInVirtualFileSystem(tmpparampath);
        }

        public IList<MFileSystemEntry> GetChildrenInVirtualFileSystem(MPath tmpparampath)
        {
            return this.fileSystemService.GetChildrenInVirtualFileSystem(tmpparampath);
        }

        public MPath GetParentVFSPath(MPath tmpparampath)
        {
            return this.fileSystemService.GetParentVFSPath(tmpparampath);
        }

        /// <summary>
        /// Returns the entry produced by the wrapped service. Since no listing is held here,
        /// nothing needs clearing before a later GetChildrenInVirtualFileSystem call asks the
        /// service again.
        /// </summary>
        public MFileSystemEntry CreateFolderInVirtualFileSystem(MPath tmpthisinstance, MString tmpparamfoldername)
        {
            return this.fileSystemService.CreateFolderInVirtualFileSystem(tmpthisinstance, tmpparamfoldername);
        }

        public MFileSystemEntry CreateFolderInServerFileSystem(MPath tmpthisinstance, MString tmpparamfoldername)
        {
            return this.fileSystemService.CreateFolderInServerFileSystem(tmpthisinstance, tmpparamfoldername);
        }

        public MFileSystemEntry GetEntryInVirtualFileSystem(MPath tmpthisinstance)
        {
            return this.fileSystemService.GetEntryInVirtualFileSystem(tmpthisinstance);
        }

        public MFileSystemEntry GetEntryInServerFileSystem(MPath tmpthisinstance)
        {
            return this.fileSystemService.GetEntryInServerFileSystem(tmpthisinstance);
        }

        public void DeleteFromVirtualFileSystem(MPath tmpthisinstance)
        {
            this.fileSystemService.DeleteFromVirtualFileSystem(tmpthisinstance);
        }

        /// <summary>
        /// Returns nothing, and any exception from the wrapped service reaches the caller
        /// untouched.
        /// </summary>
        public void DeleteFromServerFileSystem(MPath tmpthisinstance)
        {
            this.fileSystemService.DeleteFromServerFileSystem(tmpthisinstance);
        }
    }
}
