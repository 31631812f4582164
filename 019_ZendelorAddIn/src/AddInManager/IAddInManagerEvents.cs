namespace Zendelor.AddIn.AddInManager
{
    /// <summary>
    /// Event interface of the extension manager as the add-in side sees it; it carries no members.
    /// </summary>
    public interface IAddInManagerEvents
    {
    }
}
