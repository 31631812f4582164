using System;
using System.Collections.Generic;
using TorroVan.Messages;


namespace TorroVan.Tools
{
    /// <summary>
    /// This tools provides versioning tree navigation utilities.
    /// Basically it is a class that provides static tool methods for the TorroVan APi users.
    /// </summary>
    public static class VersionTools
    {

        /// <summary>
        /// Tests either or not the object supports versionning or a translation.
        /// Default object version is unversioned, type version is none.
        /// </summary>
        /// <param name="typeInfo">Object type info structure to check.</param>
        /// <returns>True if the type object supports versioning or a translation.</returns>
        public static bool HasVersionOfAnyKind(MDCObjectTypeInfo typeInfo)
        {

            // A type with no version options is treated as unversioned, so null here means false
            // rather than an exception.
            MDCObjectTypeVersionOptions vo = typeInfo.VersionOptions;
            if (vo == null) return false;

            // Either numbering evolution or multiple languages is enough; the two checks are
            // independent.
            bool versionning = (vo.NumberEvolution != MDCObjectTypeVersionOptions.NUMBEREVOLUTION_NONE);
            if (versionning) return true;

            bool translating = (vo.LanguageMode == MDCObjectTypeVersionOptions.LANGUAGEMODE_MULTIPLE);
            if (translating) return true;

            return false;

        }

        /// <summary>
        /// Tests either or not there is a version of transltion in a path.
        /// </summary>
        /// <param name="versionInfos">List of versions to check.</param>
        /// <returns>True if version informations list has a translation path.</returns>
        public static bool IsTranslationPath(IList<MDCObjectVersionInfo> versionInfos)
        {
            // Stops at the first translation node, so an empty list gives false.
            foreach (MDCObjectVersionInfo versionInfo in versionInfos)
            {
                if(versionInfo.VersionType == TorroVan.Messages.MDCObjectVersionData.VERSIONTYPE_TRANSLATION)
                {
                    return true;
                }
            }
            return false;
        }


        /// <summary>
        /// Provides an ancestor path from a root version node to a specific version.
        /// </summary>
        /// <param name="objectInfo">Structure that contains the root version node reference.</param>
        /// <param name="version">The code of the version node to reach</param>
        /// <exception cref="TorroVan.LowLevel.BadAPIUsageServiceException">Thrown if the version node is not found.</exception>
        /// <returns>Ordered list of version node references, from the root version node and the targetted version node.</returns>
        public static IList<MDCObjectVersionInfo> GetVersionPath(MDCObjectInfo objectInfo, MCode version)
        {

            // A null version code returns an empty path instead of searching, so callers get no
            // nodes rather than an exception.
            List<MDCObjectVersionInfo> versionStack = new List<MDCObjectVersionInfo>();
            if (version != null)
            {
                // The stack is filled in place by the recursive search; on success it holds root
                // first and the target last.
                if(!GetVersionPathAux(versionStack, objectInfo.RootVersion, version))
                {
                    throw new TorroVan.LowLevel.BadAPIUsageServiceException("");
                }
            }
            return versionStack;

        }


        /// <summary>
        /// Unrolls object version tree structure into a flat list of references.
        /// </summary>
        /// <param name="rootVersion">Root version node into which unrolling is to occur.</param>
        /// <returns>Flat list of references that identifies version nodes, including the root version node passed.</returns>
        public static IList<MDCObjectVersionInfo> GetFlatListOfVersion(MDCObjectVersionInfo rootVersion)
        {
            // Pre-order walk: each node is added before its children, so the root is always first
            // when it is not null.
            IList<MDCObjectVersionInfo> versionList = new List<MDCObjectVersionInfo>();
            AddVersions(versionList, rootVersion);
            return versionList;
        }



