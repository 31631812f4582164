/*
 * Wraps a COM page, exposing its id, sheet, side and result, and its images through two indexer
 * objects. Image reads and writes raw image bytes per EImageTag, and ImageType reads a string per
 * tag. Both indexers hold a back-reference to the Page and call its COM object at each access.
 */
using Zendelor.DCore.Interop;
using RID = Zendelor.AddIn.DRID.RID;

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
    public class Page
    {

        #region Constructors

        /// <summary>
        /// Initialization constructor
        /// </summary>
        /// <param name="value"></param>
        [global::System.CLSCompliant(false)]
        public Page(Zendelor.DCore.Interop.Page value)
        {
            m_InternalCOMObject = value;
            // The indexers are created once per Page wrapper, so Image and ImageType return the
            // same objects on every read of this wrapper; a fresh Page wrapper from Sheet gets new
            // indexers.
            m_ImageIndexer = new ImageIndexer(this);
            m_ImageTypeIndexer = new ImageTypeIndexer(this);
        }

        [global::System.CLSCompliant(false)]
        public Page(Zendelor.DCore.Interop.PageClass value)
        {
            m_InternalCOMObject = value;
            m_ImageIndexer = new ImageIndexer(this);
            m_ImageTypeIndexer = new ImageTypeIndexer(this);
        }

        internal Zendelor.DCore.Interop.Page m_InternalCOMObject;
        internal ImageIndexer m_ImageIndexer;
        internal ImageTypeIndexer m_ImageTypeIndexer;

        #endregion

        #region Public Methods

        /// <summary>
        /// Gives Page an indexed Image property, which C# properties cannot take directly; it keeps
        /// no data of its own beyond the owner.
        /// </summary>
        public class ImageIndexer
        {
            private Page m_Owner;
            public ImageIndexer(Page Owner)
            {
                m_Owner = Owner;
            }
            public byte[] this[EImageTag ImageTag]
            {
                get
                {
                    // The tag is cast by numeric value to the interop EImageTag. A null from the
                    // core stays null after the byte[] cast, while a value of any other type
                    // throws InvalidCastException.
                    return((byte[])m_Owner.m_InternalCOMObject.get_Image((Zendelor.DCore.Interop.EImageTag)ImageTag));
                }
                set
                {
                    // The byte array is handed to the core as given.
                    m_Owner.m_InternalCOMObject.set_Image((Zendelor.DCore.Interop.EImageTag)ImageTag, value);
                }
            }
        }

        public class ImageTypeIndexer
        {
            private Page m_Owner;
            public ImageTypeIndexer(Page Owner)
            {
                m_Owner = Owner;
            }
            public string this[EImageTag ImageTag]
            {
                get
                {
                    return m_Owner.m_InternalCOMObject.get_ImageType((Zendelor.DCore.Interop.EImageTag)ImageTag);
                }
            }
        }

        #endregion

        public string Id
        {
            get
            {
				return m_InternalCOMObject.Id;
            }
        }

        public global::Zendelor.AddIn.DCore.Sheet Sheet
        {
            get
            {
                return (m_InternalCOMObject.Sheet == null) ? null : new global::Zendelor.AddIn.DCore.Sheet(m_InternalCOMObject.Sheet);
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
                if (value == null)
                   m_InternalCOMObject.Result = null;
                else
                   m_InternalCOMObject.Result = value.m_InternalDerivedCOMObject;
            }
        }

        public ImageIndexer Image
        {
            get { return m_ImageIndexer; }
        }
        public ImageTypeIndexer ImageType
        {
            get { return m_ImageTypeIndexer; }
        }

        public global::Zendelor.AddIn.DRID.ESheetSide SheetSide
        {
            get
            {
				// The side is cast by number to the ESheetSide in the DRID namespace.
				return (Zendelor.AddIn.DRID.ESheetSide)m_InternalCOMObject.SheetSide;
            }
        }
    }
}
