/*
 * Exposes to COM a file-search surface of attributes, filter, folder, reset and find-next, and
 * every one of these members throws NotSupportedException, so any call from a client fails.
 */
using System;
using System.Runtime.InteropServices;
using System.IO;
using Zendelor.Scripting.Interop;

namespace Zendelor.Import.Interop
{
    [Serializable]
    [System.Runtime.InteropServices.ComVisible(true)]			
    [ClassInterface(ClassInterfaceType.AutoDual)]
    public class FileFinder
    {        
        /// <summary>
        /// Its type comes from Zendelor.Scripting.Interop; both accessors throw before any value is
        /// read or stored.
        /// </summary>
        [System.Runtime.InteropServices.ComVisible(true)]
        public __MIDL___MIDL_itf_scrrun_0000_0001 Attributes
        {
            get
            {
                throw new System.NotSupportedException();
            }
            set
            {
                throw new System.NotSupportedException();
            }
        }
        [System.Runtime.InteropServices.ComVisible(true)]
        public string Filter
        {
            get
            {
                throw new System.NotSupportedException();
            }
            set
            {
                throw new System.NotSupportedException();
            }
        }
        [System.Runtime.InteropServices.ComVisible(true)]
        public FileInfo FindNextFile()
        {
            throw new System.NotSupportedException();
        }
        [System.Runtime.InteropServices.ComVisible(true)]
        public void Reset()
        {
            throw new System.NotSupportedException();
        }
        /// <summary>
        /// Under AutoDual, COM clients see this member with its lowercase name.
        /// </summary>
        [System.Runtime.InteropServices.ComVisible(true)]
        public string folder
        {
            get
            {
                throw new System.NotSupportedException();
            }
            set
            {
                throw new System.NotSupportedException();
            }
        }
    }
}
