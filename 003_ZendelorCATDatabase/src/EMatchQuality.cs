namespace Zendelor.CAT.Database
{
    /// <summary>
    /// Members run from strictest to loosest, so Exact is 0 and Raw is 9; reordering or inserting
    /// members changes the stored and COM-visible values.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public enum EMatchQuality
    { Exact,
        OneError,
        TwoErrors,
        Pedantic,
        Safe,
        Medium,
        Fuzzy,
        Sloppy,
        Risky,
        Raw
    }
}
