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
        Raw,
        // the DCat2 spellings: Equal and Similar by meaning; a match at a word's begin, inside a word, at a word's end
        Equal = Exact,
        Similar = Medium,
        WordBegin = 10,
        WordMiddle = 11,
        WordEnd = 12
    }
}
