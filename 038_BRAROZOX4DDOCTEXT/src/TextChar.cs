/*
 * Stores one character's text and its bounding box; TextWord keeps a list of these. Every property
 * has a public setter, so XmlSerializer can write and restore them when DOCText is converted to
 * and from a buffer.
 */
namespace BRAROZO.X4D.DOCTEXT
{

[System.Serializable]
[System.Runtime.InteropServices.Guid("74A5162E-5695-4bf8-AE6D-8521F88FC64E")]
[System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
[System.Runtime.InteropServices.ProgId("BRAROZO.DOCText.TextChar")]
public class TextChar
: ITextChar
  {
  /// <summary>
  /// Null until Value is set, because the constructor leaves it unassigned.
  /// </summary>
  private string m_char;
  private double m_Top;
  private double m_Left;
  private double m_Bottom;
  private double m_Right;

  public TextChar()
    {
    }

  public string Value
    {
    get
      {
      return m_char;
      }
    set
      {
      m_char = value;
      }
    }

  /// <summary>
  /// None of the setters checks the values, so Top may lie below Bottom and Left beyond Right.
  /// </summary>
  public double Top
    {
    get
      {
      return m_Top;
      }
    set
      {
      m_Top = value;
      }
    }

  public double Bottom
    {
    get
      {
      return m_Bottom;
      }
    set
      {
      m_Bottom = value;
      }
    }

  public double Left
    {
    get
      {
      return m_Left;
      }
    set
      {
      m_Left = value;
      }
    }

  public double Right
    {
    get
      {
      return m_Right;
      }
    set
      {
      m_Right = value;
      }
    }
  } // TextChar
}
