/*
 * Stores one word's text, font, underline flag, rotation, R/G/B colour values and bounding box,
 * plus the boxes of its characters. Code that builds a word fills the live TextChars list, and COM
 * clients read the DOCTextChars copy. Every property except the two character collections has a
 * public setter, so XmlSerializer can restore the word inside a DOCText.
 */
namespace BRAROZO.X4D.DOCTEXT
{

[System.Serializable]
[System.Runtime.InteropServices.Guid("C6B3DF04-D93C-4375-98F2-478938AFC78F")]
[System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
[System.Runtime.InteropServices.ProgId("BRAROZO.DOCText.TextWord")]
public class TextWord
: ITextWord
  {
  /// <summary>
  /// Starts null, unlike FontName; nothing here keeps it in step with the joined TextChars values.
  /// </summary>
  private string m_value;
  private System.Collections.Generic.List<TextChar> m_TextChars;
  /// <summary>
  /// Initialised to an empty string so FontName is never null unless it is set to null.
  /// </summary>
  private string m_FontName = "";
  private double m_FontSize;
  /// <summary>
  /// These fields keep their default values, such as false, 0 and 0.0, until their setters are
  /// called.
  /// </summary>
  private bool m_Underlined;
  private int m_rotated;
  private double m_r;
  private double m_g;
  private double m_b;
  private double m_Top;
  private double m_Left;
  private double m_Bottom;
  private double m_Right;

  public TextWord()
    {
    m_TextChars = new System.Collections.Generic.List<TextChar>();
    }

  public string Value
    {
    get
      {
      return m_value;
      }
    set
      {
      m_value = value;
      }
    }

  /// <summary>
  /// The live list; characters added here show up in later DOCTextChars copies and in
  /// serialization.
  /// </summary>
  public System.Collections.Generic.List<TextChar> TextChars
    {
    get
      {
      return m_TextChars;
      }
    }

  /// <summary>
  /// Each call returns a new array, so changing it does not affect TextChars.
  /// </summary>
  public TextChar[] DOCTextChars
    {
    get
      {
      return m_TextChars.ToArray();
      }
    }

  public string FontName
    {
    get
      {
      return m_FontName;
      }
    set
      {
      m_FontName = value;
      }
    }

  public double FontSize
    {
    get
      {
      return m_FontSize;
      }
    set
      {
      m_FontSize = value;
      }
    }

  public bool Underlined
    {
    get
      {
      return m_Underlined;
      }
    set
      {
      m_Underlined = value;
      }
    }

  /// <summary>
  /// Stored as any int; neither the unit nor the allowed range is checked here.
  /// </summary>
  public int Rotated
    {
    get
      {
      return m_rotated;
      }
    set
      {
      m_rotated = value;
      }
    }

  /// <summary>
  /// R, G and B are stored as given, with no clamping to any range.
  /// </summary>
  public double R
    {
    get
      {
      return m_r;
      }
    set
      {
      m_r = value;
      }
    }

  public double G
    {
    get
      {
      return m_g;
      }
    set
      {
      m_g = value;
      }
    }

  public double B
    {
    get
      {
      return m_b;
      }
    set
      {
      m_b = value;
      }
    }

  /// <summary>
  /// Top, Bottom, Left and Right take any double, with no ordering enforced between them.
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
  } // TextWord
}
