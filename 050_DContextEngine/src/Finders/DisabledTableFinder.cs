namespace DContextEngine.Finders
{
    /// <summary>
    ///  This class is completely empty. Purpose: Avoid accidental table finding in case that table analysis is disabled using the enableTableFinder Flag.
    /// </summary>
    class DisabledTableFinder: ITableFinder
    {
	    /// <summary>
	    /// Every member is a no-op or returns a constant, so callers run their usual table steps
	    /// unchanged and nothing reaches the output.
	    /// </summary>
	    public void ClearColumn (string Col)
	    {
	    }

	    public bool RemoveFooterLinesFromTable ()
	    {
            return false;
	    }

	    public void AddRowsToTarget (int Count)
	    {
	    }

        /// <summary>
        /// Always false, and IsEmpty always true, so callers see no table found.
        /// </summary>
        public bool HasTable { get { return false; } }

        public bool IsEmpty { get { return true; } }

        public void ClearRows() 
        {
        }

	    public void FormatSinglePrices ()
	    {
	    }

	    public void RawFormatPrices ()
	    {
	    }

        public void CalculatePosPriceUnit()
        {
        }

	    public void RemoveFooterLinesFromTable_Simple ()
	    {
	    }

	    public void RemoveOverlappingLinesFromTable (int dummy)
	    {
	    }

	    public void RemoveInvalidLinesFromTable (int dummy)
	    {
	    }

	    public void Process ()
	    {
	    }

    }
}
