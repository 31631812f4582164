// Stand-in part of the import component's script-object interop (Zendelor.Import.Interop): the X4D 3.x import
// script functions that the add-in wrappers of 019_ZendelorAddIn forward to. The 4.0 platform has no runtime for
// them (the wrappers say so), so the functions report that; the object structure and plain values are kept.
using System;

namespace Zendelor.Import.Interop
{
    /// <summary>
    /// Builds the exception that every throwing member below raises, so all of them fail with the
    /// same NotSupportedException type.
    /// </summary>
    internal static class Script3x
    {
        /// <summary>
        /// Returns the exception instead of throwing it, so call sites write throw
        /// Script3x.NoRuntime(...) and a method with a return type needs no return statement. The
        /// message starts with the given name, for example "List.AddItem: X4D 3.x import script
        /// function; ...".
        /// </summary>
        internal static Exception NoRuntime(string name)
        {
            return new NotSupportedException(name + ": X4D 3.x import script function; this platform has no runtime code for it.");
        }
    }

    public partial class List
    {
        /// <summary>
        /// Each of the seven List members throws at once, before looking at any argument.
        /// </summary>
        public dynamic AddItem(object Action, object State, object sParam1, object sParam2, object lParam1, object lParam2, object Description, object ClientID) { throw Script3x.NoRuntime("List.AddItem"); }
        public void SetValues(object RowId, object State, object Action, object sParam1, object sParam2, object lParam1, object lParam2, object Description, object ClientID) { throw Script3x.NoRuntime("List.SetValues"); }
        public void DeleteItem(object RowId) { throw Script3x.NoRuntime("List.DeleteItem"); }
        public void SetValue(object RowId, object eParamName, object eParamValue) { throw Script3x.NoRuntime("List.SetValue"); }
        public dynamic GetValue(object RowId, object eParamName) { throw Script3x.NoRuntime("List.GetValue"); }
        public dynamic Find(object Filter) { throw Script3x.NoRuntime("List.Find"); }
        public dynamic GetListCount(object ClientID) { throw Script3x.NoRuntime("List.GetListCount"); }
    }

    public partial class Utils
    {
        public dynamic GetImageFormatInfo(string FileName) { throw Script3x.NoRuntime("Utils.GetImageFormatInfo"); }
        /// <summary>
        /// Forwards to GetImgPageCount, which opens the file with System.Drawing and counts the
        /// frames of its first frame dimension; the int comes back as dynamic.
        /// </summary>
        public dynamic GetImagePageCount(string FileName) { return GetImgPageCount(FileName); }
        /// <summary>
        /// Both INI functions throw without touching the file.
        /// </summary>
        public dynamic GetIniString(object Section, object key, object DEFAULT, object INIFile) { throw Script3x.NoRuntime("Utils.GetIniString"); }
        public dynamic WriteIniString(object Section, object key, object Value, object INIFile) { throw Script3x.NoRuntime("Utils.WriteIniString"); }
    }

    public partial class Image
    {
        /// <summary>
        /// Each sub-object is created once with its Image, and these properties have no setter, so
        /// every read returns the same instance.
        /// </summary>
        public InfoFunctions Info { get; } = new InfoFunctions();
        public PrinterFunctions Printer { get; } = new PrinterFunctions();
        public PDFProperties PDF { get; } = new PDFProperties();
        public BitmapFunctions Bitmap { get; } = new BitmapFunctions();
        public FileFunctions File { get; } = new FileFunctions();
    }

    public partial class BitmapFunctions
    {
        /// <summary>
        /// These are plain stored values: a value that is set is read back as is, and Rotate below
        /// does not use them.
        /// </summary>
        public dynamic Size { get; set; }
        public dynamic XResolution { get; set; }
        public dynamic YResolution { get; set; }
        public dynamic Width { get; set; }
        public dynamic Height { get; set; }
        public dynamic Rotate(object iDegree) { throw Script3x.NoRuntime("Bitmap.Rotate"); }
    }

