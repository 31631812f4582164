namespace DContextEngine
{
    /// <summary>
    /// Lookup modes handed to the master-data database's FullMatch as its flags: the whole column
    /// value must equal the search value (0x01), with case ignored or, adding 0x02, kept.
    /// </summary>
    internal enum MatchModes
    {
        TABLE_COMPLETE = 0x01,
        EXACT = 0x03,
    }
}
