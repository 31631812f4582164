namespace Zendelor.AddIn.DContext
{
    /// <summary>
    /// Delegate for training id request events
    /// </summary>
    /// <param name="sender">The IRecoContextSpvTrainingDataProvider2 instance which is raising the event</param>
    /// <param name="e">The details of the event</param>
    public delegate void GetTrainingIdEventHandler(object sender, GetTrainingIdArgs e);
}
