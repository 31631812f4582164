/*
 * Carries what the AddIn server needs to deploy one AddIn: its type and name, the assembly's
 * source and deploy paths, size and time stamp, and the external files that go with it.
 * IsSameFileList decides whether one deployment matches another, and GetSizeOfFileList totals the
 * bytes involved.
 */
using System;

namespace Zendelor.AddIn.AddInManager
{
    /// <summary>
    /// Wrapper class for transfering information about the assembly to deploy for an AddIn to the AddIn server.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    public class DeployInfo : IDeployInfo
    {
        private EAddInType m_AddInType;
        private string m_AddInName;
        private string m_AssemblySourcePath;
        private string m_AssemblyDeployPath;
        private long m_AssemblySize;
        private DateTime m_AssemblyTimeStamp;
        
        /// <summary>
        /// Internal so the assembly can fill it after construction. The constructor starts it as an
        /// empty array, so it is not null unless reassigned.
        /// </summary>
        internal ExternalFileInfo[] m_ExternalFiles;
        
        internal DeployInfo(
            EAddInType AddInType, 
            string AddInName, 
            string AssemblySourcePath, 
            string AssemblyDeployPath,
            long AssemblySize,
            DateTime AssemblyTimeStamp)
        {
            m_AddInType = AddInType;
            m_AddInName = AddInName;
            m_AssemblySourcePath = AssemblySourcePath;
            m_AssemblyDeployPath = AssemblyDeployPath;
            m_AssemblySize = AssemblySize;
            m_AssemblyTimeStamp = AssemblyTimeStamp;
            m_ExternalFiles = new ExternalFileInfo[0];
        }

        public EAddInType AddInType
        {
            get { return m_AddInType; }
        }

        public string AddInName
        {
            get { return m_AddInName; }
        }

        public string AssemblySourcePath
        {
            get { return m_AssemblySourcePath; }
        }

        public string AssemblyDeployPath
        {
            get { return m_AssemblyDeployPath; }
        }

        public long AssemblySize
        {
            get { return m_AssemblySize; }
        }

        public DateTime AssemblyTimeStamp
        {
            get { return m_AssemblyTimeStamp; }
        }

        /// <summary>
        /// Helper function for comparing two deploy info objects.
        /// </summary>
        public bool IsSameFileList(IDeployInfo TargetInfo)
        {
            // Compares the assembly's type, name, source path, size and time stamp; the deploy
            // path is not part of the test. Equal counts are checked first, so the loop below can
            // index both arrays without running past the target's end.
            if (TargetInfo.AddInType != m_AddInType ||
                TargetInfo.AddInName != m_AddInName ||
                TargetInfo.AssemblySourcePath != m_AssemblySourcePath ||
                TargetInfo.AssemblySize != m_AssemblySize ||
                TargetInfo.AssemblyTimeStamp != m_AssemblyTimeStamp ||
                TargetInfo.ExternalFiles.Length != m_ExternalFiles.Length)
            {
                return false;
            }

            // Files are compared pairwise by position, so the same files in a different order
            // count as a different list.
            for (int i = 0; i < m_ExternalFiles.Length; i++)
            {
                if (!m_ExternalFiles[i].IsSameFile(TargetInfo.ExternalFiles[i]))
                {
                    return false;
                }
            }

            return true;
        }

        public long GetSizeOfFileList()
        {
            // Starts with the assembly size and adds each external file, e.g. 1000 + 200 + 300 =
            // 1500 bytes.
            long fileSize = m_AssemblySize;
            
            foreach (ExternalFileInfo extFile in m_ExternalFiles)
            {
                fileSize += extFile.FileSize;
            }
            return fileSize;
        }

        public IExternalFileInfo[] ExternalFiles
        {
            get
            {
                // Returns the internal array itself, typed as the interface array.
                return m_ExternalFiles;
            }
        }
    }
}
