using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DRID
  {
    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public partial class StringDictionary : System.Collections.IEnumerable
    {
      internal Zendelor.DRID.Interop.IStringDictionary m_InternalCOMObject;
      /// <summary>
      /// Created once per dictionary so ItemExists always returns the same indexer object.
      /// </summary>
      internal ItemExistsIndexer m_ItemExistsIndexer;

      [CLSCompliant(false)]
      public StringDictionary(Zendelor.DRID.Interop.IStringDictionary value)
      {
        m_InternalCOMObject = value;
        
        // Passing this lets the indexer reach the engine dictionary without holding its own
        // reference.
        m_ItemExistsIndexer = new ItemExistsIndexer(this);
        
      }

      public System.String this[System.String Name]
      {
        get {
          return m_InternalCOMObject.get_Item(Name);
        }
        set {
          m_InternalCOMObject.set_Item(Name, value);
        }
      }

      public System.Int32 Count
      {
        get {
          return m_InternalCOMObject.Count;
        }
      }
      
      public ItemExistsIndexer ItemExists
      {
        get {
          return m_ItemExistsIndexer;
        }
      }
      
      public System.String[] Keys
      {
        get {
          return m_InternalCOMObject.Keys;
        }
      }
      
      public System.String[] Values
      {
        get {
          return m_InternalCOMObject.Values;
        }
      }
      
      /// <summary>
      /// Exists only so scripts can write ItemExists[name], an indexed property form C# cannot
      /// declare directly on the owner.
      /// </summary>
      public class ItemExistsIndexer
      {
      private 
        StringDictionary m_Owner;

      public
        ItemExistsIndexer(StringDictionary Owner)
        {
          this.m_Owner = Owner;
        }
        public System.Boolean this[System.String Name]
        {
          get {
            // Asks the engine on every access; no result is cached.
            return m_Owner.m_InternalCOMObject.get_ItemExists(Name);
          }
        }
      }
      
      public new System.Collections.IEnumerator GetEnumerator()
      {
        return new StringDictionaryEnumerator(m_InternalCOMObject.GetEnumerator());
      }

      
      public void Clear()
      {
        m_InternalCOMObject.Clear();
      }
      
      public void Add(System.String Key, System.String Value)
      {
        m_InternalCOMObject.Add(Key, Value);
      }
      
      public void Remove(System.String Key)
      {
        m_InternalCOMObject.Remove(Key);
      }
    }
  }
namespace Zendelor.AddIn.DRID
  {
    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public partial class KeyValueStringPair
    {
      internal Zendelor.DRID.Interop.IKeyValueStringPair m_InternalCOMObject;

      [CLSCompliant(false)]
      public KeyValueStringPair(Zendelor.DRID.Interop.IKeyValueStringPair value)
      {
        m_InternalCOMObject = value;
      }

      public System.String Key
      {
        get {
          return m_InternalCOMObject.Key;
        }
      }
      
      public System.String Value
      {
        get {
          return m_InternalCOMObject.Value;
        }
      }
      


    }
  }
namespace Zendelor.AddIn.Import
  {
    [Obsolete("This method is only presented to edit X4D 3.x import configurations on X4D 4.0 systems.\r\nThe X4D 4.0 platform does not contain runtime code for this function. \r\nUse channel configuration instead.")]
    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public partial class GlobalVariables
    {
      internal Zendelor.Import.Interop.GlobalVariables m_InternalCOMObject;

      [CLSCompliant(false)]
      public GlobalVariables(Zendelor.Import.Interop.GlobalVariables value)
      {
        m_InternalCOMObject = value;
      }

      
      
      public object GetValue(System.String sValueName)
      {
        return m_InternalCOMObject.GetValue(sValueName);
      }
      
      public void SetValue(System.String sValueName, object ValueContent)
      {
        // The value goes through the shared converter before reaching the engine, so only types it
        // allows are stored.
        m_InternalCOMObject.SetValue(sValueName, Zendelor.AddIn.Converter.EnsureAllowedObjectType(ValueContent));
      }
      public void RemoveValue(System.String sValueName)
      {
        m_InternalCOMObject.RemoveValue(sValueName);
      }
    }
  }
