namespace PdfSharp {
  /// <summary>
  /// Specifies the orientation of a PDF page.
  /// </summary>
  public enum PageOrientation {
    /// <summary>
    /// Specifies the portrait orientation.
    /// </summary>
    Portrait    = 0,

    /// <summary>
    /// Specifies the landscape orientation.
    /// </summary>
    Landscape   = 1,
  }
}
