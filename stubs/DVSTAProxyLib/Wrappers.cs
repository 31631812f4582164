// Stand-in for the add-in side wrappers Zendelor.AddIn.DCore.Controller and SuperDoc (019), which
// hold the engine's COM object in the private field m_InternalCOMObject.
namespace Zendelor.AddIn.DCore
{
    public class Controller
    {
        private Zendelor.DCore.Interop.Controller m_InternalCOMObject;

        public Controller(Zendelor.DCore.Interop.Controller comObject)
        {
            m_InternalCOMObject = comObject;
        }
    }

    public class SuperDoc
    {
        private Zendelor.DCore.Interop.SuperDoc m_InternalCOMObject;

        public SuperDoc(Zendelor.DCore.Interop.SuperDoc comObject)
        {
            m_InternalCOMObject = comObject;
        }
    }
}