namespace Zendelor.AddIn.Import
  {
    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public partial class Import
    {
      internal Zendelor.Import.Interop.Import m_InternalCOMObject;

      [CLSCompliant(false)]
      public Import(Zendelor.Import.Interop.Import value)
      {
        m_InternalCOMObject = value;
      }

      
      [Obsolete("This method is only presented to edit X4D 3.x import configurations on X4D 4.0 systems.\r\nThe X4D 4.0 platform does not contain runtime code for this function. \r\nUse App.GetType().Assemply.CodeBase instead.")]
      public System.String AppPath
      {
        get {
          return m_InternalCOMObject.AppPath;
        }
      }
      
      public GlobalVariables GlobalVariables
      {
        get {
          // Each read makes a new wrapper and reads the engine property twice; a null engine
          // object gives null.
          if (
            m_InternalCOMObject.GlobalVariables == null)
            return null;
          return new GlobalVariables(m_InternalCOMObject.GlobalVariables);
        }
      }
      
#if IMPORTUTILS // the Import interop stand-in (044) has no Utils/DeleteBatch
      public Utils Utils
      {
        get {
          if (
            (object)(m_InternalCOMObject.Utils) == null)
            return null;
          return new Utils(m_InternalCOMObject.Utils);
        }
      }
      
#endif
      public Extensions Extensions
      {
        get {
          if (
            m_InternalCOMObject.Extensions == null)
            return null;
          return new Extensions(m_InternalCOMObject.Extensions);
        }
      }
      
      public Signal Signal
      {
        get {
          if (
            m_InternalCOMObject.Signal == null)
            return null;
          return new Signal(m_InternalCOMObject.Signal);
        }
      }
      
      public System.Int32 RetryCounter
      {
        get {
          return m_InternalCOMObject.RetryCounter;
        }
      }
      
      public System.Int32 RetryDelay
      {
        get {
          return m_InternalCOMObject.RetryDelay;
        }
      }
      
      public System.Boolean TimerState
      {
        get {
          return m_InternalCOMObject.TimerState;
        }
      }

      
      public System.Boolean HasGUI()
      {
        return m_InternalCOMObject.HasGUI();
      }
      
      public Zendelor.AddIn.DCore.SuperDoc CreateBatch()
      {
        Zendelor.DCore.Interop.SuperDoc batch = m_InternalCOMObject.CreateBatch();
        if (
          batch == null)
          return null;
        return new Zendelor.AddIn.DCore.SuperDoc(batch);
      }
      
      /// <summary>
      /// Optional arguments left out reach the engine as their type defaults.
      /// </summary>
      public void SendLogMessage(System.String sMessageText, [Optional] Zendelor.AddIn.DCore.ELogMsgCategory MsgCategory, [Optional] System.String sFunctionName)
      {
        m_InternalCOMObject.SendLogMessage(sMessageText, MsgCategory, sFunctionName);
      }
#if IMPORTUTILS // the Import interop stand-in (044) has no Utils/DeleteBatch
      public System.Boolean DeleteBatch()
      {
        return m_InternalCOMObject.DeleteBatch();
      }
#endif
      public System.Boolean CommitBatch()
      {
        return m_InternalCOMObject.CommitBatch();
      }
      
      public System.Boolean AssignBLOB(Zendelor.AddIn.DCore.SuperDoc doc, System.String PropName, System.String path, System.Int32 DataType, [Optional] System.Int16 Index)
      {
        // A null doc is passed as null; Index defaults to 0 when omitted.
        return m_InternalCOMObject.AssignBLOB((doc == null)? null: doc.m_InternalCOMObject, PropName, path, DataType, Index);
      }
      
      public List GetCustomList(System.String Name, System.Boolean bGlobal)
      {
        Zendelor.Import.Interop.List customList = m_InternalCOMObject.GetCustomList(Name, bGlobal);
        if (
          customList == null)
          return null;
        return new List(customList);
      }
      
      public Image CreateImageControl()
      {
        Zendelor.Import.Interop.Image created = m_InternalCOMObject.CreateImageControl();
        if (
          created == null)
          return null;
        return new Image(created);
      }
    }
  }
