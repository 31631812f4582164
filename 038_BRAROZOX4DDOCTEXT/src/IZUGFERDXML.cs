/*
 * Exposes the ZUGFERDXML byte payload that DOCText carries alongside its pages.
 */
namespace BRAROZO.X4D.DOCTEXT
{

[System.Runtime.InteropServices.Guid("974CFE49-B36B-4263-89BC-8ED02F6CD583")]
public interface IZUGFERDXML
  {
  byte[] ZUGFERDXML{ get; }
  } // IZUGFERDXML
}
