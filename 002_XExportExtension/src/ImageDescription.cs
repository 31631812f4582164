/*
 * Reserves a unique pair of file paths, one ending .XML and one ending .IMG, inside a base folder
 * that is created on demand; no file is written.
 */
using System;
using System.IO;

namespace XExportExtension
{
    class ImageDescription
    {   
        private string m_XmlFilePath;
        private string m_ImageFilePath;

        /// <summary>
        /// Both names share one GUID in N form, 32 hex digits without hyphens, e.g. BasePath\&lt;32
        /// hex&gt;.XML; a null BasePath makes CreateDirectory throw.
        /// </summary>
        public ImageDescription(string BasePath)
        {
            Guid MyGuid = Guid.NewGuid();
            if ( !Directory.Exists(BasePath) )            {                Directory.CreateDirectory(BasePath);            }

            m_XmlFilePath = Path.Combine(BasePath, MyGuid.ToString("N") + ".XML");
            m_ImageFilePath = Path.Combine(BasePath, MyGuid.ToString("N") + ".IMG");
        }

        public string XmlFilePath
        {
            get
            {
                return m_XmlFilePath;
            }
        }

        public string ImageFilePath
        {
            get
            {
                return m_ImageFilePath;
            }
        }
    }
}
