namespace DContextEngine
{
    /// <summary>
    /// Horizontal alignment; Undefined is 0 and so is the default value.
    /// </summary>
    public enum Alignments
    {
        Undefined = 0,
        Left = 1,
        Centered = 2,
        Right = 3,
        Default = Undefined // the add-in side's spelling (019)
    }
}
