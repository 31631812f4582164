#define TRACE
using System;
using System.Linq;
using System.Text;
using System.Drawing;
using BRAROZO.X4D.Import.XImportExtension.Codecs;
using System.IO;
using System.Threading;
using BRAROZO.X4D.PdfLib;
using BRAROZO.X4D.DOCTEXT;

namespace BRAROZO.X4D.Import.XImportExtension
{
  /// <summary>
  /// Converts one input stream into single-page TIFF files in the work folder, or keeps a decoder
  /// for in-memory frames. The work folder is deleted and recreated on first use, so it must belong
  /// to this converter alone.
  /// </summary>
  class XImportConverter
  {
    private Stream m_image = null;
    private string m_Workpath;
    private bool m_xtracttext = false;
    private bool WasError = false;
    private string WasErrorText = "";
    private string[] m_files = null;
    private BitmapDecoder decoder = null;

    private bool _VariablePDFFormat = false;

    public XImportConverter(Stream image, bool xtracttext, bool VariablePDFFormat, string WorkPath)
    {
      if (image == null)
        throw new System.ApplicationException("Internal error. Image may not be null");

      m_image = image;

      if (!Directory.Exists(WorkPath))
        throw new System.ApplicationException("Internal error. WorkPath must exit null");

      m_Workpath = WorkPath;
      m_xtracttext = xtracttext;

      _VariablePDFFormat = VariablePDFFormat;
    }

    public bool VariablePDFFormat
    {
      set
      {
        _VariablePDFFormat = value;
      }
      get
      {
        return _VariablePDFFormat;
      }
    }

    public int GetImageCount()
    {
      // Conversion runs lazily on the first call to either this or Image. Once conversion has
      // produced files the stream is no longer needed, so it is closed here to release it.
      if (m_files == null && decoder == null && !WasError)
      {
        generatebitmaps(m_image);
        if (m_files != null && decoder == null)
        {
          m_image.Close();
          m_image.Dispose();
          m_image = null;
          GC.Collect();
        }
      }
      // A failed conversion is never retried; every later call throws again with the stored text.
      if (WasError)
      {
        if (string.IsNullOrEmpty(WasErrorText) == true)
          WasErrorText = "Unknown FileFormat";

        if (m_image != null)
        {
          try
          {
            m_image.Close();
            m_image.Dispose();
            m_image = null;
          }
          catch (Exception ex)
          {
            WasErrorText = WasErrorText + "\r\n" + ex.Message;
          }
        }
        throw new System.ApplicationException(WasErrorText);
      }
      // The decoder is only kept when the pixel-format fallback ran; otherwise the pages are read
      // from the split files.
      if (decoder != null)
        return decoder.Frames.Count;
      else
        return m_files.Length;
    }

    /// <summary>
    /// Gibt das Bitmap im .NET Format zurck
    /// </summary>
    /// <param name="index"></param>
    /// <returns></returns>
    public Bitmap Image(int index)
    {
      // muss alles zuerst erst hier erstellt werden um alle Supportfiles freizuhalten
      if (m_files == null && decoder == null && !WasError)
      {
        generatebitmaps(m_image);
        if (m_files != null && decoder == null)
        {
          m_image.Close();
          m_image.Dispose();
          m_image = null;
          GC.Collect();
        }
      }

      if (WasError)
        throw new System.ApplicationException("Unknown FileFormat");

      if (decoder != null)
      {
        if (index >= decoder.Frames.Count)
          throw new System.IndexOutOfRangeException();

        // Each frame is re-encoded into its own single-frame TIFF in memory; the memory stream
        // stays open, as the returned Bitmap reads from it for its whole life.
        TiffBitmapEncoder encoder = new TiffBitmapEncoder();
        encoder.Compression = TiffCompressOption.Lzw;
        encoder.Frames.Add(decoder.Frames[index]);

        MemoryStream mem = new MemoryStream();
        encoder.Save(mem);
        encoder = null;
        return new Bitmap(mem);
      }
      else
      {
        // Negative indexes are not checked here and fail in the array access instead.
        if (index >= m_files.Length)
          throw new System.IndexOutOfRangeException();

        return DocTextTag.Read(m_files[index], new Bitmap(m_files[index]));
      }
    }

