// Members of the CAT library's character sets and deviation limits that the context engine (050) calls.
namespace BRAROZO.X4D.CAT
{
  public partial class CharSet
  {
    /// <summary>An empty simple set; fill it through SimpleString.</summary>
    public CharSet() : this("", false) { }
  }

  public partial class MaxDeviation
  {
    /// <summary>The errors a match may have in all, in whole errors (_iGlb counts hundredths).</summary>
    public int Total { get { return _iGlb / 100; } set { _iGlb = value * 100; } }
  }
}
