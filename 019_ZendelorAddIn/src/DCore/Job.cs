/*
 * Wraps a COM job, exposing its id, its read-write Command and Result integers and the SuperDoc it
 * refers to, all forwarded to the COM object.
 */
using Zendelor.DCore.Interop;
namespace Zendelor.AddIn.DCore
{
    #region System usings

    #endregion

    #region User usings

    #endregion

    /// <summary>
    /// Proxy class to fullfill CLR Compliant guidelines
    /// 
    /// </summary>
    [global::System.CLSCompliant(true)]  
    [System.Runtime.InteropServices.ComVisible(false)]
    public class Job
    {

        #region Constructors

        /// <summary>
        /// Initialization constructor
        /// </summary>
        /// <param name="value"></param>

        [global::System.CLSCompliant(false)]
        public Job(Zendelor.DCore.Interop.Job value)
        {
            // Both constructors only store the reference, so a null value shows up as a
            // NullReferenceException on the first member access.
            m_InternalCOMObject = value;
        }
        [global::System.CLSCompliant(false)]
        public Job(Zendelor.DCore.Interop.JobClass value)
        {
            m_InternalCOMObject = value;
        }

        internal Zendelor.DCore.Interop.Job m_InternalCOMObject;

        #endregion


        #region Public Methods

        #endregion


        #region Public Properties

        public string Id
        {
            get
            {
				return m_InternalCOMObject.Id;
            }
        }

        public int Command
        {
            get
            {
				// Command and Result are plain ints passed both ways without conversion; what
				// their values mean is left to the core.
				return m_InternalCOMObject.Command;
            }
            set
            {
				m_InternalCOMObject.Command = value;
            }
        }

        public int Result
        {
            get
            {
				return m_InternalCOMObject.Result;
            }
            set
            {
				m_InternalCOMObject.Result = value;
            }
        }

        public global::Zendelor.AddIn.DCore.SuperDoc SuperDoc
        {
            get
            {
                // Each read asks the core twice and returns either null or a new SuperDoc wrapper,
                // so the result is worth keeping in a local when it is used repeatedly.
                return (m_InternalCOMObject.SuperDoc == null) ? null : new global::Zendelor.AddIn.DCore.SuperDoc(m_InternalCOMObject.SuperDoc);
            }

        }

        #endregion
    }
}
