namespace Zendelor.AddIn.DContext
{
    /// <summary>
    /// Delegate for value format events
    /// </summary>
    /// <param name="sender">The IRecoValueGeneratorSpv instance which is raising the event</param>
    /// <param name="e">The details of the event</param>
    public delegate void ValueFormatEventHandler(object sender, ValueFormatArgs e);
}
