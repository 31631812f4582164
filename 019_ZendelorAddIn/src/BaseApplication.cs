using System;
using Zendelor.AddIn.DCore;

namespace Zendelor.AddIn
{
    /// <summary>
    /// Basisobjekt für Anwendungsanbindungen.
    /// </summary>
    public class BaseApplication
    {

        /// <summary>
        /// Das DCore-Controllerobjekt.
        /// </summary>
        [CLSCompliant(false)]
        protected Zendelor.DCore.Interop._Controller m_Controller;

        /// <summary>
        /// Controller like in the DCore library.
        /// </summary>
        protected Zendelor.AddIn.DCore.Controller m_DCoreWrapper;

        /// <summary>
        ///     
        ///               Das Objektfactory-Objekt
        ///           
        /// </summary>
#if DCONTEXTENGINE // Zendelor.AddIn.ObjectFactory (032) needs 050_DContextEngine
        protected ObjectFactory m_ObjectFactory;
#endif

        /// <summary>
        /// Gibt an  ob der Zugriff auf den Status des vorhergehenden Handlers zugelassen ist.
        /// </summary>
        protected bool m_PreviousHandlerStateAccessAllowed;

        /// <summary>
        /// Here we save the flag "Calling of previous handler" after execution of the event handler.
        /// </summary>
        protected bool m_PreviousHandlerCalled;

        /// <summary>
        /// Here we save the PreviousHandlerResult after execution of the event handler.
        /// </summary>
        protected object m_PreviousHandlerResult;

        /// <summary>
        ///     
        ///               Erzeugt eine neue Instanz der Klasse <see cref="BaseApplication" />.
        ///     
        /// </summary>
        internal BaseApplication()
        {
            m_Controller = null;
            m_DCoreWrapper = null;
            // Created once per application; Connect and Disconnect do not replace it.
#if DCONTEXTENGINE // Zendelor.AddIn.ObjectFactory (032) needs 050_DContextEngine
            m_ObjectFactory = new ObjectFactory();
#endif
            // Starts with access to the previous handler state disallowed until
            // SetPreviousHandlerState runs.
            ResetPreviousHandlerState();
        }

        /// <summary>
        /// Verbindung  DCore.
        /// </summary>
        /// <param name="Controller">Das aktuelle DCore-Objekt.</param> 
        internal virtual void Connect(Zendelor.DCore.Interop.ControllerClass Controller)
        {
            // The raw controller and its wrapper are set together so both always refer to the same
            // controller.
            m_Controller = Controller;
            m_DCoreWrapper = new DCore.Controller(Controller);
        }

        /// <summary>
        /// Verbindung zu DCore wird getrennt.
        /// </summary>
        internal virtual void Disconnect()
        {
            // The previous handler state and the object factory are left as they are on
            // disconnect.
            m_DCoreWrapper = null;
            m_Controller = null;
        }

        /// <summary>
        /// Legt den Status des aufgerufenen vorhergehenden Handlers fest.
        /// </summary>
        /// <param name="PreviousHandlerCalled">Ob der vorhergehende Handler aufgerufen wurde.</param>
        /// <param name="PreviousHandlerResult">Das Ergebnis vom Aufruf des vorhergehender Handlers.</param>
        internal virtual void SetPreviousHandlerState(bool PreviousHandlerCalled, object PreviousHandlerResult)
        {
            m_PreviousHandlerCalled = PreviousHandlerCalled;
            m_PreviousHandlerResult = PreviousHandlerResult;
            // Access is allowed only after both values are stored, so readers never see a half-set
            // state.
            m_PreviousHandlerStateAccessAllowed = true;
        }

        /// <summary>
        /// Setzt den Status des vorhergehenden Handlers zurück.
        /// </summary>
        internal virtual void ResetPreviousHandlerState()
        {
            // Clears the access flag together with both values, so stale results from an earlier
            // handler cannot be read.
            m_PreviousHandlerStateAccessAllowed = false;
            m_PreviousHandlerCalled = false;
            m_PreviousHandlerResult = null;
        }

    }
    
}