        /// <summary>
        /// Tests if some kind of replacement path exists in a version path (some version nodes are point "to replace").
        /// </summary>
        /// <param name="vo">Version informations structure that contains the object type versionning informations.</param>
        /// <param name="vi">Version info structure where to start the lookup.</param>
        /// <returns>True if a replacement path is found.</returns>
        public static bool AreReplacableVersion(MDCObjectTypeVersionOptions vo, MDCObjectVersionInfo vi)
        {
            IList<MDCObjectVersionInfo> replacableVersions = GetReplacableVersion(vo, vi);
            return (replacableVersions.Count > 0);
        }


        /// <summary>
        /// Returns the list of replaceable versions along a version path.
        /// </summary>
        /// <param name="vo">Version info structure that contains version replacement parameters.</param>
        /// <param name="vi">Version path to lookup within.</param>
        /// <returns>List of replacable version nodes in the specified version path.</returns>
        public static IList<MDCObjectVersionInfo> GetReplacableVersion(MDCObjectTypeVersionOptions vo, MDCObjectVersionInfo vi)
        {
            IList<MDCObjectVersionInfo> versionList = new List<MDCObjectVersionInfo>();

            // With no recognised replacement mode the list stays empty and the object has no
            // replaceable nodes.
            if (vo.Replacement == MDCObjectTypeVersionOptions.REPLACEMENT_ALL)
            {
                AddVersions(versionList, vi);
                return versionList;
            }

            if (vo.Replacement == MDCObjectTypeVersionOptions.REPLACEMENT_WORKING)
            {
                // Only nodes flagged as work in progress are collected, across the whole subtree.
                AddWorkingVersions(versionList, vi);
                return versionList;
            }

            return versionList;
        }



        /// <summary>
        /// Tests if some kind of translation path exists in a version path (some version nodes can be translated).
        /// </summary>
        /// <param name="vo">Version informations structure that contains the object type versionning informations.</param>
        /// <param name="vi">Version info structure where to start the lookup.</param>
        /// <returns>True if a translation path is found.</returns>
        public static bool AreTranslatableVersions(MDCObjectTypeVersionOptions vo, MDCObjectVersionInfo vi)
        {
            IList<MDCObjectVersionInfo> transableVersions = GetTranslatableVersion(vo, vi);
            return (transableVersions.Count > 0);
        }


        /// <summary>
        /// Returns the list of version nodes that can receive a translation within a specific version path.
        /// </summary>
        /// <param name="vo">Version info structure that contains version translation parameters.</param>
        /// <param name="vi">Version path to lookup within.</param>
        /// <returns>List of translatable version nodes in the specified version path.</returns>
        public static IList<MDCObjectVersionInfo> GetTranslatableVersion(MDCObjectTypeVersionOptions vo, MDCObjectVersionInfo vi)
        {
            IList<MDCObjectVersionInfo> versionList = new List<MDCObjectVersionInfo>();

            // Single-language types never yield translatable nodes, whatever the tree holds.
            if (vo.LanguageMode == MDCObjectTypeVersionOptions.LANGUAGEMODE_MULTIPLE)
            {
                AddTranslatableVersions(versionList, vi);
            }

            return versionList;
        }




        /// <summary>
        /// Tests if some kind of branch path exists in a version path (some version nodes can be branched).
        /// </summary>
        /// <param name="vo">Version informations structure that contains the object type versionning informations.</param>
        /// <param name="vi">Version info structure where to start the lookup.</param>
        /// <returns>True if a branch path is found.</returns>
        public static bool AreBranchableVersion(MDCObjectTypeVersionOptions vo, MDCObjectVersionInfo vi)
        {
            IList<MDCObjectVersionInfo> branchableVersions = GetBranchableVersions(vo, vi);
            return (branchableVersions.Count > 0);
        }


