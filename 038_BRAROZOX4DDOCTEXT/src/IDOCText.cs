/*
 * COM-facing view of a DOCText: buffer conversion, a page array and the version string.
 */
namespace BRAROZO.X4D.DOCTEXT
{

[System.Runtime.InteropServices.Guid("44310F38-DB02-4a44-A4CA-D33AC32F135D")]
public interface IDOCText
  {
  byte[] ToByteBuffer();
  /// <summary>
  /// DOCText casts the argument to a byte array.
  /// </summary>
  void LoadFromBuffer( object buffer );
  TextPage[] DOCTextPages{ get; }
  string Version{ get; }
  } // IDOCText
}
