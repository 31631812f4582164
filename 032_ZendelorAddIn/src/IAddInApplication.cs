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
#if DCONTEXTENGINE // needs 050_DContextEngine, not in the build

        ObjectFactory ObjectFactory
        {
            get;
        }
#endif

        void OnAddInInitialized(EAddInStartMode StartMode);
    }
    #endregion
}
