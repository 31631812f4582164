using System;
using System.Collections.Generic;
using TorroVan.LowLevel;
using TorroVan.Messages;

namespace TorroVan.Services.API {
    /// <summary>
    /// Client-side Generated Wrapper for service FileSystem
    /// </summary>
    public class FileSystem {
    
        
        /// <summary>
        /// Private constructor to prevent instance creation
        /// </summary>
        private FileSystem() {
        }
        
        /// <summary>
        /// inout MFileSystemEntry[] getRootsOfServerFileSystem()
        /// </summary>
        public static IList<MFileSystemEntry> GetRootsOfServerFileSystem(TorroVan.LowLevel.Connection connection)  {
            // The empty name, type and message arrays are still passed because CallList expects
            // all three in parallel, even with no parameters.
            IList<MFileSystemEntry> __ret = new List<MFileSystemEntry>();
            connection.CallList(/* isStateful: */ false, /* service: */ "FileSystem", /* method: */ "getRootsOfServerFileSystem", new string[]{}, new Type[]{}, new IMessage[]{}, /* returnCollector: */ __ret);
            return __ret;
        }
        
        
        /// <summary>
        /// inout MFileSystemEntry[] getRootsOfVirtualFileSystem()
        /// </summary>
        public static IList<MFileSystemEntry> GetRootsOfVirtualFileSystem(TorroVan.LowLevel.Connection connection)  {
            IList<MFileSystemEntry> __ret = new List<MFileSystemEntry>();
            // Same call shape as the server roots, against the virtual file system instead.
            connection.CallList(/* isStateful: */ false, /* service: */ "FileSystem", /* method: */ "getRootsOfVirtualFileSystem", new string[]{}, new Type[]{}, new IMessage[]{}, /* returnCollector: */ __ret);
            return __ret;
        }
        
        
        /// <summary>
        /// MFileSystemEntry[] getParentInServerFileSystem(in string path)
        /// </summary>
        public static IList<MFileSystemEntry> GetParentInServerFileSystem(MPath path, TorroVan.LowLevel.Connection connection)  {
            IList<MFileSystemEntry> __ret = new List<MFileSystemEntry>();
            // The server signature lists this as an array of entries, so the result is a list
            // rather than a single parent entry.
            connection.CallList(/* isStateful: */ false, /* service: */ "FileSystem", /* method: */ "getParentInServerFileSystem", new string[]{"path"}, new Type[]{typeof(MPath)}, new IMessage[]{path}, /* returnCollector: */ __ret);
            return __ret;
        }
        
        
        /// <summary>
        /// MFileSystemEntry[] getChildrenInServerFileSystem(in string path)
        /// </summary>
        public static IList<MFileSystemEntry> GetChildrenInServerFileSystem(MPath path, TorroVan.LowLevel.Connection connection)  {
            IList<MFileSystemEntry> __ret = new List<MFileSystemEntry>();
            // Children are listed for the path given; an empty list is what remains when the
            // server returns no entries.
            connection.CallList(/* isStateful: */ false, /* service: */ "FileSystem", /* method: */ "getChildrenInServerFileSystem", new string[]{"path"}, new Type[]{typeof(MPath)}, new IMessage[]{path}, /* returnCollector: */ __ret);
            return __ret;
        }
        
        
        /// <summary>
        /// MFileSystemEntry[] getParentInVirtualFileSystem(in string path)
        /// </summary>
        public static IList<MFileSystemEntry> GetParentInVirtualFileSystem(MPath path, TorroVan.LowLevel.Connection connection)  {
            IList<MFileSystemEntry> __ret = new List<MFileSystemEntry>();
            // Same call shape as the server-side parent lookup, but against the virtual file
            // system.
            connection.CallList(/* isStateful: */ false, /* service: */ "FileSystem", /* method: */ "getParentInVirtualFileSystem", new string[]{"path"}, new Type[]{typeof(MPath)}, new IMessage[]{path}, /* returnCollector: */ __ret);
            return __ret;
        }
        
        
        /// <summary>
        /// MFileSystemEntry[] getChildrenInVirtualFileSystem(in string path)
        /// </summary>
        public static IList<MFileSystemEntry> GetChildrenInVirtualFileSystem(MPath path, TorroVan.LowLevel.Connection connection)  {
            IList<MFileSystemEntry> __ret = new List<MFileSystemEntry>();
            // Same call shape as the server-side child listing, for the virtual file system.
            connection.CallList(/* isStateful: */ false, /* service: */ "FileSystem", /* method: */ "getChildrenInVirtualFileSystem", new string[]{"path"}, new Type[]{typeof(MPath)}, new IMessage[]{path}, /* returnCollector: */ __ret);
            return __ret;
        }
        
        
        /// <summary>
        /// inout string getParentVFSPath(in string path)
        /// </summary>
        public static MPath GetParentVFSPath(MPath path, TorroVan.LowLevel.Connection connection)  {
            MPath __ret = new MPath();
            // Returns only a path, not an entry, and uses the stateless call unlike the per-object
            // entry lookups below.
            connection.CallSingle(/* isStateful: */ false, /* service: */ "FileSystem", /* method: */ "getParentVFSPath", new string[]{"path"}, new Type[]{typeof(MPath)}, new IMessage[]{path}, /* returnCollector: */ __ret);
            return __ret;
        }
        
        
        /// <summary>
        /// MFileSystemEntry getEntryInVirtualFileSystem([fromcontext] in string objid)
        /// </summary>
        public static MFileSystemEntry GetEntryInVirtualFileSystem(MPath tmpthisinstance, TorroVan.LowLevel.Connection connection)  {
            MFileSystemEntry __ret = new MFileSystemEntry();
            // The path is sent under the wire name "objid" because the server takes the target
            // from the call context; these per-object calls all pass true for isStateful.
            connection.CallSingle(/* isStateful: */ true, /* service: */ "FileSystem", /* method: */ "getEntryInVirtualFileSystem", new string[]{"objid"}, new Type[]{typeof(MPath)}, new IMessage[]{tmpthisinstance}, /* returnCollector: */ __ret);
            return __ret;
        }
        
        
        /// <summary>
        /// MFileSystemEntry getEntryInServerFileSystem([fromcontext] in string objid)
        /// </summary>
        public static MFileSystemEntry GetEntryInServerFileSystem(MPath tmpthisinstance, TorroVan.LowLevel.Connection connection)  {
            MFileSystemEntry __ret = new MFileSystemEntry();
            // Mirrors the virtual lookup but against the server file system; the path is again
            // sent as "objid".
            connection.CallSingle(/* isStateful: */ true, /* service: */ "FileSystem", /* method: */ "getEntryInServerFileSystem", new string[]{"objid"}, new Type[]{typeof(MPath)}, new IMessage[]{tmpthisinstance}, /* returnCollector: */ __ret);
            return __ret;
        }
        
        
        /// <summary>
        /// deleteFromVirtualFileSystem([fromcontext] in string objid)
        /// </summary>
        public static void DeleteFromVirtualFileSystem(MPath tmpthisinstance, TorroVan.LowLevel.Connection connection)  {
            // Deletes the virtual entry named by the path; the call returns nothing.
            connection.CallNone(/* isStateful: */ true, /* service: */ "FileSystem", /* method: */ "deleteFromVirtualFileSystem", new string[]{"objid"}, new Type[]{typeof(MPath)}, new IMessage[]{tmpthisinstance});
            return;
        }
        
        
        /// <summary>
        /// deleteFromServerFileSystem([fromcontext] in string objid)
        /// </summary>
        public static void DeleteFromServerFileSystem(MPath tmpthisinstance, TorroVan.LowLevel.Connection connection)  {
            // Same as the virtual delete but on the server file system.
            connection.CallNone(/* isStateful: */ true, /* service: */ "FileSystem", /* method: */ "deleteFromServerFileSystem", new string[]{"objid"}, new Type[]{typeof(MPath)}, new IMessage[]{tmpthisinstance});
            return;
        }
        
        
        /// <summary>
        /// inout MFileSystemEntry createFolderInVirtualFileSystem([fromcontext] in string objid, in string foldername)
        /// </summary>
        public static MFileSystemEntry CreateFolderInVirtualFileSystem(MPath tmpthisinstance, MString foldername, TorroVan.LowLevel.Connection connection)  {
            MFileSystemEntry __ret = new MFileSystemEntry();
            // The parent path goes first as "objid" and the new folder name second; swapping them
            // sends the name as the target.
            connection.CallSingle(/* isStateful: */ true, /* service: */ "FileSystem", /* method: */ "createFolderInVirtualFileSystem", new string[]{"objid", "foldername"}, new Type[]{typeof(MPath), typeof(MString)}, new IMessage[]{tmpthisinstance, foldername}, /* returnCollector: */ __ret);
            return __ret;
        }
        
        
        /// <summary>
        /// inout MFileSystemEntry createFolderInServerFileSystem([fromcontext] in string objid, in string foldername)
        /// </summary>
        public static MFileSystemEntry CreateFolderInServerFileSystem(MPath tmpthisinstance, MString foldername, TorroVan.LowLevel.Connection connection)  {
            MFileSystemEntry __ret = new MFileSystemEntry();
            // Same argument order as the virtual variant: parent path as "objid", then the folder
            // name.
            connection.CallSingle(/* isStateful: */ true, /* service: */ "FileSystem", /* method: */ "createFolderInServerFileSystem", new string[]{"objid", "foldername"}, new Type[]{typeof(MPath), typeof(MString)}, new IMessage[]{tmpthisinstance, foldername}, /* returnCollector: */ __ret);
            return __ret;
        }
        
    }


}
