/*
 * Wraps a single verification field from the interop layer, forwarding its position, size, colour,
 * text, alignment and format properties to the interop object on each access. Rect, RegionTemplate
 * and DGraph results are wrapped in new objects per read, and a null interop result gives null.
 * Custom nodes go through a nested indexer that can both read and replace a node by name,
 * unwrapping a DGraph to its interop object on write. Name has no setter; renaming goes through
 * Rename.
 */
using Zendelor.DCID.Interop;
using Zendelor.AddIn.LibDGraph2;
using System;
using System.Runtime.InteropServices;
using Zendelor.LibDGraph2.Interop;

namespace Zendelor.AddIn.DCID
{
    [ComVisible(false), CLSCompliant(true)]
    public class VerifyField
    {
        #region Members
        /// <summary>
        /// Internal so that VerifyFields.MoveIn and VerifyDocument.GetRegionByField can hand the
        /// interop object on when a caller passes this wrapper.
        /// </summary>
        internal IVerifyField m_InternalCOMObject;
        internal CustomNodeIndexer m_CustomNodeIndexer;

        [CLSCompliant(false)]
        public VerifyField(IVerifyField value)
        {
            // There is no null check: a null value is stored, and the first member access then
            // throws NullReferenceException.
            this.m_InternalCOMObject = value;
            // Built once here, so CustomNode returns the same indexer on every read. The indexer
            // reaches the interop object through this wrapper.
            m_CustomNodeIndexer = new CustomNodeIndexer(this);
        }
        #endregion

        #region Properties
        /// <summary>
        /// Read-only here. The name changes only through Rename, which forwards to the interop
        /// Rename method.
        /// </summary>
        public string Name
        {
            get { return this.m_InternalCOMObject.Name; }
        }

        public string Tag
        {
            get { return this.m_InternalCOMObject.Tag; }
            set { this.m_InternalCOMObject.Tag = value; }
        }

        public EVerifyImageMode ImageMode
        {
            // The cast maps by numeric value between the add-in and interop enums, so their
            // members must keep matching numbers. An unmatched value passes through unnamed
            // instead of throwing.
            get { return (Zendelor.AddIn.DCID.EVerifyImageMode)this.m_InternalCOMObject.ImageMode; }
            set { this.m_InternalCOMObject.ImageMode = (Zendelor.DCID.Interop.EVerifyImageMode)value; }
        }

        /// <summary>
        /// There is no setter, and each read returns a new Rect. The interop property is read
        /// twice, once for the null test and once for the wrapper.
        /// </summary>
        public Rect ROI
        {
            get { return (m_InternalCOMObject.ROI == null ? null : new Rect(m_InternalCOMObject.ROI)); }
        }
        public int Width
        {
            get { return this.m_InternalCOMObject.Width; }
            set { this.m_InternalCOMObject.Width = value; }
        }

        public int BkColor
        {
            get { return this.m_InternalCOMObject.BkColor; }
            set { this.m_InternalCOMObject.BkColor = value; }
        }

        public int XPos
        {
            get { return this.m_InternalCOMObject.XPos; }
            set { this.m_InternalCOMObject.XPos = value; }
        }

        public int YPos
        {
            get { return this.m_InternalCOMObject.YPos; }
            set { this.m_InternalCOMObject.YPos = value; }
        }

        public bool Autoselect
        {
            get { return this.m_InternalCOMObject.Autoselect; }
            set { this.m_InternalCOMObject.Autoselect = value; }
        }
        #endregion

        #region Indexers
        public CustomNodeIndexer CustomNode
        {
            get { return this.m_CustomNodeIndexer; }
        }
        #endregion

        #region Properties
        /// <summary>
        /// Settable, unlike Name, and forwarded as a separate interop property.
        /// </summary>
        public string DisplayName
        {
            get { return this.m_InternalCOMObject.DisplayName; }
            set { this.m_InternalCOMObject.DisplayName = value; }
        }