namespace Zendelor.AddIn.Import
  {
    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public partial class List
    {
      internal Zendelor.Import.Interop.List m_InternalCOMObject;

      [CLSCompliant(false)]
      public List(Zendelor.Import.Interop.List value)
      {
        m_InternalCOMObject = value;
      }

      
      
      /// <summary>
      /// Numeric parameters left out arrive as -1, string ones as null, all forwarded unchanged to
      /// the engine.
      /// </summary>
      public System.Int32 AddItem([Optional] [DefaultParameterValue(-1)] System.Int32 Action, [Optional] [DefaultParameterValue(-1)] System.Int32 State, [Optional] System.String sParam1, [Optional] System.String sParam2, [Optional] [DefaultParameterValue(-1)] System.Int32 lParam1, [Optional] [DefaultParameterValue(-1)] System.Int32 lParam2, [Optional] System.String Description, System.Int32 ClientId = -1)
      {
        return m_InternalCOMObject.AddItem(Action, State, sParam1, sParam2, lParam1, lParam2, Description, ClientId);
      }
      
      /// <summary>
      /// Same defaults as AddItem, but State comes before Action here, matching the engine call
      /// order.
      /// </summary>
      public void SetValues(System.Int32 RowId, [Optional] [DefaultParameterValue(-1)] System.Int32 State, [Optional] [DefaultParameterValue(-1)] System.Int32 Action, [Optional] System.String sParam1, [Optional] System.String sParam2, [Optional] [DefaultParameterValue(-1)] System.Int32 lParam1, [Optional] [DefaultParameterValue(-1)] System.Int32 lParam2, [Optional] System.String Description, System.Int32 ClientId = -1)
      {
        m_InternalCOMObject.SetValues(RowId, State, Action, sParam1, sParam2, lParam1, lParam2, Description, ClientId);
      }
      public void DeleteItem(System.Int32 RowId)
      {
        m_InternalCOMObject.DeleteItem(RowId);
      }
      public void SetValue(System.Int32 RowId, EFieldName eParamName, object eParamValue)
      {
        // The value is checked by the shared converter before the engine stores it.
        m_InternalCOMObject.SetValue(RowId, eParamName, Zendelor.AddIn.Converter.EnsureAllowedObjectType(eParamValue));
      }
      
      public object GetValue(System.Int32 RowId, EFieldName eParamName)
      {
        return m_InternalCOMObject.GetValue(RowId, eParamName);
      }
      
      public System.Int32[] Find(ImportFilterList Filter)
      {
        // The filter is converted to the engine form first, and the engine result is turned into
        // an int array by the converter; a null Filter throws here.
        return Zendelor.AddIn.Converter.ConvertVariantToIntArray(m_InternalCOMObject.Find(Filter.GetDCoreRepresentation()));;
      }
      
      public System.Int32 GetListCount(System.Int32 ClientId = -1)
      {
        return m_InternalCOMObject.GetListCount(ClientId);
      }
    }
  }
namespace Zendelor.AddIn.Import
  {
    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public partial class Signal
    {
      internal Zendelor.Import.Interop.Signal m_InternalCOMObject;

      [CLSCompliant(false)]
      public Signal(Zendelor.Import.Interop.Signal value)
      {
        m_InternalCOMObject = value;
      }

      public System.Int32 State
      {
        get {
          return m_InternalCOMObject.State;
        }
        set {
          m_InternalCOMObject.State = value;
        }
      }

      
      
      /// <summary>
      /// Omitted optional arguments become null or the enum default; the two long parameters
      /// default to -1.
      /// </summary>
      public System.Boolean SetValue([Optional] System.String BatchId, [Optional] EState State, [Optional] System.String sParam1, [Optional] System.String sParam2, System.Int32 lParam1 = -1, System.Int32 lParam2 = -1)
      {
        return m_InternalCOMObject.SetValue(BatchId, (BRAROZO.X4D.Import.Common.ESTATE)State, sParam1, sParam2, lParam1, lParam2);
      }
      
      public object GetValue(Zendelor.AddIn.Import.ESignalAttribute eAttribute)
      {
        return m_InternalCOMObject.GetValue((Zendelor.Import.Interop.ESIGNALATTRIBUTE)eAttribute);
      }
      public void Delete()
      {
        m_InternalCOMObject.Delete();
      }
    }
  }
