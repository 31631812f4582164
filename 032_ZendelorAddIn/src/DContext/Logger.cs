/*
 * Static front for the scripting-support logger. Connect passes the controller's COM object, Log
 * forwards the message text, and Reset forwards the document's COM object.
 */
namespace Zendelor.AddIn.DContext
{
    public static class Logger
    {
        #region Logger methods

        public static void Connect(DCore.Controller AppObject)
        {
            BRAROZO.X4D.ScriptingSupport.Context.Logger.Connect(AppObject.m_InternalCOMObject);
        }

        public static void Log(string Message)
        {
            BRAROZO.X4D.ScriptingSupport.Context.Logger.Log(Message);
        }

        public static void Reset(DCore.SuperDoc DocSuper)
        {
            BRAROZO.X4D.ScriptingSupport.Context.Logger.Reset(DocSuper.m_InternalCOMObject);
        }
        #endregion
    }
}