    private void PDFDocTextThreadMethod(object Parameters)
    {
      BRAROZO.X4D.PdfLib.ConvertToPs ctoPS = new BRAROZO.X4D.PdfLib.ConvertToPs();
      object[] pp = (object[])Parameters;

      // Nur wenn per SkriptProperty PDFExtractWithAllText true ist 
      // wird auch der TextLayer gefllt
      DOCText doctextHelper = (DOCText)pp[1];
      // The object passed in at slot 1 is replaced by a new one. The caller only sees the result
      // because it is written back into the shared array.
      doctextHelper = new DOCText();
      try
      {
        ctoPS.PDF2Text((string)pp[0], doctextHelper);
        pp[1] = doctextHelper;
      }
      catch
      {
        // On failure the caller keeps its own empty object, because slot 1 is only overwritten
        // after PDF2Text succeeds.
        if (doctextHelper.Pages != null)
          doctextHelper.Pages.Clear();
      }
    }

    /// <summary>
    /// PP[0] is the tool root folder and PP[1] the converter command line. The result is published
    /// through PDFConversionRetcode, which the caller reads after the thread has ended.
    /// </summary>
    private void DoPDFThreadMethod(object Parameters)
    {
      string[] PP = (string[])Parameters;
      BRAROZO.X4D.PdfLib.ConvToPdf cp = new BRAROZO.X4D.PdfLib.ConvToPdf();
      cp.VariableFormat = _VariablePDFFormat;
      cp.ConverterPath = System.IO.Path.Combine(PP[0], "Zendelor\\XDocFormat\\converter");
      PDFConversionRetcode = cp.pdf2bmp(PP[1]);
    }

    bool PDFConversionRetcode = false;

