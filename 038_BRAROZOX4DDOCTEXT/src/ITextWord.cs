/*
 * Read-only COM view of a word: its text, font, underline, rotation, R/G/B colour, bounds and
 * per-character boxes.
 */
namespace BRAROZO.X4D.DOCTEXT
{

[System.Runtime.InteropServices.Guid("E634CB01-C80E-40ec-ADE6-B96FD6B73152")]
public interface ITextWord
  {
  TextChar[] DOCTextChars{ get; }
  string Value{ get; }
  string FontName{ get; }
  double FontSize{ get; }
  bool Underlined{ get; }
  int Rotated{ get; }
  double R{ get; }
  double G{ get; }
  double B{ get; }
  double Top{ get; }
  double Bottom{ get; }
  double Left{ get; }
  double Right{ get; }
  } // ITextWord
}
