/*
 * Wraps a COM sheet, giving access to its id, parent SuperDoc, state, error state, error text, and
 * front and rear pages. Pages come back as new Page wrappers on each read, and state values cross
 * by enum casts in the same way as in Document.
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
    public class Sheet
    {

        #region Constructors

        /// <summary>
        /// Initialization constructor
        /// </summary>
        /// <param name="value"></param>

        [global::System.CLSCompliant(false)]
        public Sheet(Zendelor.DCore.Interop.Sheet value)
        {
            m_InternalCOMObject = value;
        }
        
        [global::System.CLSCompliant(false)]
        public Sheet(Zendelor.DCore.Interop.SheetClass value)
        {
            m_InternalCOMObject = value;
        }

        internal Zendelor.DCore.Interop.Sheet m_InternalCOMObject;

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

        public global::Zendelor.AddIn.DCore.SuperDoc SuperDoc
        {
            get
            {
                // A null SuperDoc stays null; otherwise a new wrapper is built on each read.
                return (m_InternalCOMObject.SuperDoc == null) ? null : new global::Zendelor.AddIn.DCore.SuperDoc(m_InternalCOMObject.SuperDoc);
            }

        }

        public EDocState State
        {
            get
            {
				return (Zendelor.AddIn.DCore.EDocState)m_InternalCOMObject.State;
            }
            set
            {
				// State and ErrorState use numeric enum casts in both directions, so the meaning
				// carries over only where the add-in and interop enums share numbering. ErrorState
				// is exposed as an int, and any value is passed on as is.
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

        public global::Zendelor.AddIn.DCore.Page FrontPage
        {
            get
            {
                // Either page may be null in the core and then reads as null. Otherwise every read
                // builds a new Page, which in turn creates its own image indexers.
                return (m_InternalCOMObject.FrontPage == null) ? null : new global::Zendelor.AddIn.DCore.Page(m_InternalCOMObject.FrontPage);
            }

        }

        public global::Zendelor.AddIn.DCore.Page RearPage
        {
            get
            {
                return (m_InternalCOMObject.RearPage == null) ? null : new global::Zendelor.AddIn.DCore.Page(m_InternalCOMObject.RearPage);
            }

        }

        #endregion
    }
}
