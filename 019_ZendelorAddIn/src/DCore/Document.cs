/*
 * Wraps a COM document so add-in code can read its id and parent SuperDoc, get and set its state,
 * error state, error text and result, and report field edits back to the core. Values cross the
 * boundary by enum casts and by unwrapping add-in objects to their COM counterparts.
 */
using Zendelor.DCore.Interop;
using RID = Zendelor.AddIn.DRID.RID;
using Field = Zendelor.AddIn.DRID.Field;

namespace Zendelor.AddIn.DCore
{
    #region System usings

    #endregion

    #region User usings

    #endregion

    
    /// <summary>
    /// Proxy class to fullfill CLR Compliant guidelines
    /// /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    [global::System.CLSCompliant(true)]  
    public class Document
    {

        #region Constructors

        /// <summary>
        /// Initialization constructor
        /// </summary>
        /// <param name="value"></param>
        [global::System.CLSCompliant(false)]
        public Document(Zendelor.DCore.Interop.Document value)
        {
            m_InternalCOMObject = value;
        }

        [global::System.CLSCompliant(false)]
        public Document(Zendelor.DCore.Interop.DocumentClass value)
        {
            m_InternalCOMObject = value;
        }

        internal Zendelor.DCore.Interop.Document m_InternalCOMObject;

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

        public EDocState State
        {
            get
            {
				// State is converted between the add-in and interop EDocState by numeric cast in
				// both directions.
				return (Zendelor.AddIn.DCore.EDocState)m_InternalCOMObject.State;
            }
            set
            {
				m_InternalCOMObject.State = (Zendelor.DCore.Interop.EDocState)value;
            }
        }

        public int ErrorState
        {
            get
            {
				return (int)m_InternalCOMObject.ErrorState;
            }
            set
            {
				// ErrorState is exposed as a plain int and cast to the interop EErrorState on
				// write. C# enum casts do not check range, so any int is passed to the core as is.
				m_InternalCOMObject.ErrorState = (Zendelor.DCore.Interop.EErrorState)value;
            }
        }

        public string ErrorDescription
        {
            get
            {
				return m_InternalCOMObject.ErrorDescription;
            }
            set
            {
				m_InternalCOMObject.ErrorDescription = value;
            }
        }

        public global::Zendelor.AddIn.DRID.RID Result
        {
            get
            {
                return (m_InternalCOMObject.Result == null) ? null : new global::Zendelor.AddIn.DRID.RID(m_InternalCOMObject.Result);
            }

            set
            {
                // Assigning null clears the core's result; otherwise the RID's
                // m_InternalDerivedCOMObject is stored. A later read returns a new RID wrapper
                // around the stored object rather than the object that was assigned.
                if (value == null)
                   m_InternalCOMObject.Result = null;
                else
                   m_InternalCOMObject.Result = value.m_InternalDerivedCOMObject;
            }
        }

        public global::Zendelor.AddIn.DCore.SuperDoc SuperDoc
        {
            get
            {
                return (m_InternalCOMObject.SuperDoc == null) ? null : new global::Zendelor.AddIn.DCore.SuperDoc(m_InternalCOMObject.SuperDoc);
            }

        }

        #endregion

        public void ReportFieldEdit(Field Field, int KeyCount, bool ChangedByUser, int EditTime, int IdleTime)
        {
            // A null Field is passed to the core as null, and the counts and times go through
            // unchanged.
            m_InternalCOMObject.ReportFieldEdit(Field == null ? null : Field.m_InternalDerivedCOMObject, KeyCount, ChangedByUser, EditTime, IdleTime);
        }
    }
}