        /// <summary>
        /// Returns the list of version nodes that can be branched within a specific version path.
        /// </summary>
        /// <param name="vo">Version info structure that contains version numbering parameters.</param>
        /// <param name="vi">Version path to lookup within.</param>
        /// <returns>List of branchable version nodes in the specified version path.</returns>
        public static IList<MDCObjectVersionInfo> GetBranchableVersions(MDCObjectTypeVersionOptions vo, MDCObjectVersionInfo vi)
        {
            IList<MDCObjectVersionInfo> versionList = new List<MDCObjectVersionInfo>();

            // Branching uses the same walk as translation, so translation nodes and everything
            // below them are excluded here too.
            if (vo.NumberEvolution == MDCObjectTypeVersionOptions.NUMBEREVOLUTION_TREE)
            {
                // Only tree numbering allows branching; linear numbering returns an empty list.
                AddTranslatableVersions(versionList, vi);
            }

            return versionList;
        }





        /// <summary>
        /// Tests if some kind of update path exists in a version path (some version nodes can be updated).
        /// </summary>
        /// <param name="vo">Version informations structure that contains the object type versionning informations.</param>
        /// <param name="vi">Version info structure where to start the lookup.</param>
        /// <returns>True if an update path is found.</returns>
        public static bool AreUpdatableVersions(MDCObjectTypeVersionOptions vo, MDCObjectVersionInfo vi)
        {
            IList<MDCObjectVersionInfo> updatableVersions = GetUpdatableVersions(vo, vi);
            return (updatableVersions.Count > 0);
        }


        /// <summary>
        /// Returns the list of version nodes that can be updated within a specific version path.
        /// </summary>
        /// <param name="vo">Version info structure that contains version numbering parameters.</param>
        /// <param name="vi">Version path to lookup within.</param>
        /// <returns>List of updatable version nodes in the specified version path.</returns>
        public static IList<MDCObjectVersionInfo> GetUpdatableVersions(MDCObjectTypeVersionOptions vo, MDCObjectVersionInfo vi)
        {
            IList<MDCObjectVersionInfo> versionList = new List<MDCObjectVersionInfo>();

            // Any numbering mode other than none allows updates; the tree shape then decides which
            // nodes qualify.
            if (vo.NumberEvolution != MDCObjectTypeVersionOptions.NUMBEREVOLUTION_NONE)
            {
                AddUpdatableVersions(versionList, vi);
            }

            return versionList;
        }


        /// <summary>
        /// Tests if some kind of translation update path exists in a version path (some translations can be updated).
        /// </summary>
        /// <param name="vo">Version informations structure that contains the object type versionning informations.</param>
        /// <param name="vi">Version info structure where to start the lookup.</param>
        /// <returns>True if a translation update path is found.</returns>
        public static bool AreUpdatableTranslations(MDCObjectTypeVersionOptions vo, MDCObjectVersionInfo vi)
        {
            IList<MDCObjectVersionInfo> updatableVersions = GetUpdatableTranslations(vo, vi);
            return (updatableVersions.Count > 0);
        }


        /// <summary>
        /// Returns the list of version nodes whose translation can be updated within a specific version path.
        /// </summary>
        /// <param name="vo">Version info structure that contains version translation parameters.</param>
        /// <param name="vi">Version path to lookup within.</param>
        /// <returns>List of updatable translation nodes in the specified version path.</returns>
        public static IList<MDCObjectVersionInfo> GetUpdatableTranslations(MDCObjectTypeVersionOptions vo, MDCObjectVersionInfo vi)
        {
            IList<MDCObjectVersionInfo> versionList = new List<MDCObjectVersionInfo>();

            // Both multiple languages and line-style translation evolution are required; otherwise
            // the list is empty.
            if (vo.LanguageMode == MDCObjectTypeVersionOptions.LANGUAGEMODE_MULTIPLE && vo.TranslationEvolution == MDCObjectTypeVersionOptions.TRANSLATIONEVOLUTION_LINE)
            {
                // The walk starts outside any translation branch; the flag turns on at the first
                // translation node met.
                AddUpdatableTranslations(versionList, vi, false);
            }

            return versionList;
        }