namespace Zendelor.AddIn.Import
  {
    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public partial class Extensions
    {
      internal Zendelor.Import.Interop.Extensions m_InternalCOMObject;

      [CLSCompliant(false)]
      public Extensions(Zendelor.Import.Interop.Extensions value)
      {
        m_InternalCOMObject = value;
      }

      /// <summary>
      /// The engine property reads and writes this enum directly, so its values must match the
      /// engine ones.
      /// </summary>
      [System.Runtime.InteropServices.ComVisible(false)]
      public enum BinarizationModes
        {
          Simple = 0,
          Extended = 1
        }
      /// <summary>
      /// Flag values, one bit each, so several file types can be combined, for example FrontTIFF |
      /// RearTIFF gives 17.
      /// </summary>
      [System.Runtime.InteropServices.ComVisible(false)]
      public enum XFileTypes
        {
          FrontTIFF = 1,
          FrontEXTJPEG = 2,
          FrontEXTTIFF = 4,
          FrontJPEG = 8,
          RearTIFF = 16,
          RearEXTJPEG = 32,
          RearEXTTIFF = 64,
          RearJPEG = 128,
          FrontEXTRAW = 256,
          RearEXTRAW = 512
        }
      
      public System.Int32 JPEGQuality
      {
        get {
          return m_InternalCOMObject.JPEGQuality;
        }
        set {
          m_InternalCOMObject.JPEGQuality = value;
        }
      }
      
      public System.Boolean ExtractSourceText
      {
        get {
          return m_InternalCOMObject.ExtractSourceText;
        }
        set {
          m_InternalCOMObject.ExtractSourceText = value;
        }
      }
      
      public BinarizationModes Binarization
      {
        get {
          return (BinarizationModes)m_InternalCOMObject.Binarization;
        }
        set {
          m_InternalCOMObject.Binarization = (Zendelor.Import.Interop.Extensions.BinarizationModes)value;
        }
      }

      
      /// <summary>
      /// Three overloads take a path, a stream or a byte buffer; all pass a null superdoc as null
      /// and forward append unchanged.
      /// </summary>
      public void ImportPages(System.String Fullpath, XFileTypes FileTypes, Zendelor.AddIn.DCore.SuperDoc superdoc, System.Boolean append)
      {
        m_InternalCOMObject.ImportPages(Fullpath, (BRAROZO.X4D.Import.XImportExtension.XFileTypes)FileTypes, (superdoc == null)? null: superdoc.m_InternalCOMObject, append);
      }
      public void ImportPages(System.IO.Stream stream, XFileTypes FileTypes, Zendelor.AddIn.DCore.SuperDoc superdoc, System.Boolean append)
      {
        m_InternalCOMObject.ImportPages(stream, (BRAROZO.X4D.Import.XImportExtension.XFileTypes)FileTypes, (superdoc == null)? null: superdoc.m_InternalCOMObject, append);
      }
      public void ImportPages(System.Byte[] buffer, XFileTypes FileTypes, Zendelor.AddIn.DCore.SuperDoc superdoc, System.Boolean append)
      {
        m_InternalCOMObject.ImportPages(buffer, (BRAROZO.X4D.Import.XImportExtension.XFileTypes)FileTypes, (superdoc == null)? null: superdoc.m_InternalCOMObject, append);
      }

      /// <summary>
      /// Inverse view of ExtractSourceText over the same engine flag; setting true here sets that
      /// flag to false.
      /// </summary>
      public System.Boolean IgnoreSourceText
      {
        get {
          return !(m_InternalCOMObject.ExtractSourceText);
        }
        set {
          m_InternalCOMObject.ExtractSourceText = !(value);
        }
      }
    }
  }
