/*
 * COM view of a page: its bounds, X and Y resolution, page number and lines.
 */
namespace BRAROZO.X4D.DOCTEXT
{

[System.Runtime.InteropServices.Guid("CE6D12DE-9D22-47e0-8E63-3FAFE6FD50C9")]
public interface ITextPage
  {
  double Top{ get; set; }
  double Bottom{ get; set; }
  double Left{ get; set; }
  double Right{ get; set; }
  double XResolution{ get; set; }
  double YResolution{ get; set; }
  /// <summary>
  /// TextPage starts this at -1 until it is set.
  /// </summary>
  int Pageno{ get; set; }
  TextLine[] DOCTextLines{ get; }
  } // ITextPage
}