        /// <summary>
        /// Tests version search of a specific version in a version informations structure.
        /// </summary>
        /// <param name="versions">List of version informations to search into.</param>
        /// <param name="toFind">Version information to search for.</param>
        /// <returns>True if the version to find is in the list of versions.</returns>
        public static bool IsVersionInList(IList<MDCObjectVersionInfo> versions, MDCObjectVersionInfo toFind)
        {
            foreach (MDCObjectVersionInfo versionInfo in versions)
            {
                // Matches by code value, not by reference, so distinct info objects for the same
                // version count as equal.
                if (versionInfo.Code.Code == toFind.Code.Code)
                {
                    return true;
                }
            }
            return false;
        }




        
        /// <summary>
        /// Depth-first search that pushes each visited node and pops it on a dead end, so on
        /// success the stack is exactly the path from the root to the match.
        /// </summary>
        private static bool GetVersionPathAux(List<MDCObjectVersionInfo> stack, MDCObjectVersionInfo toExplore, MCode version)
        {
            stack.Add(toExplore);
            // Assumes a non-null root with a code; a null root would throw here.
            if (toExplore.Code.Code == version.Code)
            {
                return true;
            }
            foreach (MDCObjectVersionInfo versionInfo in toExplore.Versions) {
                if (GetVersionPathAux(stack, versionInfo, version))
                {
                    return true;
                }
            }
            // Backtrack so that siblings explored later do not inherit this node in their path.
            stack.RemoveAt(stack.Count - 1);
            return false;
        }




        private static void AddVersions(IList<MDCObjectVersionInfo> versions, MDCObjectVersionInfo parent)
        {
            if (parent != null)
            {
                versions.Add(parent);
                foreach (MDCObjectVersionInfo v in parent.Versions)
                {
                    AddVersions(versions, v);
                }
            }
        }

        private static void AddWorkingVersions(IList<MDCObjectVersionInfo> versions, MDCObjectVersionInfo parent)
        {
            if (parent != null)
            {
                // WorkInProgress is read through Value, so a node where it is unset throws instead
                // of being skipped.
                if (parent.WorkInProgress.Value) versions.Add(parent);
                foreach (MDCObjectVersionInfo v in parent.Versions)
                {
                    AddWorkingVersions(versions, v);
                }
            }
        }

        private static void AddTranslatableVersions(IList<MDCObjectVersionInfo> versions, MDCObjectVersionInfo parent)
        {
            if (parent != null)
            {
                // A translation node is skipped together with its whole subtree, so nothing
                // beneath a translation is ever listed.
                if (parent.VersionType != TorroVan.Messages.MDCObjectVersionData.VERSIONTYPE_TRANSLATION)
                {
                    versions.Add(parent);
                    foreach (MDCObjectVersionInfo v in parent.Versions)
                    {
                        AddTranslatableVersions(versions, v);
                    }
                }
            }
        }



        /// <summary>
        /// A node qualifies when none of its direct children is a major or minor version, e.g. a
        /// leaf, or a node whose children are all translations. Children are collected before the
        /// parent, giving post-order output.
        /// </summary>
        static bool AddUpdatableVersions(IList<MDCObjectVersionInfo> versions, MDCObjectVersionInfo parent)
        {
            if (parent == null) return false;
            // Translation subtrees are never updatable versions.
            if (parent.VersionType == TorroVan.Messages.MDCObjectVersionData.VERSIONTYPE_TRANSLATION) return false;

            bool allEndingWithEndOfLine = true;
            foreach (MDCObjectVersionInfo version in parent.Versions)
            {
                // The recursion result is ignored; it only fills the list.
                AddUpdatableVersions(versions, version);
                if (version.VersionType == TorroVan.Messages.MDCObjectVersionData.VERSIONTYPE_MAJOR ||
                    version.VersionType == TorroVan.Messages.MDCObjectVersionData.VERSIONTYPE_MINOR)
                {
                    allEndingWithEndOfLine = false;
                }
            }
            if (allEndingWithEndOfLine)
            {
                versions.Add(parent);
            }

            return true;
        }




