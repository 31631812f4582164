/*
 * Read-only COM view of a single character and its bounding box.
 */
namespace BRAROZO.X4D.DOCTEXT
{

[System.Runtime.InteropServices.Guid("DB36A661-2586-4d2c-96C0-776C912C127C")]
public interface ITextChar
  {
  string Value{ get; }
  double Top{ get; }
  double Bottom{ get; }
  double Left{ get; }
  double Right{ get; }
  } // ITextChar
}
