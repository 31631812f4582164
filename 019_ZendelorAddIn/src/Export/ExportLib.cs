/*
 * Wraps the interop objects of an export library in managed classes that are CLS-compliant and
 * hidden from COM. Each wrapper keeps one interop reference in an internal field and forwards
 * every property and call to it unchanged, adding no validation, caching or state of its own.
 * Image is the entry point: each of its getters reads a sub-object from the interop Image and
 * builds a fresh wrapper around it on every access, returning null when the interop side has none.
 * Settings written through any wrapper land on the interop object it holds.
 */
using System;
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.Export
{
    /// <summary>
    /// wrapper class for export-command-interface
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public class Image
    {
        /// <summary>
        /// Interop object that every member of Image forwards to. It is internal so other code in
        /// the assembly can unwrap it, and it is never checked for null, so an Image built around
        /// null throws NullReferenceException on the first property read.
        /// </summary>
        internal Zendelor.Export.Interop.Image m_InternalCOMObject;

        /// <summary>
        /// constructor wrapper for ExportLib.Image for command-interface
        /// </summary>
        /// <param name="value">reference to command-interface</param>
        [CLSCompliant(false)]
        public Image(Zendelor.Export.Interop.Image value)
        {
            // Stores the interface reference as given; only the reference is assigned, nothing is
            // validated.
            m_InternalCOMObject = value;
        }

        /// <summary>
        /// constructor wrapper for ExportLib.Image for command-implementation
        /// </summary>
        /// <param name="value">reference to command-implementation</param>
        [CLSCompliant(false)]
        public Image(Zendelor.Export.Interop.ImageClass value)
        {
            // The coclass overload stores into the same interface-typed field, so both
            // constructors produce wrappers that behave identically.
            m_InternalCOMObject = value;
        }

        /// <summary>
        /// Reads the interop Info property twice, once for the null check and once to wrap it, so
        /// each access makes two interop calls. Every access returns a new InfoFunctions, so two
        /// reads are never the same object.
        /// </summary>
        public Zendelor.AddIn.Export.InfoFunctions Info
        {
            get
            {
                if (m_InternalCOMObject.Info == null)
                    return null;

                return new Zendelor.AddIn.Export.InfoFunctions(m_InternalCOMObject.Info);
            }
        }

        /// <summary>
        /// Same check-then-wrap pattern as Info: null from the interop side becomes null here,
        /// anything else a new PrinterFunctions.
        /// </summary>
        public Zendelor.AddIn.Export.PrinterFunctions Printer
        {
            get
            {
                if (m_InternalCOMObject.Printer == null)
                    return null;

                return new Zendelor.AddIn.Export.PrinterFunctions(m_InternalCOMObject.Printer);
            }
        }

        /// <summary>
        /// The returned PDFProperties exposes its resolutions as int, while BitmapFunctions uses
        /// short for its own resolutions.
        /// </summary>
        public Zendelor.AddIn.Export.PDFProperties PDF
        {
            get
            {
                if (m_InternalCOMObject.PDF == null)
                    return null;

                return new Zendelor.AddIn.Export.PDFProperties(m_InternalCOMObject.PDF);
            }
        }

        /// <summary>
        /// Same check-then-wrap pattern; a caller that sets several bitmap values can keep one
        /// BitmapFunctions instead of reading Bitmap again for each one.
        /// </summary>
        public Zendelor.AddIn.Export.BitmapFunctions Bitmap
        {
            get
            {
                if (m_InternalCOMObject.Bitmap == null)
                    return null;

                return new Zendelor.AddIn.Export.BitmapFunctions(m_InternalCOMObject.Bitmap);
            }
        }

        /// <summary>
        /// Wraps the object used for loading and saving; null from the interop File property is
        /// returned as null.
        /// </summary>
        public Zendelor.AddIn.Export.FileFunctions File
        {
            get
            {
                if (m_InternalCOMObject.File == null)
                    return null;

                return new Zendelor.AddIn.Export.FileFunctions(m_InternalCOMObject.File);
            }
        }
    }

    /// <summary>
    /// wrapper class for export-command-interface
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public class BitmapFunctions
    {
        /// <summary>
        /// Interop bitmap object; all size, resolution and rotation calls go straight to it.
        /// </summary>
        internal Zendelor.Export.Interop.BitmapFunctions m_InternalCOMObject;

        /// <summary>
        /// constructor wrapper for ExportLib.BitmapFunctions for command-interface
        /// </summary>
        /// <param name="value">reference to command-interface</param>
        [CLSCompliant(false)]
        public BitmapFunctions(Zendelor.Export.Interop.BitmapFunctions value)
        {
           m_InternalCOMObject = value;
        }

        /// <summary>
        /// constructor wrapper for ExportLib.BitmapFunctions for command-implementation
        /// </summary>
        /// <param name="value">reference to command-implementation</param>
        [CLSCompliant(false)]
        public BitmapFunctions(Zendelor.Export.Interop.BitmapFunctionsClass value)
        {
           m_InternalCOMObject = value;
        }

        /// <summary>
        /// Plain int pass-through; the wrapper adds no range check, so any limits come only from
        /// the interop object.
        /// </summary>
        public int Size
        {
            get
            {
                return m_InternalCOMObject.Size;
            }
            set
            {
                m_InternalCOMObject.Size = value;
            }
        }

        /// <summary>
        /// Resolutions here are short, so values are limited to -32768 through 32767 before they
        /// reach the interop object.
        /// </summary>
        public short XResolution
        {
            get
            {
                return m_InternalCOMObject.XResolution;
            }
            set
            {
                m_InternalCOMObject.XResolution = value;
            }
        }

        public short YResolution
        {
            get
            {
                return m_InternalCOMObject.YResolution;
            }
            set
            {
                m_InternalCOMObject.YResolution = value;
            }
        }

        /// <summary>
        /// Width and Height are floats forwarded unchanged in both directions.
        /// </summary>
        public float Width
        {
            get
            {
                return m_InternalCOMObject.Width;
            }
            set
            {
                m_InternalCOMObject.Width = value;
            }
        }

        public float Height
        {
            get
            {
                return m_InternalCOMObject.Height;
            }
            set
            {
                m_InternalCOMObject.Height = value;
            }
        }
        #region Functions

        /// <summary>
        /// Passes the degree value through untouched and returns the interop short result as is;
        /// the wrapper does not interpret it.
        /// </summary>
        public short Rotate(int iDegree)
        {
            return m_InternalCOMObject.Rotate(iDegree);
        }
        #endregion
    }

    /// <summary>
    /// wrapper class for export-command-interface
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public class FileFunctions
    {
        /// <summary>
        /// Interop file object used by every load and save method below.
        /// </summary>
        internal Zendelor.Export.Interop.FileFunctions m_InternalCOMObject;

        /// <summary>
        /// constructor wrapper for ExportLib.FileFunctions for command-interface
        /// </summary>
        /// <param name="value">reference to command-interface</param>
        [CLSCompliant(false)]
        public FileFunctions(Zendelor.Export.Interop.FileFunctions value)
        {
            m_InternalCOMObject = value;
        }

        /// <summary>
        /// constructor wrapper for ExportLib.FileFunctions for command-implementation
        /// </summary>
        /// <param name="value">reference to command-implementation</param>
        [CLSCompliant(false)]
        public FileFunctions(Zendelor.Export.Interop.FileFunctionsClass value)
        {
            m_InternalCOMObject = value;
        }

        #region Functions

        /// <summary>
        /// Parameters marked Optional may be omitted by C# callers: iBitsPerPixel and bLoadAppend
        /// then get their type defaults, 0 and false, while lPage and lPages take the stated
        /// defaults 0 and -1. So LoadFromArray(buf) forwards (buf, 0, 0, -1, false).
        /// </summary>
        public short LoadFromArray(byte[] vBuffer, [Optional] short iBitsPerPixel, [Optional, DefaultParameterValue(0)] Int32 lPage, [Optional, DefaultParameterValue(-1)] Int32 lPages, [Optional] bool bLoadAppend)
        {
            return m_InternalCOMObject.LoadFromArray(vBuffer, iBitsPerPixel, lPage, lPages, bLoadAppend);
        }

        /// <summary>
        /// Same defaults as LoadFromArray; for example LoadFromFile(name, lPage: 2) forwards (name,
        /// 0, 2, -1, false).
        /// </summary>
        public short LoadFromFile(string sFileName, [Optional] short iBitsPerPixel, [Optional, DefaultParameterValue(0)] Int32 lPage, [Optional, DefaultParameterValue(-1)] Int32 lPages, [Optional] bool bLoadAppend)
        {
            return m_InternalCOMObject.LoadFromFile(sFileName, iBitsPerPixel, lPage, lPages, bLoadAppend);
        }

        /// <summary>
        /// Both flags are false when omitted.
        /// </summary>
        public short SaveAsPDFFile(string sFileName, [Optional] bool bLowMemUsage, [Optional] bool bUseDPI)
        {
            return m_InternalCOMObject.SaveAsPDFFile(sFileName, bLowMemUsage, bUseDPI);
        }

        public byte[] SaveAsPDFArray([Optional] bool bLowMemUsage, [Optional] bool bUseDPI)
        {
            // The interop result is cast to byte[]; a null result stays null, and a result of any
            // other type throws InvalidCastException here rather than later in the caller.
            return (byte[])m_InternalCOMObject.SaveAsPDFArray(bLowMemUsage, bUseDPI);
        }

        /// <summary>
        /// Each format has a File variant that returns the interop short result and an Array
        /// variant that returns the bytes instead.
        /// </summary>
        public short SaveAsGroup4TiffFile(string sFileName)
        {
            return m_InternalCOMObject.SaveAsGroup4TiffFile(sFileName);
        }

        public byte[] SaveAsGroup4TiffArray()
        {
            // Same cast rule as SaveAsPDFArray: null passes through, any other non-array type
            // throws.
            return (byte[])m_InternalCOMObject.SaveAsGroup4TiffArray();
        }

        public short SaveAsJPEGTiffFile(string sFileName)
        {
            return m_InternalCOMObject.SaveAsJPEGTiffFile(sFileName);
        }

        public byte[] SaveAsJPEGTiffArray()
        {
            return (byte[])m_InternalCOMObject.SaveAsJPEGTiffArray();
        }

        public short SaveAsJPEGFile(string sFileName)
        {
            return m_InternalCOMObject.SaveAsJPEGFile(sFileName);
        }

        public byte[] SaveAsJPEGArray()
        {
            return (byte[])m_InternalCOMObject.SaveAsJPEGArray();
        }

        public short SaveAsTIFFFile(string sFileName)
        {
            return m_InternalCOMObject.SaveAsTIFFFile(sFileName);
        }

        public byte[] SaveAsTIFFArray()
        {
            return (byte[])m_InternalCOMObject.SaveAsTIFFArray();
        }
        #endregion
    }

    /// <summary>
    /// wrapper class for export-command-interface
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public class InfoFunctions
    {
        /// <summary>
        /// Interop info object holding the two values below.
        /// </summary>
        internal Zendelor.Export.Interop.InfoFunctions m_InternalCOMObject;

        /// <summary>
        /// constructor wrapper for ExportLib.InfoFunctions for command-interface
        /// </summary>
        /// <param name="value">reference to command-interface</param>
        [CLSCompliant(false)]
        public InfoFunctions(Zendelor.Export.Interop.InfoFunctions value)
        {
            m_InternalCOMObject = value;
        }

        /// <summary>
        /// constructor wrapper for ExportLib.InfoFunctions for command-implementation
        /// </summary>
        /// <param name="value">reference to command-implementation</param>
        [CLSCompliant(false)]
        public InfoFunctions(Zendelor.Export.Interop.InfoFunctionsClass value)
        {
            m_InternalCOMObject = value;
        }

        /// <summary>
        /// InfoBits and InfoFormat are short pass-throughs with no caching, so each read goes to
        /// the interop object again.
        /// </summary>
        public short InfoBits
        {
            get
            {
                return m_InternalCOMObject.InfoBits;
            }
            set
            {
                m_InternalCOMObject.InfoBits = value;
            }
        }

        public short InfoFormat
        {
            get
            {
                return m_InternalCOMObject.InfoFormat;
            }
            set
            {
                m_InternalCOMObject.InfoFormat = value;
            }
        }
    }

    /// <summary>
    /// wrapper class for export-command-interface
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public class PDFProperties
    {
        /// <summary>
        /// Interop PDF settings object; its resolutions are read and written directly.
        /// </summary>
        internal Zendelor.Export.Interop.PDFProperties m_InternalCOMObject;

        /// <summary>
        /// constructor wrapper for ExportLib.PDFProperties for command-interface
        /// </summary>
        /// <param name="value">reference to command-interface</param>
        [CLSCompliant(false)]
        public PDFProperties(Zendelor.Export.Interop.PDFProperties value)
        {
            m_InternalCOMObject = value;
        }

        /// <summary>
        /// constructor wrapper for ExportLib.PDFProperties for command-implementation
        /// </summary>
        /// <param name="value">reference to command-implementation</param>
        [CLSCompliant(false)]
        public PDFProperties(Zendelor.Export.Interop.PDFPropertiesClass value)
        {
            m_InternalCOMObject = value;
        }
        /// <summary>
        /// int resolution, forwarded unchanged in both directions with no range check.
        /// </summary>
        public int XResolution
        {
            get
            {
                return m_InternalCOMObject.XResolution;
            }
            set
            {
                m_InternalCOMObject.XResolution = value;
            }
        }

        public int YResolution
        {
            get
            {
                return m_InternalCOMObject.YResolution;
            }
            set
            {
                m_InternalCOMObject.YResolution = value;
            }
        }
    }

    /// <summary>
    /// wrapper class for export-command-interface
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public class PrinterFunctions
    {
        /// <summary>
        /// Interop printer object; the wrapper keeps no device handle or print state of its own.
        /// </summary>
        internal Zendelor.Export.Interop.PrinterFunctions m_InternalCOMObject;

        /// <summary>
        /// constructor wrapper for ExportLib.PrinterFunctions for command-interface
        /// </summary>
        /// <param name="value">reference to command-interface</param>
        [CLSCompliant(false)]
        public PrinterFunctions(Zendelor.Export.Interop.PrinterFunctions value)
        {
            m_InternalCOMObject = value;
        }

        /// <summary>
        /// constructor wrapper for ExportLib.PrinterFunctions for command-implementation
        /// </summary>
        /// <param name="value">reference to command-implementation</param>
        [CLSCompliant(false)]
        public PrinterFunctions(Zendelor.Export.Interop.PrinterFunctionsClass value)
        {
            m_InternalCOMObject = value;
        }
        #region Functions

        /// <summary>
        /// Forwards the position and size; this call returns nothing, so there is no result to
        /// check.
        /// </summary>
        public void PrintImage(float fLeft, float fTop, float fWidth, float fHeight)
        {
            m_InternalCOMObject.PrintImage(fLeft, fTop, fWidth, fHeight);
        }

        /// <summary>
        /// Forwards hDC and the rectangle unchanged and returns the interop short result as is.
        /// </summary>
        public short Render(Int32 hDC, float fLeft, float fTop, float fWidth, float fHeight)
        {
            return m_InternalCOMObject.Render(hDC, fLeft, fTop, fWidth, fHeight);
        }

        /// <summary>
        /// Returns the interop Int32 result unchanged; since the wrapper stores nothing, any value
        /// needed later must be kept by the caller.
        /// </summary>
        public Int32 PrintStart()
        {
            return m_InternalCOMObject.PrintStart();
        }

        /// <summary>
        /// Forwards the given handle; nothing here checks where it came from.
        /// </summary>
        public void PrintEnd(Int32 hDC)
        {
            m_InternalCOMObject.PrintEnd(hDC);
        }
        #endregion
    }
}