        /// <summary>
        /// Collects leaf nodes, since every non-null child returns true and so blocks its parent;
        /// the flag is passed down and only leaves within a translation branch are added.
        /// </summary>
        static bool AddUpdatableTranslations(IList<MDCObjectVersionInfo> versions, MDCObjectVersionInfo parent, bool inTranslationBranch)
        {
            if (parent == null) return false;
            if (parent.VersionType == TorroVan.Messages.MDCObjectVersionData.VERSIONTYPE_TRANSLATION) inTranslationBranch = true;

            bool versionFound = false;
            foreach (MDCObjectVersionInfo version in parent.Versions)
            {
                if (AddUpdatableTranslations(versions, version, inTranslationBranch)) versionFound = true;
            }


            if (!versionFound && inTranslationBranch)
            {
                versions.Add(parent);
            }
            return true;
        }




        public static void SetBinaryPath(MDCObjectInfo objectInfo, MDCObjectVersionInfo versionInfo, string path) {
            // Codes are compared by reference, so the version info must come from this same object
            // tree; an equal code in another object will not match.
            if ((object)versionInfo.Code == (object)objectInfo.RootVersion.Code)
            {
                objectInfo.RootVersion.BinaryInfo.StorageInfo.Path = path;
                // Clearing the chunk makes the new path the only source for the binary.
                objectInfo.RootVersion.BinaryInfo.StorageInfo.Chunk = null;
                return;
            }
            // When the root does not match, the whole subtree is searched; a code that is never
            // found changes nothing.
            SetBinaryPath(objectInfo.RootVersion.Versions, versionInfo, path);
        }

        public static void SetBinaryPath(IList<MDCObjectVersionInfo> versions, MDCObjectVersionInfo versionInfo, string path)
        {
            foreach (MDCObjectVersionInfo version in versions)
            {
                if ((object)version.Code == (object)versionInfo.Code)
                {
                    version.BinaryInfo.StorageInfo.Path = path;
                    version.BinaryInfo.StorageInfo.Chunk = null;
                    return;
                }
                // Returns only from this level after a match; deeper recursion keeps scanning
                // later siblings after a nested match.
                SetBinaryPath(version.Versions, versionInfo, path);
            }
        }


        public static void SetRenditionBinaryPath(MDCObjectInfo objectInfo, MDCObjectVersionInfo versionInfo, MDCObjectRenditionInfo renditionInfo, string path)
        {
            // When the root matches but has no rendition with that code, the search still goes on
            // into the child versions.
            if((object)versionInfo.Code == (object)objectInfo.RootVersion.Code)
            {
                foreach(MDCObjectRenditionInfo rendition in objectInfo.RootVersion.Renditions)
                {
                    if((object)rendition.Code == (object)renditionInfo.Code)
                    {
                        rendition.BinaryInfo.StorageInfo.Path = path;
                        rendition.BinaryInfo.StorageInfo.Chunk = null;
                        return;
                    }
                }
            }
            SetRenditionBinaryPath(objectInfo.RootVersion.Versions, versionInfo, renditionInfo, path);
        }

        private static void SetRenditionBinaryPath(IList<MDCObjectVersionInfo> versions, MDCObjectVersionInfo versionInfo, MDCObjectRenditionInfo renditionInfo, string path)
        {
            foreach (MDCObjectVersionInfo version in versions)
            {
                if ((object)version.Code == (object)versionInfo.Code)
                {
                    foreach (MDCObjectRenditionInfo rendition in version.Renditions)
                    {
                        if ((object)rendition.Code == (object)renditionInfo.Code)
                        {
                            rendition.BinaryInfo.StorageInfo.Path = path;
                            rendition.BinaryInfo.StorageInfo.Chunk = null;
                            return;
                        }
                    }
                }
                SetRenditionBinaryPath(version.Versions, versionInfo, renditionInfo, path);
            }
        }

    }
}
