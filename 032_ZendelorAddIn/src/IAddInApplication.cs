namespace Zendelor.AddIn
{
    #region IAddInMethod interfaces
    /// <summary>
    /// The members every add-in application exposes to the add-in manager.
    /// </summary>
    interface IAddInApplication
    {
        DCore.Controller App
        {
            get;
        }

        bool PreviousHandlerCalled
        {
            get;
        }

        object PreviousHandlerResult
        {
            get;
        }

        ObjectFactory ObjectFactory
        {
            get;
        }

        void OnAddInInitialized(EAddInStartMode StartMode);
    }
    #endregion
}