        /// <summary>
        /// Each read builds a new RegionTemplate, or returns null when the interop property is
        /// null.
        /// </summary>
        public RegionTemplate RegionTemplate
        {
            get { return (m_InternalCOMObject.RegionTemplate == null ? null : new RegionTemplate(m_InternalCOMObject.RegionTemplate)); }
        }

        /// <summary>
        /// A separate interop property from ROI. Each is wrapped in its own new Rect on every read.
        /// </summary>
        public Rect StaticROI
        {
            get { return (m_InternalCOMObject.StaticROI == null ? null : new Rect(m_InternalCOMObject.StaticROI)); }
        }

        public string Info
        {
            get { return this.m_InternalCOMObject.Info; }
            set { this.m_InternalCOMObject.Info = value; }
        }

        public int Separator1
        {
            get { return this.m_InternalCOMObject.Separator1; }
            set { this.m_InternalCOMObject.Separator1 = value; }
        }

        public int Separator2
        {
            get { return this.m_InternalCOMObject.Separator2; }
            set { this.m_InternalCOMObject.Separator2 = value; }
        }

        /// <summary>
        /// Same numeric enum mapping as ImageMode, so DateFieldFormat values must line up between
        /// the two enum types.
        /// </summary>
        public EVerifyDateFieldFormat DateFieldFormat
        {
            get { return (Zendelor.AddIn.DCID.EVerifyDateFieldFormat)this.m_InternalCOMObject.DateFieldFormat; }
            set { this.m_InternalCOMObject.DateFieldFormat = (Zendelor.DCID.Interop.EVerifyDateFieldFormat)value; }
        }

        public EVerifyFieldAlignment Alignment
        {
            get { return (Zendelor.AddIn.DCID.EVerifyFieldAlignment)this.m_InternalCOMObject.Alignment; }
            set { this.m_InternalCOMObject.Alignment = (Zendelor.DCID.Interop.EVerifyFieldAlignment)value; }
        }

        public bool CaptionBold
        {
            get { return this.m_InternalCOMObject.CaptionBold; }
            set { this.m_InternalCOMObject.CaptionBold = value; }
        }

        public bool TextBold
        {
            get { return this.m_InternalCOMObject.TextBold; }
            set { this.m_InternalCOMObject.TextBold = value; }
        }
        #endregion

        #region Methods
        /// <summary>
        /// Forwards NewName unchanged, with no null or empty check. Any result or error comes from
        /// the interop method.
        /// </summary>
        public void Rename(string NewName)
        {
            this.m_InternalCOMObject.Rename(NewName);
        }
        #endregion

        #region CustomNodeIndexer class for indexer
        /// <summary>
        /// A nested class that gives the field a string-keyed, named indexer. Unlike the
        /// settings-level indexer, this one also has a setter.
        /// </summary>
        public class CustomNodeIndexer
        {
            private VerifyField m_Owner;
            public CustomNodeIndexer(VerifyField Owner)
            {
                this.m_Owner = Owner;
            }

            // Note the name of the property is still Item!
            public Zendelor.AddIn.LibDGraph2.DGraph this[string Name]
            {
                // get_CustomNode is called twice, once for the null test and once for the wrapper.
                // Each non-null read builds a new DGraph.
                get { return (m_Owner.m_InternalCOMObject.get_CustomNode(Name) == null ? null : new Zendelor.AddIn.LibDGraph2.DGraph(m_Owner.m_InternalCOMObject.get_CustomNode(Name))); }
                // A null value is passed through as null. Otherwise the interop object held inside
                // the DGraph wrapper is handed to set_CustomNode under the same Name.
                set { if (value == null) m_Owner.m_InternalCOMObject.set_CustomNode(Name, null); else m_Owner.m_InternalCOMObject.set_CustomNode(Name, value.m_InternalCOMObject); }
            }
        }
        #endregion

    }
}
