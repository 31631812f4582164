namespace BRAROZO.X4D.CAT.FreeTextBuilder
{
  using Box = BRAROZO.X4D.CAT.Internal.Box;

  // ---------------------------------------------------------------------------
  /// <summary>
  /// Every instance represents a group of barcodes that the particular engine
  /// has recognized simultainously from a single image. It is further described
  /// by barcode engine ID and an array of supported barcode types.
  /// </summary>
  public class BarcodeResult
  {
    public string EngineId { get; set; }
    public string[] DisplayNames { get; set; }
    /// <summary>
    /// Can be null, and such a group is skipped when the document is written.
    /// </summary>
    public Barcode[] Barcodes { get; set; }
  }
}
