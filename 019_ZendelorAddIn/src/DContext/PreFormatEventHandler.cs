namespace Zendelor.AddIn.DContext
{
    /// <summary>
    /// Delegate for pre format events
    /// </summary>
    /// <param name="sender">The IRecoValueGeneratorSpv instance which is raising the event</param>
    /// <param name="e">The details of the event</param>
    public delegate void PreFormatEventHandler(object sender, PreFormatArgs e);
}
