namespace Zendelor.BlankPageDetection
{
    using System;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Image part of a blank page definition
    /// </summary>
    [ComVisible(false)]
    [System.Serializable]
    public class BlankPageImage
    {
        ////////////////////////////////////////////////////////////////////////
        // Private member variables
        ////////////////////////////////////////////////////////////////////////
        
        private string _fileName = "";
        private int _id = -1;

        // Marks an invalidated entry
        private bool _deleted = false;

        ////////////////////////////////////////////////////////////////////////
        // Public properties
        ////////////////////////////////////////////////////////////////////////

        public string fileName
        {
            set
            {
                _fileName = value;
            }
            get
            {
                return _fileName;
            }
        }

        // Id of typ int maps to BlankPagePar
        public int id
        {
            set
            {
                _id = value;
            }
            get
            {
                return _id;
            }
        }

        // Marks an invalidated entry
        public bool deleted
        {
            set
            {
                _deleted = value;
            }
            get
            {
                return _deleted;
            }
        }
    }
}
