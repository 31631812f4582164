/*
 * Groups the words of one line; TextPage holds a list of these lines. Words returns the live list
 * for building the line, while DOCTextWords gives COM clients a copy.
 */
namespace BRAROZO.X4D.DOCTEXT
{

[System.Serializable]
[System.Runtime.InteropServices.Guid("69E6FC12-0DE8-4487-B964-B6C96E815326")]
[System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
[System.Runtime.InteropServices.ProgId("BRAROZO.DOCText.TextLine")]
public class TextLine
: ITextLine
  {
  private System.Collections.Generic.List<TextWord> m_words;


  public TextLine()
    {
    m_words = new System.Collections.Generic.List<TextWord>();
    }

  public System.Collections.Generic.List<TextWord> Words
    {
    get
      {
      return m_words;
      }
    }

  /// <summary>
  /// Each call makes a new array; changing that array leaves Words unchanged, though the TextWord
  /// objects are shared.
  /// </summary>
  public TextWord[] DOCTextWords
    {
    get
      {
      return m_words.ToArray();
      }
    }
  } // TextLine
}
