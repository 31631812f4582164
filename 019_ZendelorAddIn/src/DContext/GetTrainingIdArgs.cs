using System;
using System.Runtime.InteropServices;
using Zendelor.AddIn.DCore;
using Zendelor.AddIn.DRID;

namespace Zendelor.AddIn.DContext
{

    /// <summary>
    /// Die Argumente für das Ereignis GetTrainingId.
    /// </summary>
    [ComVisible(false)]
    [CLSCompliant(true)]
    public class GetTrainingIdArgs : EventArgs
    {
        // Das Attribut HasInternalCOMObject kann nicht verwendet werden, da es
        // Probleme beim Importieren und Exportieren von Feldern gibt.
        internal DContextEngine.GetTrainingIdArgs m_InternalCOMObject;

        /// <summary>
        /// Gibt das Dokument zurück, das dem Feld entspricht.
        /// </summary>
        public SuperDoc SuperDoc
        {
            // A new wrapper is built on every read, so two reads never return the same instance;
            // compare by content, not by reference.
            get {
                // A null COM document maps to null rather than to a wrapper around null.
                if (m_InternalCOMObject.SuperDoc == null) { return null; }
                return new SuperDoc(m_InternalCOMObject.SuperDoc);
            }
        }

        /// <summary>
        /// Gibt das Ergebnis zurück, das dem Feld entspricht.
        /// </summary>
        public RID Result
        {
            get {
                // Same null mapping as SuperDoc; each read yields a fresh RID wrapper.
                if (m_InternalCOMObject.Result == null) { return null; }
                return new RID(m_InternalCOMObject.Result);
            }
        }

        /// <summary>
        /// Liest oder setzt die Anker-ID für die Trainings des ausgewählten Feldes.
        /// </summary>
        public string TrainingId
        {
            get { return m_InternalCOMObject.TrainingId; }
            // Writes go straight through to the COM event args, so the event source sees the new
            // ID after the handler returns.
            set { m_InternalCOMObject.TrainingId = value; }
        }

        /// <summary>
        /// Erstellt eine neue Instanz.
        /// </summary>
        [CLSCompliant(false)]
        public GetTrainingIdArgs(DContextEngine.GetTrainingIdArgs value)
        {
            // The COM args object is held, not copied; all properties read and write it live.
            m_InternalCOMObject = value;
        }

    }

}
