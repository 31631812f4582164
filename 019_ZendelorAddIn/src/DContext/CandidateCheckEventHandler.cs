namespace Zendelor.AddIn.DContext
{
    /// <summary>
    /// Delegate for candidate check events
    /// </summary>
    /// <param name="sender">The IRecoContextSupevisor2 instance which is raising the event</param>
    /// <param name="e">The details of the event</param>
    public delegate void CandidateCheckEventHandler(object sender, CandidateCheckArgs e);
}
