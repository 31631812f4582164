namespace PdfSharp.Drawing {
  /// <summary>
  /// Specifies the color model used to specify and interpret colors.
  /// If not set otherwise the color model is sRGB. For CMYK calculations
  /// somehow similar to Acrobat it may be useful to set the ColorSpace to CMYK.
  /// In that case the native language of all XColor values is CMYK and XColor.A
  /// exactly corresponds to the PDF k value.
  /// To determine the CMYK values from XColor.R, XColor.G and XColor.B XGraphics 
  /// uses a clever algorithm of color separation.
  /// </summary>
  public enum XColorSpace
  {
    /// <summary>
    /// The standard sRGB color space.
    /// </summary>
    Rgb,

    /// <summary>
    /// The CMYK color space. In this color space XColor.A exactly corresponds
    /// to the PDF k value and XColor.R, XColor.G and XColor.B are calculated with
    /// wonderful dark magic from the 4 CMYK values.
    /// </summary>
    Cmyk,

    /// <summary>
    /// Not yet implemented.
    /// </summary>
    GrayScale,
  }
}
