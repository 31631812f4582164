/*
 * Exposes a verification settings object from the interop layer by holding its interface and
 * forwarding each value property's read and write straight to it, with nothing cached locally.
 * Enum-typed properties convert between the add-in's enum and the interop enum of the same name by
 * numeric value. Named custom nodes are reached through a nested indexer object that is built once
 * per wrapper. Callers write CustomNode["name"] and get either null or a new DGraph wrapper.
 */
using System;
using System.Runtime.InteropServices;
using Zendelor.DCID.Interop;

namespace Zendelor.AddIn.DCID
{
    /// <summary>
    /// ComVisible(false) hides this wrapper from COM clients, so it serves managed callers only.
    /// </summary>
    [ComVisible(false), CLSCompliant(true)]
    public class VerifyBase
    {
        #region Members
        /// <summary>
        /// The interop object that every value property reads and writes. It is internal so the
        /// nested indexer can reach it through its owner. This class never reassigns it after
        /// construction.
        /// </summary>
        internal IVerifyBase m_InternalCOMObject;
        internal CustomNodeIndexer m_CustomNodeIndexer;

        [CLSCompliant(false)]
        public VerifyBase(IVerifyBase value)
        {
            // There is no null check here: a null value is stored as it is, and the first property
            // access then throws NullReferenceException.
            this.m_InternalCOMObject = value;
            // The indexer is built once here, so CustomNode returns the same indexer instance on
            // every read.
            m_CustomNodeIndexer = new CustomNodeIndexer(this);
        }

        #endregion

        #region Indexers
        public CustomNodeIndexer CustomNode
        {
            get { return this.m_CustomNodeIndexer; }
        }
        #endregion


        #region Properties
        public int AmountSeparator1
        {
            get { return this.m_InternalCOMObject.AmountSeparator1; }
            set { this.m_InternalCOMObject.AmountSeparator1 = value; }
        }

        public int AmountSeparator2
        {
            get { return this.m_InternalCOMObject.AmountSeparator2; }
            set { this.m_InternalCOMObject.AmountSeparator2 = value; }
        }

        public int DateSeparator
        {
            get { return this.m_InternalCOMObject.DateSeparator; }
            set { this.m_InternalCOMObject.DateSeparator = value; }
        }

        public EVerifyDateFieldFormat DateFieldFormat
        {
            // Explicit enum casts map by underlying number, not by member name, so both enums must
            // keep matching values. An interop value with no matching add-in member comes back as
            // an unnamed number rather than throwing.
            get { return (Zendelor.AddIn.DCID.EVerifyDateFieldFormat)this.m_InternalCOMObject.DateFieldFormat; }
            set { this.m_InternalCOMObject.DateFieldFormat = (Zendelor.DCID.Interop.EVerifyDateFieldFormat)value; }
        }

        public int EditFontSize
        {
            get { return this.m_InternalCOMObject.EditFontSize; }
            set { this.m_InternalCOMObject.EditFontSize = value; }
        }

        public int CaptionFontSize
        {
            get { return this.m_InternalCOMObject.CaptionFontSize; }
            set { this.m_InternalCOMObject.CaptionFontSize = value; }
        }

        public int FieldSpacing
        {
            get { return this.m_InternalCOMObject.FieldSpacing; }
            set { this.m_InternalCOMObject.FieldSpacing = value; }
        }

        public bool AllowGroupConfirmation
        {
            get { return this.m_InternalCOMObject.AllowGroupConfirmation; }
            set { this.m_InternalCOMObject.AllowGroupConfirmation = value; }
        }

        public bool ConfirmationAllDocs
        {
            get { return this.m_InternalCOMObject.ConfirmationAllDocs; }
            set { this.m_InternalCOMObject.ConfirmationAllDocs = value; }
        }

        public bool ConfirmationAllGroups
        {
            get { return this.m_InternalCOMObject.ConfirmationAllGroups; }
            set { this.m_InternalCOMObject.ConfirmationAllGroups = value; }
        }
        #endregion

        #region CustomNodeIndexer class for indexer
        /// <summary>
        /// A nested class gives the owner a string-keyed, named indexer, which C# cannot declare
        /// directly on a class. It holds the owning wrapper, not the interop object.
        /// </summary>
        public class CustomNodeIndexer
        {
            private VerifyBase m_Owner;
            public CustomNodeIndexer(VerifyBase Owner)
            {
                this.m_Owner = Owner;
            }

            // Note the name of the property is still Item!
            public Zendelor.AddIn.LibDGraph2.DGraph this[string Name]
            {
                // get_CustomNode is called twice, once for the null test and once to build the
                // wrapper. Each non-null read builds a new DGraph, so two reads of the same name
                // are not reference-equal. Here it is read-only, unlike the field-level indexer.
                get { return (m_Owner.m_InternalCOMObject.get_CustomNode(Name) == null ? null : new Zendelor.AddIn.LibDGraph2.DGraph(m_Owner.m_InternalCOMObject.get_CustomNode(Name))); }
            }
        }
        #endregion

    }


}
