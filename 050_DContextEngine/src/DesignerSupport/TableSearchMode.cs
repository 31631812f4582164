namespace DContextEngine.DesignerSupport
{
    /// <summary>
    /// The table search mode the designer passes to the table finder; 0 searches as in production.
    /// </summary>
    public enum TableSearchMode
    {
        SearchLikeProduction = 0,
    }
}
