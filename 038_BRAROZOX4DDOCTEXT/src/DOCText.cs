/*
 * Holds a document's extracted text as a list of pages plus an optional ZUGFERDXML byte payload,
 * and converts it to and from a compressed byte buffer. ToByteBuffer writes a version line and
 * then the XML-serialized object into a GZip stream in UTF-16. LoadFromBuffer reads that same
 * layout back, deserializes a second DOCText and takes over its pages and payload. With
 * ClassInterfaceType.None, COM clients reach the class only through the interfaces it implements.
 */
namespace BRAROZO.X4D.DOCTEXT
{

[System.Serializable]
[System.Runtime.InteropServices.Guid("C503F780-8957-43d1-9196-AE6B6C58F872")]
[System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
[System.Runtime.InteropServices.ProgId("BRAROZO.DOCText.DOCText")]
[System.ComponentModel.Description("BRAROZO DOCText Object")]
public class DOCText : IDOCText, IZUGFERDXML, System.IDisposable
  {
  /// <summary>
  /// The live list returned by Pages; LoadFromBuffer replaces it wholesale and Dispose empties it.
  /// </summary>
  private System.Collections.Generic.List<TextPage> m_pages;
  private byte[] m_zugferdxml;

  /// <summary>
  /// Returns null when serialization throws, otherwise the compressed bytes; the version is reset
  /// to 2.0 before writing, so the header always matches this writer's format.
  /// </summary>
  public byte[] ToByteBuffer()
    {
    bool res = false;
    System.IO.MemoryStream mem = new System.IO.MemoryStream();
    System.Xml.Serialization.XmlSerializer serializer = new System.Xml.Serialization.XmlSerializer( this.GetType() );
    // Writer, GZip stream and memory stream are nested, so disposing the writer at the end of the
    // using block flushes and closes the compressor; mem.ToArray is called only after the block,
    // once the GZip data is complete.
    using( System.IO.StreamWriter ws = new System.IO.StreamWriter( new System.IO.Compression.GZipStream( mem, System.IO.Compression.CompressionMode.Compress ), System.Text.Encoding.Unicode ) )
      {
      m_Version = "2.0";
      // The version is a plain text line ahead of the XML; LoadFromBuffer consumes it with
      // ReadLine before parsing.
      ws.WriteLine( m_Version );
      try
        {
        serializer.Serialize( ws, this );
        res = true;
        }
      catch
        {
        res = false;
        }
      } // using
    if( !res )
      return null;
    return mem.ToArray();
    }

  public string Version
    {
    get
      {
      return m_Version;
      }
    }

  private string m_Version = "2.0";

  public DOCText()
    {
    m_pages = new System.Collections.Generic.List<TextPage>();
    }

  /// <summary>
  /// Takes object for the COM interface; any argument that is not a byte array fails the cast with
  /// InvalidCastException.
  /// </summary>
  public void LoadFromBuffer( object buffer )
    {
    LoadFromBuffer( (byte[])buffer );
    }

  public void LoadFromBuffer( byte[] buffer )
    {
    DOCText res = null;
    System.IO.MemoryStream mem = new System.IO.MemoryStream( buffer );
    System.Xml.Serialization.XmlSerializer ser = new System.Xml.Serialization.XmlSerializer( typeof( DOCText ) );
    System.IO.StreamReader rs = new System.IO.StreamReader( new System.IO.Compression.GZipStream(
                                                                                                 mem, System.IO.Compression.CompressionMode.Decompress ), System.Text.Encoding.Unicode );
    // The version is overwritten before parsing, so if the XML then fails to deserialize, this
    // object keeps the new version while its pages and payload stay unchanged.
    m_Version = rs.ReadLine();
    try
      {
      System.Xml.XmlReaderSettings settings = new System.Xml.XmlReaderSettings();
      // A buffer whose XML contains a DTD makes the reader throw instead of processing it, and the
      // null resolver resolves no external references.
      settings.DtdProcessing = System.Xml.DtdProcessing.Prohibit;
      settings.XmlResolver = null;
      using( System.Xml.XmlReader xr = System.Xml.XmlReader.Create( rs, settings ) )
        {
        res = (DOCText)ser.Deserialize( xr );
        }
      }
    finally
      {
      rs.Dispose();
      } // finally
    // Only the pages and payload are taken from the deserialized copy; the version comes from the
    // header line, not from the XML.
    m_pages = res.Pages;
    m_zugferdxml = res.ZUGFERDXML;
    res = null;
    }

  public System.Collections.Generic.List<TextPage> Pages
    {
    get
      {
      return m_pages;
      }
    }

  /// <summary>
  /// Builds a new array on every call, so adding or removing entries in it does not change the page
  /// list, though the TextPage objects themselves are shared.
  /// </summary>
  public TextPage[] DOCTextPages
    {
    get
      {
      return m_pages.ToArray();
      }
    }

  public byte[] ZUGFERDXML
    {
    get
      {
      return m_zugferdxml;
      }
    set
      {
      m_zugferdxml = value;
      }
    }

  /// <summary>
  /// Hidden from COM; any exception during disposal is swallowed.
  /// </summary>
  [System.Runtime.InteropServices.ComVisible( false )]
  public void Dispose()
    {
    try
      {
      Dispose( true );
      System.GC.SuppressFinalize( this );
      }
    catch
      {

      }
    } // Dispose

  private bool disposed = false;

  /// <summary>
  /// The disposed flag turns repeated calls into no-ops; disposing clears only the page list and
  /// leaves the payload in place.
  /// </summary>
  private void Dispose( bool disposing )
    {
    try
      {
      if( !this.disposed )
        {
        if( disposing )
          {
          m_pages.Clear();
          } // if( disposing )
        disposed = true;
        } // if( !this.disposed )
      }
    catch
      {

      }
    } // Dispose


  } // DOCText
}
