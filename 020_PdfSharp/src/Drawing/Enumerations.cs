using System;

namespace PdfSharp.Drawing {
  /// <summary>
  /// Specifies how the interior of closed shape is filled.
  /// </summary>
  public enum XFillMode {
    /// <summary>
    /// Enclosed areas are painted using the Even-Odd Rule.
    /// </summary>
    Alternate,

    /// <summary>
    /// Enclosed areas are painted using the Nonzero Winding Number Rule.
    /// </summary>
    Winding
  }

  /// <summary>
  /// Specifies the start, end, and shape of a line drawn with a XPen object.
  /// </summary>
  public enum XLineCap {
    /// <summary>
    /// Line ends as it ends. The drawing of a line is unchanged.
    /// </summary>
    Flat,

    /// <summary>
    /// Line ends are rounded. The drawing of a line is extended.
    /// </summary>
    Round,

    /// <summary>
    /// Line ends are squared off. The drawing of a line is extended.
    /// </summary>
    Square
  }

  /// <summary>
  /// Specifies how to fill areas combined by a clipping operation.
  /// </summary>
  public enum XCombineMode {
    /// <summary>
    /// Members take the values 0 to 5 in the order listed. Replace, as 0, is also the value of an
    /// unset field of this type.
    /// </summary>
    Replace,

    Intersect,

    Union,

    Xor,

    Exclude,

    Complement
  }

  /// <summary>
  /// Specifies the line join style for constructing lines and curves in XGraphics.
  /// </summary>
  public enum XLineJoin {
    /// <summary>
    /// Specifies a mitered join. This produces a sharp corner or a clipped corner, depending on whether
    /// the length of the miter exceeds the miter limit.
    /// </summary>
    Miter,

    /// <summary>
    /// Specifies a circular join. This produces a smooth circular arc between the lines.
    /// </summary>
    Round,

    /// <summary>
    /// Specifies a beveled join. This produces a diagonal corner.
    /// </summary>
    Bevel
  }

  /// <summary>
  /// Specifies which point of drawing a text is aligned at the drawing point.
  /// </summary>
  public enum XLineAlignment {
    /// <summary>
    /// The baseline is aligned at the drawing point.
    /// </summary>
    Near,

    /// <summary>
    /// The center of the drawn string is aligned at the drawing point. Vertically
    /// it is the center of the bounding box of the text.
    /// </summary>
    Center,

    /// <summary>
    /// The bottom of (usually without descender) of the string is aligned at the
    /// drawing point.
    /// </summary>
    Far,

    /// <summary>
    /// Same as Near.
    /// </summary>
    BaseLine,
  }

  /// <summary>
  /// Specifies the style of dashed lines drawn with an XPen object.
  /// </summary>
  public enum XDashStyle {
    /// <summary>
    /// A solid line.
    /// </summary>
    Solid,

    /// <summary>
    /// A line consisting of dashes.
    /// </summary>
    Dash,

    /// <summary>
    /// A line consisting of dots.
    /// </summary>
    Dot,

    /// <summary>
    /// A line consisting of a repetition of dash-dot combinations.
    /// </summary>
    DashDot,

    /// <summary>
    /// A line consisting of a repetition of dash-dot-dot combinations.
    /// </summary>
    DashDotDot,

    /// <summary>
    /// Specifies a user-defined custom dash pattern.
    /// </summary>
    Custom
  }

  /// <summary>
  /// Specifies the orientation of a gradient used to fill a XLinearGradientBrush.
  /// </summary>
  public enum XLinearGradientMode {
    /// <summary>
    /// Specifies a gradient from left to right.
    /// </summary>
    Horizontal,

    /// <summary>
    /// Specifies a gradient from top to bottom.
    /// </summary>
    Vertical,

    /// <summary>
    /// Specifies a gradient from upper left to lower right.
    /// </summary>
    ForwardDiagonal,

    /// <summary>
    /// Specifies a gradient from upper right to lower left.
    /// </summary>
    BackwardDiagonal,
  }

  /// <summary>
  /// Specifies the order for matrix transform operations.
  /// </summary>
  public enum XMatrixOrder {
    /// <summary>
    /// Prepend is 0 and so is the value of an unset field of this type.
    /// </summary>
    Prepend,

    Append
  }

  /// <summary>
  /// Specifies the style of fonts.
  /// </summary>
  [Flags]
  public enum XFontStyle {
    /// <summary>
    /// Normal text.
    /// </summary>
    Regular = 0,

    /// <summary>
    /// Bold text.
    /// </summary>
    Bold = 1,

    /// <summary>
    /// Italic text.
    /// </summary>
    Italic = 2,

    /// <summary>
    /// Bold and italic text.
    /// </summary>
    BoldItalic = Bold | Italic,

    /// <summary>
    /// Underlined text.
    /// </summary>
    Underline = 4,

    /// <summary>
    /// Bit flag 8, combinable with the others; e.g. Bold | Strikeout is 9 and BoldItalic |
    /// Underline is 7.
    /// </summary>
    Strikeout = 8,
  }

  /// <summary>
  /// Members are numbered in the order listed. Append, as 0, is the value of an unset field of this
  /// type.
  /// </summary>
  public enum XGraphicsPdfPageOptions {
    Append,

    Prepend,

    /// <summary>
    /// Replaces an existing PDF page. If the page does not exist a new PDF page is added.
    /// </summary>
    Replace,
  }

  /// <summary>
  /// Specifies the unit of measure for the given data.
  /// </summary>
  public enum XGraphicsUnit {
    /// <summary>
    /// Specifies a world coordinate system unit. This is the identity transformation.
    /// </summary>
    Point,

    /// <summary>
    /// Specifies the inch as unit of measure.
    /// </summary>
    Inch,

    /// <summary>
    /// Specifies the millimeter as unit of measure.
    /// </summary>
    Millimeter,

    /// <summary>
    /// Specifies the centimeter as unit of measure.
    /// </summary>
    Centimeter,

    /// <summary>
    /// Specifies a device pixel as unit of measure.
    /// </summary>
    Presentation
  }

  /// <summary>
  /// No access modifier, so the type is internal to this assembly.
  /// </summary>
  enum XGraphicsPathItemType {
    /// <summary>
    /// Values 0 to 9 follow the listed order, and inserting a member shifts every later value.
    /// </summary>
    Lines,
    Beziers,
    Curve,
    Arc,
    Rectangle,
    RoundedRectangle,
    Ellipse,
    Polygon,
    CloseFigure,
    StartFigure,
  }
}
