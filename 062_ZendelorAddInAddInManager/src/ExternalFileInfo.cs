using System;

namespace Zendelor.AddIn.AddInManager
{
    /// <summary>
    /// Wrapper class to pass information about an external file to the AddIn server.
    /// </summary>
    /// <remarks>
    /// Object of this class represent additional files that are needed during the
    /// execution of an AddIn. When the deployment process for Script AddIns is started
    /// the AddInClient gets a list of additional files, it has to deploy together with 
    /// the AddIn assembly.
    /// </remarks>
    [System.Runtime.InteropServices.ComVisible(false)]
    public class ExternalFileInfo : IExternalFileInfo
    {
        private string m_Name;
        private string m_SourcePath;
        private string m_DeployPath;
        /// <summary>
        /// Size and timestamp describe the source file when the object was built and are what
        /// IsSameFile compares.
        /// </summary>
        private long m_FileSize;
        private DateTime m_FileTimeStamp;

        internal ExternalFileInfo(string Name, string SourcePath, string DeployPath, long FileSize, DateTime FileTimeStamp)
        {
            m_Name = Name;
            m_SourcePath = SourcePath;
            m_DeployPath = DeployPath;

            m_FileSize = FileSize;
            m_FileTimeStamp = FileTimeStamp;
        }

        public string Name
        {
            get { return m_Name; }
        }

        public string SourcePath
        {
            get { return m_SourcePath; }
        }

        public string DeployPath
        {
            get { return m_DeployPath; }
        }

        public long FileSize
        {
            get { return m_FileSize; }
        }

        public DateTime FileTimeStamp
        {
            get { return m_FileTimeStamp; }
        }


        /// <summary>
        /// Helper function for comparing two external file objects.
        /// </summary>
        public bool IsSameFile(IExternalFileInfo TargetInfo)
        {
            // Two entries match only when name, source path, size and timestamp all agree;
            // DeployPath is not compared.
            if (TargetInfo.Name != m_Name ||
                TargetInfo.SourcePath != m_SourcePath ||
                TargetInfo.FileSize != m_FileSize ||
                TargetInfo.FileTimeStamp != m_FileTimeStamp)
            {
                return false;
            }
            return true;
        }
    }
}