namespace Zendelor.AddIn.Import
  {
    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public partial class Utils
    {
      internal Zendelor.Import.Interop.Utils m_InternalCOMObject;

      [CLSCompliant(false)]
      public Utils(Zendelor.Import.Interop.Utils value)
      {
        m_InternalCOMObject = value;
      }

      
      public System.Int32 GetImageFormatInfo(System.String FileName)
      {
        return m_InternalCOMObject.GetImageFormatInfo(FileName);
      }
      
      public System.Int16 GetImagePageCount(System.String FileName)
      {
        return m_InternalCOMObject.GetImagePageCount(FileName);
      }

      public System.String GetIniString(System.String Section, System.String key, System.String DEFAULT, System.String INIFile)
      {
        return m_InternalCOMObject.GetIniString(Section, key, DEFAULT, INIFile);
      }
      /// <summary>
      /// Returns whatever string the engine gives back from the write.
      /// </summary>
      public System.String WriteIniString(System.String Section, System.String key, System.String Value, System.String INIFile)
      {
        return m_InternalCOMObject.WriteIniString(Section, key, Value, INIFile);
      }
    }
  }
namespace Zendelor.AddIn.Import
  {
    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public partial class Image
    {
      internal Zendelor.Import.Interop.Image m_InternalCOMObject;

      [CLSCompliant(false)]
      public Image(Zendelor.Import.Interop.Image value)
      {
        m_InternalCOMObject = value;
      }

      
      /// <summary>
      /// Each sub-object property makes a fresh wrapper per read and returns null when the engine
      /// object is null.
      /// </summary>
      public InfoFunctions Info
      {
        get {
          if (
            m_InternalCOMObject.Info == null)
            return null;
          return new InfoFunctions(m_InternalCOMObject.Info);
        }
      }

      
#if IMPORTPRINTERPDF // PrinterFunctions and PDFProperties stand only in 019's Import/ImportInterfaces.cs, whose other classes this file builds
      public PrinterFunctions Printer
      {
        get {
          if (
            (object)(m_InternalCOMObject.Printer) == null)
            return null;
          return new PrinterFunctions(m_InternalCOMObject.Printer);
        }
      }

      
      public PDFProperties PDF
      {
        get {
          if (
            (object)(m_InternalCOMObject.PDF) == null)
            return null;
          return new PDFProperties(m_InternalCOMObject.PDF);
        }
      }
#endif
      
      public BitmapFunctions Bitmap
      {
        get {
          if (
            m_InternalCOMObject.Bitmap == null)
            return null;
          return new BitmapFunctions(m_InternalCOMObject.Bitmap);
        }
      }
      
      public FileFunctions File
      {
        get {
          if (
            m_InternalCOMObject.File == null)
            return null;
          return new FileFunctions(m_InternalCOMObject.File);
        }
      }
    }
  }
namespace Zendelor.AddIn.Import
  {
    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public partial class BitmapFunctions
    {
      internal Zendelor.Import.Interop.BitmapFunctions m_InternalCOMObject;

      [CLSCompliant(false)]
      public BitmapFunctions(Zendelor.Import.Interop.BitmapFunctions value)
      {
        m_InternalCOMObject = value;
      }

      public System.Int32 Size
      {
        get {
          return m_InternalCOMObject.Size;
        }
        set {
          m_InternalCOMObject.Size = value;
        }
      }

      public System.Int16 XResolution
      {
        get {
          return m_InternalCOMObject.XResolution;
        }
        set {
          m_InternalCOMObject.XResolution = value;
        }
      }

      public System.Int16 YResolution
      {
        get {
          return m_InternalCOMObject.YResolution;
        }
        set {
          m_InternalCOMObject.YResolution = value;
        }
      }

      public System.Single Width
      {
        get {
          return m_InternalCOMObject.Width;
        }
        set {
          m_InternalCOMObject.Width = value;
        }
      }

      public System.Single Height
      {
        get {
          return m_InternalCOMObject.Height;
        }
        set {
          m_InternalCOMObject.Height = value;
        }
      }

      
      public System.Int16 Rotate(System.Int32 iDegree)
      {
        return m_InternalCOMObject.Rotate(iDegree);
      }
    }
  }
