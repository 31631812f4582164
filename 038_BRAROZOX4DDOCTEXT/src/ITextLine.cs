/*
 * COM view of a line, exposing its words as an array.
 */
namespace BRAROZO.X4D.DOCTEXT
{

[System.Runtime.InteropServices.Guid("EA3803B4-C2F5-40ac-988A-FE0B2CE75A35")]
public interface ITextLine
  {
  TextWord[] DOCTextWords{ get; }
  } // ITextLine
}