    public partial class FileFunctions
    {
        /// <summary>
        /// All twelve file functions throw.
        /// </summary>
        public dynamic LoadFromArray(object vBuffer, object iBitsPerPixel, object lPage, object lPages, object bLoadAppend) { throw Script3x.NoRuntime("File.LoadFromArray"); }
        public dynamic LoadFromFile(object sFileName, object iBitsPerPixel, object lPage, object lPages, object bLoadAppend) { throw Script3x.NoRuntime("File.LoadFromFile"); }
        public dynamic SaveAsPDFFile(object sFileName, object bLowMemUsage, object bUseDPI) { throw Script3x.NoRuntime("File.SaveAsPDFFile"); }
        public dynamic SaveAsPDFArray(object bLowMemUsage, object bUseDPI) { throw Script3x.NoRuntime("File.SaveAsPDFArray"); }
        public dynamic SaveAsGroup4TiffFile(object sFileName) { throw Script3x.NoRuntime("File.SaveAsGroup4TiffFile"); }
        public dynamic SaveAsGroup4TiffArray() { throw Script3x.NoRuntime("File.SaveAsGroup4TiffArray"); }
        public dynamic SaveAsJPEGTiffFile(object sFileName) { throw Script3x.NoRuntime("File.SaveAsJPEGTiffFile"); }
        public dynamic SaveAsJPEGTiffArray() { throw Script3x.NoRuntime("File.SaveAsJPEGTiffArray"); }
        public dynamic SaveAsJPEGFile(object sFileName) { throw Script3x.NoRuntime("File.SaveAsJPEGFile"); }
        public dynamic SaveAsJPEGArray() { throw Script3x.NoRuntime("File.SaveAsJPEGArray"); }
        public dynamic SaveAsTIFFFile(object sFileName) { throw Script3x.NoRuntime("File.SaveAsTIFFFile"); }
        public dynamic SaveAsTIFFArray() { throw Script3x.NoRuntime("File.SaveAsTIFFArray"); }
    }

    public partial class PrinterFunctions
    {
        /// <summary>
        /// All four printer functions throw, including PrintEnd, which returns nothing.
        /// </summary>
        public void PrintImage(object fLeft, object fTop, object fWidth, object fHeight) { throw Script3x.NoRuntime("Printer.PrintImage"); }
        public dynamic Render(object hDC, object fLeft, object fTop, object fWidth, object fHeight) { throw Script3x.NoRuntime("Printer.Render"); }
        public dynamic PrintStart() { throw Script3x.NoRuntime("Printer.PrintStart"); }
        public void PrintEnd(object hDC) { throw Script3x.NoRuntime("Printer.PrintEnd"); }
    }

    public partial class Import
    {
        /// <summary>
        /// Created once per Import, so every read of GlobalVariables gives the same object.
        /// </summary>
        public GlobalVariables GlobalVariables { get; } = new GlobalVariables();
        /// <summary>
        /// Read on each call from the application domain the call runs in, so an add-in loaded into
        /// its own domain may see a different base directory than the worker does.
        /// </summary>
        public string AppPath { get { return AppDomain.CurrentDomain.BaseDirectory; } }
        /// <summary>
        /// Three plain stored values with no behaviour attached in this class.
        /// </summary>
        public dynamic RetryCounter { get; set; }
        public dynamic RetryDelay { get; set; }
        public dynamic TimerState { get; set; }
        /// <summary>
        /// Environment.UserInteractive is false when the process runs as a Windows service or
        /// without a desktop.
        /// </summary>
        public bool HasGUI() { return Environment.UserInteractive; }
        /// <summary>
        /// Throws, so this method never hands out a List.
        /// </summary>
        public List GetCustomList(object Name, object bGlobal) { throw Script3x.NoRuntime("Import.GetCustomList"); }
        /// <summary>
        /// Each call makes a new Image of this namespace, which is not the bitmap helper class
        /// Image of XImportExtension.
        /// </summary>
        public Image CreateImageControl() { return new Image(); }
    }
}
