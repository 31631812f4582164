/*
 * Wraps one XFileImporter in a COM-visible object: each property and each ImportPages overload
 * forwards to the importer, and the binarization mode is translated between two enums. The
 * constructor creates the importer without calling Initialize. InitializeGlobalInstance or
 * InitializeGlobalIntance calls Initialize with Globals.mController, and the null-checked branches
 * in the other members run only when Ext is null.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;
using Zendelor.DCore.Interop;
using Zendelor.Import.Interop;
using BRAROZO.X4D.Import.Common;
using BRAROZO.X4D.Import.XImportExtension;

namespace Zendelor.Import.Interop
{
    /// <summary>
    /// AutoDual gives COM clients a dual interface built from the public members, and
    /// MarshalByRefObject makes callers in other AppDomains reach this instance through a proxy.
    /// </summary>
    [Serializable]
    [System.Runtime.InteropServices.ComVisible(true)]
    [ClassInterface(ClassInterfaceType.AutoDual)]
    public class Extensions : MarshalByRefObject
    {
        BRAROZO.X4D.Import.XImportExtension.XFileImporter Ext = null;
        public Extensions()
        {
            if (Ext == null)
            {
                Ext = new XFileImporter();
            }
        }

        private bool TextLicensed
        {
            get
            {
                return true;
            }
        }

        [System.Runtime.InteropServices.ComVisible(true)]
        public BinarizationModes Binarization 
        { 
            get 
            { 
                if (Ext == null)
                {
                    Ext = new XFileImporter();
                    Ext.Initialize(Globals.mController);
                }
                // The numbering differs: eXBinMode has Simple 1 and Extended 2, while
                // BinarizationModes has Simple 0 and Extended 1, so a switch is used instead of a
                // cast. Extended (2) reads as Extended (1), and any other importer value reads as
                // Simple.
                switch(Ext.BinMode)
                {
                case eXBinMode.Simple:
                    return BinarizationModes.Simple;
                case eXBinMode.Extended:
                    return BinarizationModes.Extended;
                default:
                    return BinarizationModes.Simple;
                }
            }
            set 
            {
                if (Ext == null)
                {
                    Ext = new XFileImporter();
                    Ext.Initialize(Globals.mController);
                }
                // A value other than the two named modes leaves the importer's mode unchanged.
                switch(value)
                {
                case BinarizationModes.Simple:
                    Ext.BinMode = eXBinMode.Simple;
                    break;
                case BinarizationModes.Extended:
                    Ext.BinMode = eXBinMode.Extended;
                    break;
                }
            }
        }
        [System.Runtime.InteropServices.ComVisible(true)]
        public bool ExtractSourceText
        {
            get 
            {
                if(Ext == null)
                {
                    Ext = new XFileImporter();
                    Ext.Initialize(Globals.mController);
                }
                return Ext.ExtractText;
            }
            set 
            {
                if (Ext == null)
                {
                    Ext = new XFileImporter();
                    Ext.Initialize(Globals.mController);
                }
                // False is always written first and true only when value is true, so the net
                // result equals value.
                Ext.ExtractText = false;
                if (!value)
                    return;
                Ext.ExtractText = true;
            }
        }
        [System.Runtime.InteropServices.ComVisible(true)]
        public bool UseVariablePDFFormat
        {
            get 
            {
                if(Ext == null)
                {
                    Ext = new XFileImporter();
                    Ext.Initialize(Globals.mController);
                }
                return Ext.VariablePDFFormat; 
            }
            set 
            {
                if (Ext == null)
                {
                    Ext = new XFileImporter();
                    Ext.Initialize(Globals.mController);
                }
                Ext.VariablePDFFormat = value; 
            }
        }
        [System.Runtime.InteropServices.ComVisible(true)]
        public int JPEGQuality
        {
            get 
            {
                if (Ext == null)
                {
                    Ext = new XFileImporter();
                    Ext.Initialize(Globals.mController);
                }
                return Ext.JPEGQuality; 
            }
            set 
            { 
                if (Ext == null)
                {
                    Ext = new XFileImporter();
                    Ext.Initialize(Globals.mController);
                }
                Ext.JPEGQuality = value; 
            }
        }
        /// <summary>
        /// Each overload passes a byte buffer, a stream or a path, along with FileType, superdoc
        /// and Append, unchanged to the matching importer overload.
        /// </summary>
        [System.Runtime.InteropServices.ComVisible(true)]
        public void ImportPages(byte[] buffer, XFileTypes FileType, SuperDoc superdoc, bool Append)
        {
            if (Ext == null)
            {
                Ext = new XFileImporter();
                Ext.Initialize(Globals.mController);
            }
            Ext.ImportPages(buffer,FileType,superdoc,Append);
        }
        [System.Runtime.InteropServices.ComVisible(true)]
        public void ImportPages(System.IO.Stream stream, XFileTypes FileType, SuperDoc superdoc, bool Append)
        {
            if (Ext == null)
            {
                Ext = new XFileImporter();
                Ext.Initialize(Globals.mController);
            }
            Ext.ImportPages(stream, FileType, superdoc, Append);
        }

        [System.Runtime.InteropServices.ComVisible(true)]
        public void ImportPages(string Fullpath, XFileTypes FileType, SuperDoc superdoc, bool Append)
        {
            if (Ext == null)
            {
                Ext = new XFileImporter();
                Ext.Initialize(Globals.mController);
            }
            Ext.ImportPages(Fullpath, FileType, superdoc, Append);            
        }

        /// <summary>
        /// Hidden from COM; the next method makes the same call under the class's default
        /// visibility, and each call runs Initialize again.
        /// </summary>
        [System.Runtime.InteropServices.ComVisible(false)]
        public void InitializeGlobalInstance()
        {
            Ext.Initialize(Globals.mController);
        }

        public void InitializeGlobalIntance()
        {
            Ext.Initialize(Globals.mController);            
        }

        /// <summary>
        /// Nested in Extensions, so it is used as Extensions.BinarizationModes; its values start at
        /// 0, unlike eXBinMode.
        /// </summary>
        [System.Serializable]
        [System.Runtime.InteropServices.Guid("C6BE9494-F299-40FB-8649-3DDA652F120C")]
        [System.Runtime.InteropServices.ComVisible(true)]        
        public enum BinarizationModes
        {
            Simple = 0,
            Extended = 1
        };
    }
}
