/*
 * Keeps an in-memory repository of add-in entries and moves it between a CID's base configuration,
 * the disk and deploy descriptions. SetCID clears the repository and, for a non-null CID, loads
 * the "VSTA" custom node through LoadFromDGraph. A node in the older layout is read, written back
 * in the current layout by Store, then read again. Store and Store2DGraph rebuild the node tree
 * from the entries, each AddInEntry writing its own type, name, roles and extra files.
 * GetDeployInfoByRole filters entries by role and activity and probes the add-in directory for
 * each dll and extra file; the size and consistency methods build on it. Methods that reach the
 * CID throw "No CID set" until one is assigned.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.IO;

using Zendelor.LibDGraph2.Interop;
using Zendelor.DCID.Interop;
using Utils = Zendelor.AddIn.AddInManager.Utils;

namespace Zendelor.AddIn.AddInManager
{
    [ProgId("Zendelor.AddIn.StorageManager")]
    [Guid("A93E89F2-E03C-4e99-BC6C-575466C779F1")]
    [ClassInterface(ClassInterfaceType.None)]
    [CLSCompliant(false)]
    public class StorageManagerSimple : IStorageManager
    {
        /// <summary>
        /// CNBase names the custom node in the CID base configuration that holds the repository;
        /// CNAddIns is the descendant under it whose children are the add-in entries.
        /// </summary>
        protected const string CNBase = "VSTA";
        protected const string CNAddIns = "AddIns";
        protected const bool m_UseStudioForProjectOperations = false;

        /// <summary>
        /// Null until SetCID receives a CID; EnsureCID throws while it is null, so Load, Store and
        /// ExistsRepositoryInCID need SetCID first.
        /// </summary>
        protected CID m_CID;
        /// <summary>
        /// Keyed by AddInType.ToString() + Name, e.g. Import and "Foo" give "ImportFoo"; Add throws
        /// ArgumentException on a key that is already present.
        /// </summary>
        protected Dictionary<string, AddInEntry> m_AddInList;
        protected string m_AddInTemplateDirectory;
        /// <summary>
        /// Root folder passed to Utils.GetAddInSourcePath and folder for RoleRepository.xml in
        /// Store; it starts empty, and Directory.Exists("") is false, so Store skips the XML file
        /// until it is set.
        /// </summary>
        protected string m_AddInDirectory;

        /// <summary>
        /// Starts with no CID and an empty dictionary, so every lookup and deploy query returns
        /// nothing until SetCID loads a repository.
        /// </summary>
        public StorageManagerSimple()
        {
            m_AddInDirectory = "";
            m_AddInTemplateDirectory = "";
            m_CID = null;
            m_AddInList = new Dictionary<string, AddInEntry>();
            ClearRepository();
        }

        public string AddInDirectory
        {
            get { return m_AddInDirectory; }
            set { m_AddInDirectory = value; }
        }

        public string AddInTemplateDirectory
        {
            get { return m_AddInTemplateDirectory; }
            set { m_AddInTemplateDirectory = value; }
        }

        /// <summary>
        /// Set the CID for the repository from an untyped object.
        /// </summary>
        /// <param name="CID">CID object</param>
        public void SetCID(object CID)
        {
            // Casts to CID to reach the typed overload, which clears and reloads; a non-CID object
            // throws InvalidCastException, while null passes the cast and leaves the repository
            // empty.
            SetCID((CID)CID);
        }


        #region IStorageManager

        /// <summary>
        /// Retrieve information about all addins which are to be deployed to the specified role. 
        /// As a role name the singleton "" is for calling it from the Studio.
        /// </summary>
        /// <param name="RoleName">Rolename (may be empty for Studio calls)</param>
        /// <returns>Array of deploy informations</returns>
        public IDeployInfo[] GetDeployInfoByRole(string RoleName)
        {
            // Two passes over the same entries: the first counts matches so the array below can be
            // sized exactly, the second fills it.
            int DeployInfoCount = 0;
            long AllAssemblyFileSize = 0;

            string SourcePath, SourceDllPath, ExternalSourcePath, ExternalSourceDllPath, ExternalFileName;
            string DeployDllPath, ExternalDeployDllPath;
            long DllFileSize, ExternalFileSize;
            DateTime DllFileTimeStamp, ExternalFileTimeStamp;

            // Count how many addins to handle
            foreach (AddInEntry Entry in m_AddInList.Values)
            {
                //  DataScript add-ins are always in the list
                if (String.IsNullOrEmpty(RoleName) || Entry.ContainsRole(RoleName) || Entry.AddInType == EAddInType.DataScript)
                {
                    // Only entries that pass the role filter and are active are counted. Example
                    // with role "Scan": an entry with roles {Scan} counts, one with only {Export}
                    // does not, and a DataScript entry with no roles counts because IsActive is
                    // always true for it.
                    if (Entry.IsActive)
                    {
                        DeployInfoCount++;
                    }
                }
            }

            // The fill loop must use exactly the same conditions as the counting loop; otherwise
            // Index would run past the array or leave null slots.
            DeployInfo[] DeployInfos = new DeployInfo[DeployInfoCount];

            {
                int Index = 0;
                foreach (AddInEntry Entry in m_AddInList.Values)
                {
                    //  DataScript add-ins are always in the list
                    if (String.IsNullOrEmpty(RoleName) || Entry.ContainsRole(RoleName) || Entry.AddInType == EAddInType.DataScript)
                    {
                        if (Entry.IsActive)
                        {
                            // Determine local status of addin dll file
                            SourcePath = Utils.GetAddInSourcePath(m_AddInDirectory, Entry.AddInType, Entry.Name);
                            // Both source and external paths start from the same base folder that
                            // Utils returns for this type and name.
                            ExternalSourcePath = SourcePath;

                            SourceDllPath = SourcePath;
                            ExternalSourceDllPath = SourcePath;

                            // The main dll is probed at <base>\<Name>\bin\X4D<Name>AddIn.dll; for
                            // Name "Foo" that is <base>\Foo\bin\X4DFooAddIn.dll.
                            SourcePath = Path.Combine(SourcePath, Entry.Name);
                            SourcePath = Path.Combine(SourcePath, "bin", "X4D" + Entry.Name + "AddIn.dll");

                            // SourceDllPath ends at <base>\<Name>\bin, the folder the extra files
                            // are resolved against below.
                            SourceDllPath = Path.Combine(SourceDllPath, Entry.Name);
                            SourceDllPath = Path.Combine(SourceDllPath, @"bin");

                            // The deployed dll path is flat, <base>\X4D<Name>AddIn.dll, without
                            // the name and bin subfolders.
                            ExternalSourcePath = Path.Combine(ExternalSourcePath, @"X4D" + Entry.Name + "AddIn.dll");


                            // Size -1 and DateTime.MinValue stand for a dll not found on disk and
                            // are passed into DeployInfo unchanged.
                            DllFileSize = -1;
                            DllFileTimeStamp = DateTime.MinValue;

                            if (File.Exists(SourcePath))
                            {
                                DllFileSize = new FileInfo(SourcePath).Length;
                                AllAssemblyFileSize += DllFileSize;
                                DllFileTimeStamp = File.GetLastWriteTime(SourcePath);
                            }

                            // Index advances only for entries that pass both filters, so each slot
                            // of the array is filled exactly once.
                            DeployInfos[Index] = new DeployInfo(Entry.AddInType, Entry.Name, SourcePath, ExternalSourcePath,
                                DllFileSize, DllFileTimeStamp);

                            // Determine status for external addin dll file
                            DeployInfos[Index].m_ExternalFiles = new ExternalFileInfo[Entry.ExtraFiles.Length];
                            // Index2 walks the ExternalFileInfo array, which is sized from the
                            // same ExtraFiles snapshot the loop enumerates.
                            int Index2 = 0;
                            foreach (string ExtraFile in Entry.ExtraFiles)
                            {
                                // Only the file name is kept as the external file's name, while
                                // both paths use the full relative ExtraFile string.
                                ExternalFileName = Path.GetFileName(ExtraFile);

                                // An extra file is probed at <base>\<Name>\bin\<ExtraFile> and
                                // deployed to <base>\<ExtraFile>; a rooted ExtraFile makes
                                // Path.Combine return that rooted path unchanged.
                                DeployDllPath = Path.Combine(SourceDllPath, ExtraFile);
                                ExternalDeployDllPath = Path.Combine(ExternalSourceDllPath, ExtraFile);

                                // As for the main dll, -1 and MinValue mark an extra file that
                                // does not exist.
                                ExternalFileSize = -1;
                                ExternalFileTimeStamp = DateTime.MinValue;

                                if (File.Exists(DeployDllPath))
                                {
                                    ExternalFileSize = new FileInfo(DeployDllPath).Length;
                                    AllAssemblyFileSize += ExternalFileSize;
                                    ExternalFileTimeStamp = File.GetLastWriteTime(DeployDllPath);
                                }


                                DeployInfos[Index].m_ExternalFiles[Index2] = new ExternalFileInfo(ExternalFileName, DeployDllPath, ExternalDeployDllPath, ExternalFileSize, ExternalFileTimeStamp);

                                Index2++;
                            }
                            Index++;
                        }
                    }
                }
                // Entry order follows the dictionary's enumeration, which IsSameDeployInfoForRole
                // relies on when it compares position by position.
                return DeployInfos;
            }
        }

        /// <summary>
        /// Retrieve information about all addins which are to be deployed without specific role
        /// </summary>
        /// <returns>Array of deploy informations</returns>
        public IDeployInfo[] GetDeployInfo()
        {
            // An empty role name makes the filter accept every active entry, whatever its roles.
            return GetDeployInfoByRole("");
        }

        /// <summary>
        /// Determines the expected amount of file to be deployed to the specified role
        /// </summary>
        /// <param name="RoleName">Rolename (may be empty for Studio calls)</param>
        public long GetDeploySizeByRole(string RoleName)
        {
            long Size = 0;
            // The total is the sum of GetSizeOfFileList over every deploy info returned for the
            // role; an empty result gives 0.
            IDeployInfo[] DList = GetDeployInfoByRole(RoleName);
            foreach (IDeployInfo Item in DList)
                Size += Item.GetSizeOfFileList();
            return Size;
        }

        /// <summary>
        /// Determines the expected amount of file to be deployed with all addins
        /// </summary>
        public long GetDeploySize()
        {
            return GetDeploySizeByRole("");
        }

        /// <summary>
        /// Warns through a Yes/No box when the total exceeds 50 MB; answering anything but Yes
        /// returns false, otherwise the result is true.
        /// </summary>
        public bool CheckAddInConsistency()
        {
            long size_all = GetDeploySize();
            // The integer division happens before the double conversion, so sizeMB is always a
            // whole number of MiB: 53,000,000 bytes gives 50, which does not warn, and the warning
            // starts at 51 MiB (53,477,376 bytes).
            double sizeMB = Math.Round((double)(size_all / 1048576L), 1);
            if (sizeMB > 50)
            {
                if (MessageBox.Show("Warning: The file size of all addin assemblies and external files in this project is " + sizeMB.ToString() + " MB.\r\n\r\nThis will lead to increased component starting and job switching time. If you are sure to upload this configuration press Yes otherwise No.", "Warning", MessageBoxButtons.YesNo) != DialogResult.Yes)
                    return false;
            }

            return true;
        }

        /// <summary>
        /// Shows the same total for information only, with the warning text above 50 MB.
        /// </summary>
        [ComVisible(false)]
        public void ReportAddInConsistency()
        {


            long size_all = GetDeploySize();
            // Same truncating division as in CheckAddInConsistency, so the shown figure never has
            // a fraction.
            double sizeMB = Math.Round((double)(size_all / 1048576L), 1);
            string message = "";
            if (sizeMB > 50)
                message = "Warning: The file size of all addin assemblies and external files in this project is " + sizeMB.ToString() + " MB.\r\n\r\nThis will lead to increased component starting and job switching time.";
            else
            {
                message = "The file size of all addin assemblies and external files in this project is: ";
                // Because of the truncation above, sizeMB is less than 1 only when the total is below
                // 1 MiB.
                if (sizeMB < 1)
                    message += " less than 1 MB";
                else
                    message += sizeMB.ToString() + " MB";
            }
            MessageBox.Show(message, "Size report", MessageBoxButtons.OK);
        }

        /// <summary>
        /// Checks if the currently deployed files match to the specified target
        /// configuration
        /// </summary>
        /// <param name="RoleName">Rolename</param>
        /// <param name="TargetDeployInfos">Target configuration</param>
        [ComVisible(false)]
        public bool IsSameDeployInfoForRole(string RoleName, IDeployInfo[] TargetDeployInfos)
        {
            // The comparison is positional: both arrays must have the same length and matching
            // entries in the same order, so the same add-ins in a different order return false.
            IDeployInfo[] CurrentDeployInfos = GetDeployInfoByRole(RoleName);
            // A null TargetDeployInfos throws NullReferenceException here.
            if (CurrentDeployInfos.Length != TargetDeployInfos.Length)
                return false;
            for (int i = 0; i < CurrentDeployInfos.Length; i++)
            {
                if (!CurrentDeployInfos[i].IsSameFileList(TargetDeployInfos[i]))
                    return false;
            }
            return true;
        }

        /// <summary>
        /// Checks if the currently deployed files match to the specified target
        /// configuration
        /// </summary>
        /// <param name="TargetDeployInfos">Target configuration</param>
        [ComVisible(false)]
        public bool IsSameDeployInfo(IDeployInfo[] TargetDeployInfos)
        {
            // Compares against the deploy info for all active add-ins.
            return IsSameDeployInfoForRole("", TargetDeployInfos);
        }

        /// <summary>
        /// Set the CID for the repository. The repository will load from the new CID immediately.
        /// </summary>
        /// <param name="CID">CID</param>
        [ComVisible(false)]
        public void SetCID(CID CID)
        {
            // Clearing before the assignment means entries from a previous CID never survive, even
            // when the new CID is null or Load throws.
            ClearRepository();
            m_CID = CID;
            // A null CID leaves the repository empty and makes later EnsureCID calls throw.
            if (m_CID != null)
                this.Load();
        }

        /// <summary>
        /// Remove all objects from the repository in memory.
        /// </summary>
        [ComVisible(false)]
        public void ClearRepository()
        {
            m_AddInList.Clear();
        }

        /// <summary>
        /// Retrieve an array with all entries in memory
        /// </summary>
        [ComVisible(false)]
        public AddInEntry[] AddIns
        {
            get
            {
                // Returns a copy of the value collection, so callers can't add or remove entries
                // through it, though the entries themselves are shared.
                AddInEntry[] Result = new AddInEntry[m_AddInList.Values.Count];
                m_AddInList.Values.CopyTo(Result, 0);
                return Result;
            }
        }

        /// <summary>
        /// Retrieve a specific addin
        /// </summary>
        /// <param name="AddInType">Addin type</param>
        /// <param name="AddInName">Addin name</param>
        [ComVisible(false)]
        public AddInEntry GetAddIn(EAddInType AddInType, string AddInName)
        {
            // The dictionary indexer throws KeyNotFoundException for an unknown type and name;
            // ExistsAddIn checks the same key first.
            return m_AddInList[AddInType.ToString() + AddInName];
        }


        /// <summary>
        /// Checks if an addin exists
        /// </summary>
        /// <param name="AddInType">Addin type</param>
        /// <param name="AddInName">Addin name</param>
        [ComVisible(false)]
        public bool ExistsAddIn(EAddInType AddInType, string AddInName)
        {
            return m_AddInList.ContainsKey(AddInType.ToString() + AddInName);
        }

        /// <summary>
        /// Checks if there is a repository information in the CID
        /// </summary>
        [ComVisible(false)]
        public bool ExistsRepositoryInCID()
        {
            EnsureCID();
            // A missing "VSTA" custom node comes back as null and is treated as no repository.
            DGraph dg = m_CID.BaseConfiguration.get_CustomNode(CNBase);

            if (dg != null)
            {
                DNode dnRepoNode = dg.GetDescendant(CNAddIns);

                if (dnRepoNode != null)
                    return true;
            }
            return false;
        }

        [ComVisible(false)]
        protected void EnsureCID()
        {
            if (m_CID == null)
                throw new Exception("No CID set");
        }



        /// <summary>
        /// Load the repository information from the CID
        /// </summary>
        [ComVisible(false)]
        public void Load()
        {
            EnsureCID();
            // The custom node may be null; LoadFromDGraph then leaves the repository empty.
            DGraph dg = m_CID.BaseConfiguration.get_CustomNode(CNBase);

            LoadFromDGraph(dg);
        }

        /// <summary>
        /// Load the repository information from the DGraph object.
        /// This method is only for migration purpose.
        /// </summary>
        /// <param name="dg">dgRoot</param>
        [ComVisible(false)]
        public void LoadFromDGraph(DGraph dg)
        {
            // A missing "AddIns" descendant results in an empty repository.
            ClearRepository();
            // A null graph leaves the repository empty from the ClearRepository call above.
            if (dg != null)
            {
                DNode dnRepoNode = dg.GetDescendant(CNAddIns);
                // A graph without an "AddIns" descendant also leaves the repository empty.
                if (dnRepoNode == null)
                    return;
                bool HasDataScripts = false;

                // Older layout: the node has children but none named "AddIn". Each child's Type is
                // the add-in name, its AddInType attribute holds the type number, and the Types of
                // its Roles children are the role names.
                if ((dnRepoNode.Children.Count > 0) && (dnRepoNode.GetDescendants("AddIn").Count == 0))
                {
                    // migration old version to new version
                    foreach (DNode Child in dnRepoNode.Children)
                    {
                        // Get addin type
                        int AddInType = Convert.ToInt32(Child.get_Attribute("AddInType"));
                        // The enum cast does no range check, so an unknown number is kept as that
                        // value; a non-numeric attribute makes Convert.ToInt32 throw
                        // FormatException.
                        EAddInType Type = (EAddInType)AddInType;

                        // Add addin to repository
                        AddInEntry Entry = new AddInEntry(Type, Child.Type);


                        // In the older layout Roles is required (a missing one throws
                        // NullReferenceException on Children), while ExtraFiles is optional.
                        DNode dnRoles = Child.GetDescendant("Roles");
                        foreach (DNode dnRole in dnRoles.Children)
                        {
                            Entry.AddRole(dnRole.Type);
                        }

                        DNode dnExtraFiles = Child.GetDescendant("ExtraFiles");
                        if (dnExtraFiles != null)
                        {
                            foreach (DNode dnFile in dnExtraFiles.Children)
                            {
                                Entry.AddExtraFile(dnFile.Type);
                            }
                        }
                        // A repeated type and name combination throws ArgumentException and stops
                        // the migration.
                        m_AddInList.Add(Entry.AddInType.ToString() + Entry.Name, Entry);


                        string Log = "";
                        foreach (RoleEntry RE in Entry.Roles)
                        {
                            if (!String.IsNullOrEmpty(Log))
                                Log += ", ";
                            Log += RE.Name;
                        }
                    }

                    // serialize to disk, clear repoitory and reload
                    Store();
                    ClearRepository();
                    dg = m_CID.BaseConfiguration.get_CustomNode(CNBase);
                    dnRepoNode = dg.GetDescendant(CNAddIns);
                }

                // Current layout: each child is an "AddIn" node parsed by
                // AddInEntry.LoadFromCustomNode.
                foreach (DNode dnAddIn in dnRepoNode.Children)
                {
                    AddInEntry Entry = AddInEntry.LoadFromCustomNode(dnAddIn);

                    m_AddInList.Add(Entry.AddInType.ToString() + Entry.Name, Entry);


                    string Log = "";
                    foreach (RoleEntry RE in Entry.Roles)
                    {
                        if (!String.IsNullOrEmpty(Log))
                            Log += ", ";
                        Log += RE.Name;
                    }

                    if (Entry.AddInType == EAddInType.DataScript)
                        HasDataScripts = true;
                }
            }
        }

        /// <summary>
        /// Retrieve the addin repository content as a string
        /// </summary>
        [ComVisible(false)]
        public void TraceRepository()
        {
            // Writes one trace line per entry with its roles joined by commas, e.g. "AddIn: Foo,
            // Type: Import, Roles: A, B".
            foreach (AddInEntry Entry in m_AddInList.Values)
            {
                string Log = "";
                foreach (RoleEntry RE in Entry.Roles)
                {
                    if (!String.IsNullOrEmpty(Log))
                        Log += ", ";
                    Log += RE.Name;
                }
                System.Diagnostics.Trace.WriteLine("AddIn: " + Entry.Name + ", Type: " + Entry.AddInType.ToString() + ", Roles: " + Log);
            }
        }

        /// <summary>
        /// Store the current repository state to the current CID object
        /// </summary>
        /// <remarks>CID will NOT be saved</remarks>
        [ComVisible(false)]
        public void Store()
        {
            EnsureCID();
            // Store2DGraph is called twice, giving the CID and the XML file separate graph objects
            // with the same content.
            m_CID.BaseConfiguration.set_CustomNode(CNBase, Store2DGraph());

            // RoleRepository.xml is written only when the add-in directory exists.
            if (System.IO.Directory.Exists(m_AddInDirectory))
            {
                DGraph dg = Store2DGraph();
                dg.SaveToXMLFile(System.IO.Path.Combine(m_AddInDirectory, @"RoleRepository.xml"));
            }
        }

        /// <summary>
        /// Builds a new graph with one "AddIns" child and lets each entry append its own "AddIn"
        /// node, so the result mirrors the dictionary at call time.
        /// </summary>
        public DGraph Store2DGraph()
        {
            DGraph dg = new DGraph();
            DNode dnRepoNode = dg.CreateChild(CNAddIns);

            foreach (AddInEntry Entry in m_AddInList.Values)
            {
                Entry.SaveToCustomNode(dnRepoNode);
            }
            return dg;

        }

        #endregion
    }

    /// <summary>
    /// One add-in's type, name, roles and extra files, plus their serialization to and from custom
    /// nodes.
    /// </summary>
    [ComVisible(false)]
    public class AddInEntry
    {
        /// <summary>
        /// Node names of the current layout; CNAddInName and CNRoleName are both "Name" but sit
        /// under different parents.
        /// </summary>
        private const string CNAddIn = "AddIn";
        private const string CNAddInName = "Name";
        private const string CNRoles = "Roles";
        private const string CNRole = "Role";
        private const string CNRoleName = "Name";
        private const string CNExtraFiles = "ExtraFiles"; // optional
        private const string CNExtraFile = "File"; // optional in CNExtraFiles
        private const string CNExtraFilePath = "Path";

        private EAddInType m_Type;
        private string m_Name;
        /// <summary>
        /// The SortedDictionary keeps roles ordered by name under the default string comparer, so
        /// Roles and the saved Role nodes come out sorted.
        /// </summary>
        private SortedDictionary<string, RoleEntry> m_Roles;
        /// <summary>
        /// Used as a set: only the keys matter, and every value is "".
        /// </summary>
        private Dictionary<string, string> m_ExtraFiles;

        public EAddInType AddInType
        {
            get { return m_Type; }
        }

        public string Name
        {
            get { return m_Name; }
            set { m_Name = value; }
        }

        public RoleEntry[] Roles
        {
            get
            {
                RoleEntry[] Result = new RoleEntry[m_Roles.Count];
                m_Roles.Values.CopyTo(Result, 0);
                return Result;
            }
        }

        public string[] ExtraFiles
        {
            get
            {
                string[] Result = new string[m_ExtraFiles.Keys.Count];
                m_ExtraFiles.Keys.CopyTo(Result, 0);
                return Result;
            }
        }

        /// <summary>
        /// DataScript entries are always active; any other type is active only while it has at
        /// least one role.
        /// </summary>
        public bool IsActive
        {
            get
            {
                if (m_Type == EAddInType.DataScript) return true;

                return m_Roles.Count > 0;
            }
        }

        public AddInEntry(EAddInType Type, string Name)
        {
            m_Type = Type;
            m_Name = Name;
            m_Roles = new SortedDictionary<string, RoleEntry>();
            m_ExtraFiles = new Dictionary<string, string>();
        }

        /// <summary>
        /// A role name already present throws ArgumentException and a null one
        /// ArgumentNullException, both from SortedDictionary.Add.
        /// </summary>
        public RoleEntry AddRole(string RoleName)
        {
            RoleEntry RoleEntry = new RoleEntry(RoleName);
            m_Roles.Add(RoleName, RoleEntry);
            return RoleEntry;
        }

        public bool ContainsRole(string RoleName)
        {
            if (m_Roles.ContainsKey(RoleName))
                return true;

            return false;
        }

        /// <summary>
        /// Throws its own exception for an unknown role instead of ignoring it.
        /// </summary>
        public void RemoveRole(string RoleName)
        {
            if (!m_Roles.ContainsKey(RoleName)) throw new Exception("Role " + RoleName + " does not exist for addin " + m_Name);
            m_Roles.Remove(RoleName);
        }

        public void ClearRoles()
        {
            m_Roles.Clear();
        }

        /// <summary>
        /// A path already present throws ArgumentException.
        /// </summary>
        public void AddExtraFile(string FilePath)
        {
            m_ExtraFiles.Add(FilePath, "");
        }

        public bool ContainsExtraFile(string FilePath)
        {
            return m_ExtraFiles.ContainsKey(FilePath);
        }

        /// <summary>
        /// Throws its own exception for an unknown path.
        /// </summary>
        public void RemoveExtraFile(string FilePath)
        {
            if (!m_ExtraFiles.ContainsKey(FilePath)) throw new Exception("Extra file " + FilePath + " does not exist for addin " + m_Name);
            m_ExtraFiles.Remove(FilePath);
        }

        public void ClearExtraFiles()
        {
            m_ExtraFiles.Clear();
        }

        /// <summary>
        /// Appends one subtree, e.g. AddIn[AddInType="2"] &gt; Name="Foo", Roles &gt; Role &gt;
        /// Name="Scan", ExtraFiles &gt; File &gt; Path="x.dll". Both Roles and ExtraFiles are
        /// written even when empty.
        /// </summary>
        [CLSCompliant(false)]
        public void SaveToCustomNode(DNode Node)
        {
            // Create addin node
            DNode AddInNode = Node.CreateChild(CNAddIn);
            // Set type as attribute (enum is a number)
            AddInNode.set_Attribute("AddInType", ((int)m_Type).ToString());
            // Set name as value
            DNode AddInNameNode = AddInNode.CreateChild(CNAddInName);
            AddInNameNode.SetValueString(m_Name);

            // Set roles in sub node
            DNode RolesNode = AddInNode.CreateChild(CNRoles);
            foreach (RoleEntry Entry in m_Roles.Values)
            {
                // Create role subnode
                DNode RoleNode = RolesNode.CreateChild(CNRole);
                // Set role name
                DNode RoleNameNode = RoleNode.CreateChild(CNRoleName);
                RoleNameNode.SetValueString(Entry.Name);
            }

            // Set extra files in sub node
            RolesNode = AddInNode.CreateChild(CNExtraFiles);
            foreach (string FilePath in m_ExtraFiles.Keys)
            {
                // Create file subnode
                DNode FileNode = RolesNode.CreateChild(CNExtraFile);
                // Set file path name
                DNode FileNameNode = FileNode.CreateChild(CNExtraFilePath);
                FileNameNode.SetValueString(FilePath);
            }
        }

        /// <summary>
        /// Reverses SaveToCustomNode. The Name and Roles descendants are required, and a missing
        /// one throws NullReferenceException; ExtraFiles may be absent. Duplicate roles or paths
        /// throw through AddRole and AddExtraFile.
        /// </summary>
        internal static AddInEntry LoadFromCustomNode(DNode Node)
        {
            // Get addin type
            int AddInType = Convert.ToInt32(Node.get_Attribute("AddInType"));
            EAddInType Type = (EAddInType)AddInType;

            // Get name
            DNode AddInNameNode = Node.GetDescendant(CNAddInName);
            // Add addin to repository
            AddInEntry Entry = new AddInEntry(Type, AddInNameNode.GetValueString());

            // Get roles
            DNode dnRoles = Node.GetDescendant(CNRoles);
            foreach (DNode dnRole in dnRoles.Children)
            {
                // Get name
                DNode RoleNameNode = dnRole.GetDescendant(CNRoleName);
                // Add role
                Entry.AddRole(RoleNameNode.GetValueString());
            }


            // Get extra files
            DNode ExtraFilesNode = Node.GetDescendant(CNExtraFiles);
            if (ExtraFilesNode != null)
            {
                // Get file
                for (int i = 0; i < ExtraFilesNode.Children.Count; i++)
                {
                    DNode FileNode = (DNode)ExtraFilesNode.Children[i];
                    // Get file path name
                    DNode FilePathNode = FileNode.GetDescendant(CNExtraFilePath);
                    // Add file path
                    Entry.AddExtraFile(FilePathNode.GetValueString());
                }
            }

            return Entry;
        }
    }

    /// <summary>
    /// Holds only a role name. AddInEntry keys it by the name given when the role was added, so
    /// renaming it later through Name does not change that key.
    /// </summary>
    [ComVisible(false)]
    public class RoleEntry
    {
        private string m_Name;

        public string Name
        {
            get { return m_Name; }
            set { m_Name = value; }
        }

        public RoleEntry(string Name)
        {
            m_Name = Name;
        }
    }
}