    /// <summary>
    /// Wandelt die TiffDatei in die entsprechende Anzahl an Bitmaps
    /// bzw in Pdf in TifF um.
    /// 
    /// Anschlieend wird das .NET Word Format benutzt um die Tif in die Bitmaps umzuwandeln
    /// und in den MemberVariablen abgelegt.
    /// </summary>
    /// <param name="m_image"></param>
    private void generatebitmaps(Stream m_image)
    {
      // TestPdfFile returns 0 for non-PDF input and -1 for a PDF header with an unsupported
      // version, so both PDF cases take this branch.
      if (TestPdfFile(m_image) != 0)
      {
        // PDF File
        // ist es eine PDF datei die auch umgewandelt werden kann
        if (Directory.Exists(m_Workpath))
        {
          try
          {
            XFileImporter.DeleteDirectory(m_Workpath);
          }
          catch (Exception ex)
          {
            string xx = ex.Message;
          }
        }
        Directory.CreateDirectory(m_Workpath);

        // Eine Temprre PDFDatei erstellen und im TempDir speichern
        string filename = System.IO.Path.Combine(m_Workpath, System.Guid.NewGuid().ToString("N")) + ".pdf";

        const Int32 bufferSize = 8192;
        var buffer = new byte[bufferSize];
        Int32 bytesRead;

        // The loop reads until the stream reports its end, so short reads before the end are
        // copied as well.
        using (var writer = new BinaryWriter(new FileStream(filename, FileMode.Create, FileAccess.Write, FileShare.None)))
        {
          while ((bytesRead = m_image.Read(buffer, 0, buffer.Length)) > 0)
          {
            writer.Write(buffer, 0, bytesRead);
          }
        }

        DOCText pdftext = null;
        if (m_xtracttext)
        {
          BRAROZO.X4D.PdfLib.ConvertToPs ctoPS = new BRAROZO.X4D.PdfLib.ConvertToPs();
          pdftext = new DOCText();
          try
          {
            object[] pp = new object[2];
            pp[0] = filename;
            pp[1] = pdftext;
            Thread t = new Thread(PDFDocTextThreadMethod);
            t.Start(pp);
            // Waits for the worker while still pumping Windows Forms messages, so the UI stays
            // responsive during long text extraction.
            while (t.IsAlive)
            {
              Thread.Sleep(100);
              System.Windows.Forms.Application.DoEvents();
            }
            pdftext = (DOCText)pp[1];
          }
          catch
          {
            pdftext = null;
          }
        }

        BRAROZO.X4D.PdfLib.ConvToPdf cp = new BRAROZO.X4D.PdfLib.ConvToPdf();
        cp.VariableFormat = _VariablePDFFormat;

        string shortwork = "";

        // Evtl Umgebungsvariabel 
        string toolPath = "";
        // A 64-bit process reads the x86 Common Files location, so the converter is always taken
        // from the 32-bit program folder.
        if (IsWin64Process())
        {
          toolPath = Environment.GetEnvironmentVariable("CommonProgramFiles(x86)");
        }
        else
        {
          // Configpath holen
          toolPath = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles);
        }

        cp.ConverterPath = System.IO.Path.Combine(toolPath, "Zendelor\\XDocFormat\\converter");

        // quadriyertet KZ ... Den ASCII Zeichen-Check bereits im WorkDir machen:
        bool WasChanged = MakeAsciiFileName(filename, ref shortwork, true);

        try
        {
          string[] pp = new string[2];
          pp[0] = toolPath;
          // Pages are written as <base>NNNN.tif, e.g. abc0001.tif, abc0002.tif, at 300 dpi.
          // InsertText and the success check both rely on this four-digit, 1-based naming.
          pp[1] = "/c:print /s:\"" + shortwork + "\"" + " /d:\"" + System.IO.Path.Combine(System.IO.Path.GetDirectoryName(shortwork), System.IO.Path.GetFileNameWithoutExtension(shortwork))
            + "%04d.tif\"" + " /p:-1 /f:tiff24nc /rx:300 /ry:300";
          Thread t = new Thread(DoPDFThreadMethod);
          t.Start(pp);
          while (t.IsAlive)
          {
            Thread.Sleep(100);
            System.Windows.Forms.Application.DoEvents();
          }
        }
        catch (Exception exx)
        {
          System.Diagnostics.Trace.Write("Got Exception " + exx.Message);
          PDFConversionRetcode = false;
        }
        finally
        {
          // Renames the PDF and every produced page back to the original base name, so the later
          // checks find <base>0001.tif.
          if (WasChanged)
          {
            MoveToOldFileName(filename, shortwork);
          }
        }

        File.Delete(filename);

        // Success requires both the converter result and a first page file; a true result that
        // wrote no pages counts as an invalid PDF.
        if (PDFConversionRetcode && File.Exists(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(filename), System.IO.Path.GetFileNameWithoutExtension(filename)) + "0001.tif"))
        {
          if (pdftext != null)
          {
            InsertText(filename, pdftext);
          }
          TiffBitmapEncoder encoder = new TiffBitmapEncoder();
          encoder.Compression = TiffCompressOption.Lzw;

          // Takes every .tif in the folder that carries this conversion's base name, so only this
          // conversion's pages are counted, in file-name order.
          m_files = Directory.GetFiles(m_Workpath, System.IO.Path.GetFileNameWithoutExtension(filename) + "*.tif", SearchOption.TopDirectoryOnly);
          Array.Sort(m_files, StringComparer.Ordinal);
        }
        else
        {
          CleanupIfError(filename);
          WasErrorText = "Invalid pdf file!";
          WasError = true;
        }
      }
      else
      {
        if (Directory.Exists(m_Workpath))
        {
          try
          {
            XFileImporter.DeleteDirectory(m_Workpath);
          }
          catch (Exception ex)
          {
            string xx = ex.Message;
          }
        }
        Directory.CreateDirectory(m_Workpath);

        try
        {
          m_image.Seek(0, SeekOrigin.Begin);
          // Pages are not cached, so the decoder keeps reading from m_image; that is why the
          // stream is only closed once split files exist.
          decoder = BitmapDecoder.Create(m_image, BitmapCreateOptions.PreservePixelFormat, BitmapCacheOption.None);

          if (decoder.Frames != null)
          {
          }

        }
        catch (Exception ex)
        {
          string exm = ex.Message;
          // The fallback runs only for a pixel format the decoder does not support (the imaging
          // component's error 0x88982F80, in whatever language the message is). It re-encodes all
          // pages through GDI+ as LZW TIFF and keeps that in-memory decoder, returning early without
          // splitting into files.
          if (ex is NotSupportedException && ex.InnerException != null && ex.InnerException.HResult == unchecked((int)0x88982F80))
          {
            try
            {
              m_image.Seek(0, SeekOrigin.Begin);
              // dann muss .NET Bitmaps verwendet werden
              System.Drawing.Image tifully = System.Drawing.Image.FromStream(m_image);
              int count = tifully.GetFrameCount(System.Drawing.Imaging.FrameDimension.Page);
              MemoryStream mymemstream = new MemoryStream();
              // unterliegt dem GarbageCollector
              System.Drawing.Imaging.ImageCodecInfo myImageCodecInfo = null;
              System.Drawing.Imaging.ImageCodecInfo[] encoders;
              encoders = System.Drawing.Imaging.ImageCodecInfo.GetImageEncoders();
              for (int j = 0; j < encoders.Length; ++j)
              {
                if (encoders[j].MimeType == "image/tiff")
                  myImageCodecInfo = encoders[j];
                if (myImageCodecInfo == null)
                  continue;
                break;
              }
              System.Drawing.Imaging.EncoderParameters myEncoderParameters = new System.Drawing.Imaging.EncoderParameters(1);
              myEncoderParameters.Param[0] = new System.Drawing.Imaging.EncoderParameter(System.Drawing.Imaging.Encoder.Compression, (Int64)System.Drawing.Imaging.EncoderValue.CompressionLZW);
              tifully.Save(mymemstream, myImageCodecInfo, myEncoderParameters);
              tifully.Dispose();
              tifully = null;
              mymemstream.Seek(0, SeekOrigin.Begin);
              decoder = BitmapDecoder.Create(mymemstream, BitmapCreateOptions.PreservePixelFormat, BitmapCacheOption.None);
              return;
            }
            catch (Exception ex2)
            {
              WasErrorText = ex2.Message;
              WasError = true;

            }
          }

          // When the fallback also failed, this overwrites its message with the first exception's
          // message.
          WasError = true;
          WasErrorText = exm;
        }


        int iCount = 0;

        if (decoder != null && decoder.Frames != null)
          iCount = decoder.Frames.Count;

        if (iCount > 0)
        {
          // Es muss hier nun das Tiff in Teile zerlegt werden da .NET keine Tiffs crasfrei
          // handeln kann
          string basenme = System.IO.Path.Combine(m_Workpath, System.Guid.NewGuid().ToString("N"));

          m_files = new String[iCount];

          for (int i = 0; i < iCount; i++)
          {
            BitmapFrame img = decoder.Frames[i];
            TiffBitmapEncoder encoder = new TiffBitmapEncoder();
            encoder.Compression = TiffCompressOption.Lzw;
            encoder.Frames.Add(img);
            string str = basenme + "." + i + ".tif";
            // CreateNew throws if the name exists; the GUID base name keeps page names unique.
            FileStream strm = new FileStream(str, FileMode.CreateNew);
            encoder.Save(strm);
            strm.Flush();
            strm.Dispose();
            // alle Files im Array ablegen da die Bitmap ja gleich im FileSystem liegt
            m_files[i] = str;
            encoder = null; // loslssen
          }
          decoder = null;

        }
      }
    }

    private int TestPdfFile(Stream stream)
    {
      long pos = -1;
      try
      {
        pos = stream.Position;
        byte[] headers = new byte[1024];
        // Only one read is done, so a header beyond what that read returns within the first 1024
        // bytes is not seen. The position is restored in finally so later readers start where they
        // did.
        stream.Read(headers, 0, 1024);
        return GetPdfFileVersion(headers);
      }
      catch
      {
      }
      finally
      {
        try
        {
          if (pos != -1)
            stream.Position = pos;
        }
        catch { }
      }
      return 0;
    }

    /// <summary>
    /// PDF Version anhand des Headers ermitteln
    /// </summary>
    private int GetPdfFileVersion(byte[] bytes)
    {
      try
      {
        string text = System.Text.ASCIIEncoding.ASCII.GetString(bytes);
        text = text.ToUpper();
        int n = text.IndexOf("%PDF");
        if (n >= 0)
        // pdf-Signatur gefunden
        {
          int k = text.IndexOf("PDF-");
          // k > 0 requires the "%" before "PDF-". Only versions 1.0 to 1.9 are accepted:
          // "%PDF-1.7" returns 17, while "%PDF-2.0" returns -1.
          if (k > 0 && text[k + 5] == '.')
          // PDF-Schrift zur Versionnummer gefunden
          {
            // Zeichen an der Stelle der Versionsnummer
            Char ch1 = text[k + 4];
            Char ch2 = text[k + 6];
            // Soll die 1622C PDF-Konverter einlesen knnen:
            if (ch1 >= '1' && ch1 < '2' && ch2 >= '0' && ch2 <= '9')
              return (int)(ch1 - 0x30) * 10 + (int)(ch2 - 0x30);
            else
              return -1;
          }
        }
      }
      catch
      { }
      return 0;
    }

    private bool IsWin64Process()
    {
      return IntPtr.Size == 8;
    }

    private bool IsAscii(char c)
    {
      return c < 128;
    }

    /// <summary>
    /// Ersetzt einen Dateinamen mit Nicht-ASCII Zeichen durch einen GUID-Namen
    /// im selben Verzeichnis und benennt die Datei bei Bedarf um.
    /// </summary>
    private bool MakeAsciiFileName(string srcfilename, ref string newfilename, bool move)
    {
      // Returns true and sets newfilename to a GUID name with the same extension when any
      // character is 128 or above; otherwise newfilename equals the source.
      newfilename = srcfilename;
      bool changed = false;
      char[] chars = srcfilename.ToCharArray();
      for (int i = 0; i < chars.Length; i++)
      {
        if (!IsAscii(chars[i]))
        {
          string guidname = System.Guid.NewGuid().ToString("N");
          newfilename = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(srcfilename), guidname + System.IO.Path.GetExtension(srcfilename));
          changed = true;
          break;
        }
      }
      if (changed && move)
      {
        File.Move(srcfilename, newfilename);
      }
      return changed;
    }

    /// <summary>
    /// Benennt alle Dateien mit dem Ersatznamen wieder auf den ursprnglichen Namen um
    /// </summary>
    private void MoveToOldFileName(string srcfilename, string newfilename)
    {
      string dir = System.IO.Path.GetDirectoryName(newfilename);
      string newbase = System.IO.Path.GetFileNameWithoutExtension(newfilename);
      string[] files = Directory.GetFiles(dir, newbase + "*.*", SearchOption.TopDirectoryOnly);
      for (int i = 0; i < files.Length; i++)
      {
        string file = files[i];
        // Replaces the GUID base inside each name, so guid0003.tif becomes origbase0003.tif.
        File.Move(file, System.IO.Path.Combine(dir, System.IO.Path.GetFileName(file).Replace(newbase, System.IO.Path.GetFileNameWithoutExtension(srcfilename))));
      }
    }

    /// <summary>
    /// Legt den Text jeder Seite als PropertyItem in der zugehrigen Tif ab
    /// </summary>
    private void InsertText(string filename, DOCText pdftext)
    {
      byte[] buffer = null;
      DOCText pagetext = new DOCText();
      string basename = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(filename), System.IO.Path.GetFileNameWithoutExtension(filename));

      foreach (TextPage page in pdftext.Pages)
      {
        System.Windows.Forms.Application.DoEvents();
        // Page numbers map to the converter's four-digit names, e.g. page 3 becomes base0003.tif;
        // pages with no file are skipped.
        string tifname = basename + string.Format("{0:D4}", page.Pageno) + ".tif";
        if (File.Exists(tifname))
        {
          pagetext.Pages.Add(page);
          buffer = pagetext.ToByteBuffer();
          pagetext.Pages.Clear();

          DocTextTag.Write(tifname, buffer);
        }
      }
    }

    /// <summary>
    /// Entfernt die bereits erzeugten Tif-Seiten nach einer fehlgeschlagenen Umwandlung
    /// </summary>
    private void CleanupIfError(string filename)
    {
      // Matches exactly four characters, the same shape as the converter's %04d page suffix.
      string pattern = "????";
      string[] files = Directory.GetFiles(System.IO.Path.GetDirectoryName(filename), System.IO.Path.GetFileNameWithoutExtension(filename) + pattern + ".tif", SearchOption.TopDirectoryOnly);
      for (int i = 0; i < files.Length; i++)
      {
        try
        {
          File.Delete(files[i]);
        }
        catch
        {
        }
      }
    }
  }
}