namespace Zendelor.AddIn.Import
  {
    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public partial class FileFunctions
    {
      internal Zendelor.Import.Interop.FileFunctions m_InternalCOMObject;

      [CLSCompliant(false)]
      public FileFunctions(Zendelor.Import.Interop.FileFunctions value)
      {
        m_InternalCOMObject = value;
      }

      
      
      /// <summary>
      /// lPage defaults to 0 and lPages to -1; the bit depth and append flag default to 0 and
      /// false.
      /// </summary>
      public System.Int16 LoadFromArray(System.Byte[] vBuffer, [Optional] System.Int16 iBitsPerPixel, [Optional] [DefaultParameterValue(0)] System.Int32 lPage, [Optional] [DefaultParameterValue(-1)] System.Int32 lPages, [Optional] System.Boolean bLoadAppend)
      {
        return m_InternalCOMObject.LoadFromArray(vBuffer, iBitsPerPixel, lPage, lPages, bLoadAppend);
      }
      
      public System.Int16 LoadFromFile(System.String sFileName, [Optional] System.Int16 iBitsPerPixel, [Optional] [DefaultParameterValue(0)] System.Int32 lPage, [Optional] [DefaultParameterValue(-1)] System.Int32 lPages, [Optional] System.Boolean bLoadAppend)
      {
        return m_InternalCOMObject.LoadFromFile(sFileName, iBitsPerPixel, lPage, lPages, bLoadAppend);
      }
      
      public System.Int16 SaveAsPDFFile(System.String sFileName, [Optional] System.Boolean bLowMemUsage, [Optional] System.Boolean bUseDPI)
      {
        return m_InternalCOMObject.SaveAsPDFFile(sFileName, bLowMemUsage, bUseDPI);
      }
      
      public System.Byte[] SaveAsPDFArray([Optional] System.Boolean bLowMemUsage, [Optional] System.Boolean bUseDPI)
      {
        // The engine returns an untyped value; the cast throws if it is not a byte array.
        return (System.Byte[])(m_InternalCOMObject.SaveAsPDFArray(bLowMemUsage, bUseDPI));
      }
      
      public System.Int16 SaveAsGroup4TiffFile(System.String sFileName)
      {
        return m_InternalCOMObject.SaveAsGroup4TiffFile(sFileName);
      }
      
      public System.Byte[] SaveAsGroup4TiffArray()
      {
        return (System.Byte[])(m_InternalCOMObject.SaveAsGroup4TiffArray());
      }
      
      public System.Int16 SaveAsJPEGTiffFile(System.String sFileName)
      {
        return m_InternalCOMObject.SaveAsJPEGTiffFile(sFileName);
      }
      
      public System.Byte[] SaveAsJPEGTiffArray()
      {
        return (System.Byte[])(m_InternalCOMObject.SaveAsJPEGTiffArray());
      }
      
      public System.Int16 SaveAsJPEGFile(System.String sFileName)
      {
        return m_InternalCOMObject.SaveAsJPEGFile(sFileName);
      }
      
      public System.Byte[] SaveAsJPEGArray()
      {
        return (System.Byte[])(m_InternalCOMObject.SaveAsJPEGArray());
      }
      
      public System.Int16 SaveAsTIFFFile(System.String sFileName)
      {
        return m_InternalCOMObject.SaveAsTIFFFile(sFileName);
      }
      
      public System.Byte[] SaveAsTIFFArray()
      {
        return (System.Byte[])(m_InternalCOMObject.SaveAsTIFFArray());
      }
    }
  }
namespace Zendelor.AddIn.Import
  {
    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public partial class InfoFunctions
    {
      internal Zendelor.Import.Interop.InfoFunctions m_InternalCOMObject;

      [CLSCompliant(false)]
      public InfoFunctions(Zendelor.Import.Interop.InfoFunctions value)
      {
        m_InternalCOMObject = value;
      }

      public System.Int16 InfoBits
      {
        get {
          return m_InternalCOMObject.InfoBits;
        }
        set {
          m_InternalCOMObject.InfoBits = value;
        }
      }

      public System.Int16 InfoFormat
      {
        get {
          return m_InternalCOMObject.InfoFormat;
        }
        set {
          m_InternalCOMObject.InfoFormat = value;
        }
      }

    }
  }
