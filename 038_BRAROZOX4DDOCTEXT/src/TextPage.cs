/*
 * Stores one page's bounds, X and Y resolution and page number, together with its lines. Code that
 * builds a page fills the live Lines list, and COM clients read DOCTextLines. Each property has a
 * public setter, so XmlSerializer can restore pages inside DOCText when a buffer is loaded.
 */
namespace BRAROZO.X4D.DOCTEXT
{

[System.Serializable]
[System.Runtime.InteropServices.Guid("F8E8F63D-8BE4-4fdf-9145-BA6F674C7B72")]
[System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
[System.Runtime.InteropServices.ProgId("BRAROZO.DOCText.TextPage")]
public class TextPage
: ITextPage
  {
  private System.Collections.Generic.List<TextLine> m_lines;
  private double m_Top;
  private double m_Left;
  private double m_Bottom;
  private double m_Right;
  private double m_XResolution;
  private double m_YResolution;
  /// <summary>
  /// -1 marks a page whose number was never assigned; any int is accepted later.
  /// </summary>
  private int m_pageno = -1;


  public TextPage()
    {
    m_lines = new System.Collections.Generic.List<TextLine>();
    }

  /// <summary>
  /// Returns the same list each time, so lines added through it become part of the page and of any
  /// later serialization.
  /// </summary>
  public System.Collections.Generic.List<TextLine> Lines
    {
    get
      {
      return m_lines;
      }
    }

  /// <summary>
  /// A copy made on every call; adding to or removing from it does not alter the page.
  /// </summary>
  public TextLine[] DOCTextLines
    {
    get
      {
      return m_lines.ToArray();
      }
    }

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

  /// <summary>
  /// Stored as given; none of the setters here converts or checks the values.
  /// </summary>
  public double XResolution
    {
    get
      {
      return m_XResolution;
      }
    set
      {
      m_XResolution = value;
      }
    }

  public double YResolution
    {
    get
      {
      return m_YResolution;
      }
    set
      {
      m_YResolution = value;
      }
    }

  public int Pageno
    {
    get
      {
      return m_pageno;
      }
    set
      {
      m_pageno = value;
      }
    }
  } // TextPage
}
