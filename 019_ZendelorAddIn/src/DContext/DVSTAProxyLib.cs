/*
 * Exposes objects of the DContextEngine COM library through managed classes: match parameters,
 * database mapping sections, document split values and fields, field mappings, and recognition
 * items. Each wrapper holds one engine object in an internal field and forwards every member to
 * it, so the engine object remains the only place data lives. Properties that return another
 * engine object build a fresh wrapper on each read. Setters unwrap a wrapper back to its internal
 * field, and null is passed through as null in both directions. Integer engine values are cast to
 * and from the Context enums. CMatchParams also relays two engine events to managed subscribers
 * and writes their results back into the engine's event arguments.
 */
using System;
using System.Runtime.InteropServices;
using DContextEngine;
using Zendelor.AddIn.DRID;
using Zendelor.DCore.Interop;
using System.Drawing;

namespace Zendelor.AddIn.DContext 
{
    /// <summary>
    /// Wraps one engine match-parameter object. Apart from two flags that track event wiring, it
    /// keeps no state of its own. Every property reads and writes the engine object directly, so a
    /// change made here is seen by any other code that holds the same engine object.
    /// </summary>
    [ComVisible(false)]
    [CLSCompliant(true)]
    public class CMatchParams
    {
        /// <summary>
        /// The reference is stored as given and every member dereferences it, so a wrapper is
        /// usable only when built over a non-null engine object.
        /// </summary>
        [CLSCompliant(false)]
        public CMatchParams(DContextEngine.CMatchParams value)
        {
            this.m_InternalCOMObject = value;
        }
        
        /// <summary>
        /// Like the other string properties of this class, the value goes to the engine untouched:
        /// the wrapper neither trims, validates nor converts it.
        /// </summary>
        public string RegExp
        {
            get
            {                
                return this.m_InternalCOMObject.RegExp;                
            }
            set
            {
                this.m_InternalCOMObject.RegExp = value;                
            }
        }

        /// <summary>
        /// Boolean flags such as this one are plain pass-throughs. The wrapper applies no defaults,
        /// so a value read back is whatever the engine currently holds.
        /// </summary>
        public bool bNoCase
        {
            get
            {                
                return this.m_InternalCOMObject.bNoCase;                
            }
            set
            {
                this.m_InternalCOMObject.bNoCase = value;                
            }
        }

        public string Table
        {
            get
            {                
                return this.m_InternalCOMObject.Table;                
            }
            set
            {
                this.m_InternalCOMObject.Table = value;                
            }
        }

        public string Column
        {
            get
            {                
                return this.m_InternalCOMObject.Column;                
            }
            set
            {
                this.m_InternalCOMObject.Column = value;                
            }
        }

        public string ColumnNList
        {
            get
            {                
                return this.m_InternalCOMObject.ColumnNList;                
            }
            set
            {
                this.m_InternalCOMObject.ColumnNList = value;                
            }
        }

        public string FilterColumn
        {
          get
          {                
              return this.m_InternalCOMObject.FilterColumn;                
          }
          set
          {
              this.m_InternalCOMObject.FilterColumn = value;                
          }
        }

        public string FilterField
        {
          get
          {                
              return this.m_InternalCOMObject.FilterField;                
          }
          set
          {
              this.m_InternalCOMObject.FilterField = value;                
          }
        }

        /// <summary>
        /// The engine stores the mode as an int, and this property converts it in both directions.
        /// </summary>
        public Context.EMatchMode MatchMode
        {
            get
            {
                // Enum.ToObject does not check that the value is defined. If the engine holds 7
                // and EMatchMode has no member with value 7, the getter returns (EMatchMode)7
                // rather than throwing, so callers that switch on the result need a default
                // branch.
                return (Context.EMatchMode)System.Enum.ToObject(typeof(Context.EMatchMode), this.m_InternalCOMObject.MatchMode);
            }
            set
            {
                // The setter casts the enum to its integer value and stores that, so an undefined
                // enum value reaches the engine unchanged.
                this.m_InternalCOMObject.MatchMode = (int)value;
            }
        }

        public string PreFormatExp
        {
            get
            {
                return this.m_InternalCOMObject.PreFormatExp;
            }
            set
            {
                this.m_InternalCOMObject.PreFormatExp = value;
            }
        }

        public string ResultColumn
        {
            get
            {
                return this.m_InternalCOMObject.ResultColumn;
            }
            set
            {
                this.m_InternalCOMObject.ResultColumn = value;
            }
        }

        public bool bIgnoreLeadingZeros
        {
            get
            {
                return this.m_InternalCOMObject.bIgnoreLeadingZeros;
            }
            set
            {
                this.m_InternalCOMObject.bIgnoreLeadingZeros = value;

            }
        }

        /// <summary>
        /// The character set is handed over as one string. How the engine interprets it, together
        /// with bTrimLeft and bTrimRight below, is decided on the engine side, not here.
        /// </summary>
        public string TrimChars
        {
            get
            {
                return this.m_InternalCOMObject.TrimChars;
            }
            set
            {
                this.m_InternalCOMObject.TrimChars = value;
            }
        }

        public bool bTrimLeft
        {
            get
            {
                return this.m_InternalCOMObject.bTrimLeft;
            }
            set
            {
                this.m_InternalCOMObject.bTrimLeft = value;

            }
        }

        public bool bTrimRight
        {
            get
            {
                return this.m_InternalCOMObject.bTrimRight;
            }
            set
            {
                this.m_InternalCOMObject.bTrimRight = value;

            }
        }

        public bool bTrimOnMerge
        {
            get
            {
                return this.m_InternalCOMObject.bTrimOnMerge;
            }
            set
            {
                this.m_InternalCOMObject.bTrimOnMerge = value;

            }
        }

        public string SplitChars
        {
            get
            {
                return this.m_InternalCOMObject.SplitChars;
            }
            set
            {
                this.m_InternalCOMObject.SplitChars = value;
            }
        }

        /// <summary>
        /// The length is an int passed straight through, and the wrapper imposes no range. Zero or
        /// negative values are stored as given and reach the engine unchanged.
        /// </summary>
        public int MergeLength
        {
            get
            {
                return this.m_InternalCOMObject.MergeLength;
            }
            set
            {
                this.m_InternalCOMObject.MergeLength = value;

            }
        }

        public string MergeChar
        {
            get
            {
                return this.m_InternalCOMObject.MergeChar;
            }
            set
            {
                this.m_InternalCOMObject.MergeChar = value;
            }
        }

        public bool bMergeFarSegments
        {
            get
            {
                return this.m_InternalCOMObject.bMergeFarSegments;
            }
            set
            {
                this.m_InternalCOMObject.bMergeFarSegments = value;

            }
        }

        /// <summary>
        /// Same pass-through as the other string settings. Null or empty strings are forwarded
        /// unchanged.
        /// </summary>
        public string ExcludeFields
        {
            get
            {                
                return this.m_InternalCOMObject.ExcludeFields;               
            }
            set
            {
                this.m_InternalCOMObject.ExcludeFields = value;
            }
        }
        /// <summary>
        /// True while Context_PreFormatEvent is attached to the engine's PreFormatEvent. This keeps
        /// the engine side to at most one bridge, however many managed handlers subscribe.
        /// </summary>
        private bool m_PreFormatEvent_Registered = false;
        /// <summary>
        /// Internal so that other wrappers in the assembly can unwrap a CMatchParams the same way
        /// the setters further down unwrap their sibling wrappers.
        /// </summary>
        internal DContextEngine.CMatchParams m_InternalCOMObject;

        // Events
        private event PreFormatEventHandler m_PreFormatEvent = null;
        /// <summary>
        /// Custom accessors keep managed subscribers in m_PreFormatEvent and attach the engine-side
        /// bridge only while at least one subscriber exists.
        /// </summary>
        public event PreFormatEventHandler PreFormatEvent
        {
            add
            {
                // The handler is added to the managed list first, so it is already there if the
                // engine raises the event as soon as the bridge is attached.
                this.m_PreFormatEvent += value;
                // Only the first subscription attaches the bridge. With two subscribers A and B,
                // adding A attaches it and sets the flag, and adding B only extends the managed
                // list.
                if (m_PreFormatEvent_Registered == false)
                {
                    this.m_InternalCOMObject.PreFormatEvent += new DContextEngine.PreFormatEventHandler(this.Context_PreFormatEvent);
                    m_PreFormatEvent_Registered = true;
                }
            }
            remove
            {
                this.m_PreFormatEvent -= value;
                // Removing the last handler leaves the multicast field null. The invocation-list
                // length test covers a non-null delegate with no targets. Trace: with A and B
                // subscribed, removing A leaves B and the bridge stays attached; removing B
                // empties the list, detaches the bridge and clears the flag, so a later add
                // attaches it again.
                if ((this.m_PreFormatEvent == null) || (this.m_PreFormatEvent.GetInvocationList().Length == 0))
                {
                    // A new delegate over the same method and target compares equal to the one
                    // added earlier, so this call detaches the bridge that was attached.
                    this.m_InternalCOMObject.PreFormatEvent -= new DContextEngine.PreFormatEventHandler(this.Context_PreFormatEvent);
                    // Clearing the flag is what lets the next add re-attach the bridge. Without
                    // it, a later subscriber would never be called.
                    m_PreFormatEvent_Registered = false;
                }
            }
        }
        /// <summary>
        /// Bridge for the engine event. It wraps the engine arguments in a managed PreFormatArgs,
        /// raises the managed event with this wrapper as sender, and then copies the formatted
        /// string back into the engine's arguments.
        /// </summary>
        private void Context_PreFormatEvent(object sender, DContextEngine.PreFormatArgs e)
        {
            PreFormatArgs Arguments = new PreFormatArgs(e);
            this.OnPreFormatEvent(Arguments);

            // Every managed handler receives the same Arguments instance, so a later handler sees
            // and may overwrite what an earlier one set. Whatever FormatedString holds after the
            // last handler is the value the engine receives.
            e.FormatedString = Arguments.FormatedString;
        }
        /// <summary>
        /// Derived classes can override this to observe or change the arguments before, after or
        /// instead of the subscribed handlers. Skipping the base call means no subscriber is
        /// invoked.
        /// </summary>
        protected virtual void OnPreFormatEvent(PreFormatArgs e)
        {
            // The sender passed on is this wrapper, not the engine object that raised the event.
            if (this.m_PreFormatEvent != null) m_PreFormatEvent(this, e);
        }

        /// <summary>
        /// Tracks the engine-side bridge for CandidateCheckEvent in the same way
        /// m_PreFormatEvent_Registered does for PreFormatEvent. The two events are wired
        /// independently.
        /// </summary>
        private bool m_CandidateCheckEvent_Registered = false;
        // Events
        private event CandidateCheckEventHandler m_CandidateCheckEvent = null;
        /// <summary>
        /// Same subscribe and unsubscribe scheme as PreFormatEvent: the first managed handler
        /// attaches Context_CandidateCheckEvent to the engine, and the removal that empties the
        /// list detaches it.
        /// </summary>
        public event CandidateCheckEventHandler CandidateCheckEvent
        {
            add
            {
                this.m_CandidateCheckEvent += value;
                if (m_CandidateCheckEvent_Registered == false)
                {
                    this.m_InternalCOMObject.CandidateCheckEvent += new DContextEngine.CandidateCheckEventHandler(this.Context_CandidateCheckEvent);
                    m_CandidateCheckEvent_Registered = true;
                }
            }
            remove
            {
                this.m_CandidateCheckEvent -= value;
                // As with PreFormatEvent, a null list or an empty invocation list counts as having
                // no subscribers.
                if ((this.m_CandidateCheckEvent == null) || (this.m_CandidateCheckEvent.GetInvocationList().Length == 0))
                {
                    this.m_InternalCOMObject.CandidateCheckEvent -= new DContextEngine.CandidateCheckEventHandler(this.Context_CandidateCheckEvent);
                    m_CandidateCheckEvent_Registered = false;
                }
            }
        }
        /// <summary>
        /// Bridge for the engine's candidate check. Handlers receive a managed CandidateCheckArgs
        /// wrapping the engine arguments, and the decision they leave in Result is copied back.
        /// </summary>
        private void Context_CandidateCheckEvent(object sender, DContextEngine.CandidateCheckArgs e)
        {
            CandidateCheckArgs Arguments = new CandidateCheckArgs(e);
            this.OnCandidateCheckEvent(Arguments);

            // With several handlers, the Result set by the last one to run is the value the engine
            // receives.
            e.Result = Arguments.Result;
        }
        /// <summary>
        /// Overridable hook, like OnPreFormatEvent. The sender passed to subscribers is this
        /// wrapper.
        /// </summary>
        protected virtual void OnCandidateCheckEvent(CandidateCheckArgs e)
        {
            if (this.m_CandidateCheckEvent != null) m_CandidateCheckEvent(this, e);
        }

        /// <summary>
        /// Asks the engine for a copy and wraps it. The new wrapper has its own event lists and
        /// cleared bridge flags, so managed subscriptions on this instance are not carried over.
        /// </summary>
        public CMatchParams Clone()
        {
            DContextEngine.CMatchParams objResult = this.m_InternalCOMObject.Clone();
            // A null clone from the engine yields null here, rather than a wrapper whose every
            // member would fail.
            if (objResult == null)
            {
                return null;
            }
            else
            {
                return new CMatchParams(objResult);
            }
        }

    }

    /// <summary>
    /// Wraps the engine's database mapping, which groups six sub-sections: creditor, tax, own
    /// sales-tax id, month names, currencies and quantities. Each section is exposed through its
    /// own wrapper class.
    /// </summary>
    [ComVisible(false)]
    [CLSCompliant(true)]
    public class CDatabaseMapping
    {
        [CLSCompliant(false)]
        public CDatabaseMapping(DContextEngine.CDatabaseMapping value)
        {
            this.m_InternalCOMObject = value;
        }
        
        /// <summary>
        /// The getter reads the engine property twice, once for the null test and once to wrap it.
        /// Each non-null read builds a new CDatabaseCreditor, so comparing two results by reference
        /// always gives false.
        /// </summary>
        public CDatabaseCreditor CreditorData
        {
            get
            {
                if (this.m_InternalCOMObject.CreditorData == null)
                {
                    return null;
                }
                else
                {
                    return new CDatabaseCreditor(this.m_InternalCOMObject.CreditorData);
                }
            }
            // A non-null wrapper is unwrapped through its internal field, so the engine receives
            // the very object that wrapper holds. Later edits made through that wrapper therefore
            // act on the object now referenced by this mapping.
            set
            {
                if (value == null)
                {
                    this.m_InternalCOMObject.CreditorData = null;
                }
                else
                {
                    this.m_InternalCOMObject.CreditorData = value.m_InternalCOMObject;
                }
            }
        }
        
        /// <summary>
        /// Same wrap-on-read, unwrap-on-write scheme as CreditorData, for the tax section. A null
        /// on either side maps to null on the other.
        /// </summary>
        public CDatabaseTax TaxData
        {
            get
            {
                if (this.m_InternalCOMObject.TaxData == null)
                {
                    return null;
                }
                else
                {
                    return new CDatabaseTax(this.m_InternalCOMObject.TaxData);
                }
            }
            set
            {
                if (value == null)
                {
                    this.m_InternalCOMObject.TaxData = null;
                }
                else
                {
                    this.m_InternalCOMObject.TaxData = value.m_InternalCOMObject;
                }
            }
        }
        
        /// <summary>
        /// Same scheme for the own sales-tax id section, wrapped as CDatabaseOwnSalesTaxId.
        /// </summary>
        public CDatabaseOwnSalesTaxId OwnSalesTaxIdData
        {
            get
            {
                if (this.m_InternalCOMObject.OwnSalesTaxIdData == null)
                {
                    return null;
                }
                else
                {
                    return new CDatabaseOwnSalesTaxId(this.m_InternalCOMObject.OwnSalesTaxIdData);
                }
            }
            set
            {
                if (value == null)
                {
                    this.m_InternalCOMObject.OwnSalesTaxIdData = null;
                }
                else
                {
                    this.m_InternalCOMObject.OwnSalesTaxIdData = value.m_InternalCOMObject;
                }
            }
        }
        
        /// <summary>
        /// Same scheme for the month-name section. Reads yield a new CDatabaseMonthNames each time.
        /// </summary>
        public CDatabaseMonthNames MonthNames
        {
            get
            {
                if (this.m_InternalCOMObject.MonthNames == null)
                {
                    return null;
                }
                else
                {
                    return new CDatabaseMonthNames(this.m_InternalCOMObject.MonthNames);
                }
            }
            set
            {
                if (value == null)
                {
                    this.m_InternalCOMObject.MonthNames = null;
                }
                else
                {
                    this.m_InternalCOMObject.MonthNames = value.m_InternalCOMObject;
                }
            }
        }

        /// <summary>
        /// Same scheme for currencies. Assigning null clears the engine's reference instead of
        /// throwing.
        /// </summary>
        public CDatabaseCurrencies Currencies
        {
            get
            {
                if (this.m_InternalCOMObject.Currencies == null)
                {
                    return null;
                }
                else
                {
                    return new CDatabaseCurrencies(this.m_InternalCOMObject.Currencies);
                }
            }
            set
            {
                if (value == null)
                {
                    this.m_InternalCOMObject.Currencies = null;
                }
                else
                {
                    this.m_InternalCOMObject.Currencies = value.m_InternalCOMObject;
                }
            }
        }

        /// <summary>
        /// Same scheme for quantities, unwrapped through CDatabaseQuantities.m_InternalCOMObject on
        /// write.
        /// </summary>
        public CDatabaseQuantities Quantities
        {
            get
            {
                if (this.m_InternalCOMObject.Quantities == null)
                {
                    return null;
                }
                else
                {
                    return new CDatabaseQuantities(this.m_InternalCOMObject.Quantities);
                }
            }
            set
            {
                if (value == null)
                {
                    this.m_InternalCOMObject.Quantities = null;
                }
                else
                {
                    this.m_InternalCOMObject.Quantities = value.m_InternalCOMObject;
                }
            }
        }

        /// <summary>
        /// The engine mapping that every property above reads and writes. It is internal so that
        /// other code in the assembly can unwrap a CDatabaseMapping.
        /// </summary>
        internal DContextEngine.CDatabaseMapping m_InternalCOMObject;
    }

    /// <summary>
    /// Wraps the engine's document split values: a page name, a DocID flag, two read-only integers
    /// and an indexed list of CDocSplitField entries reached through DocSplitField.
    /// </summary>
    [ComVisible(false)]
    [CLSCompliant(true)]
    public class CDocSplitValues
    {
        [CLSCompliant(false)]
        public CDocSplitValues(DContextEngine.CDocSplitValues value)
        {
            this.m_InternalCOMObject = value;
            // The indexer is created once and handed back by DocSplitField on every read. It
            // resolves each index through its owner's current m_InternalCOMObject, so it follows
            // that field if the field is reassigned.
            this.m_DocSplitFieldIndexer = new DocSplitFieldIndexer(this);

        }
        
        public string PageName
        {
            get
            {
                return this.m_InternalCOMObject.PageName;
            }
            set
            {
                this.m_InternalCOMObject.PageName = value;                
            }
        }

        /// <summary>
        /// Despite its name, DocID is a bool forwarded as-is. Use it as the flag it is.
        /// </summary>
        public bool DocID
        {
            get
            {
                return this.m_InternalCOMObject.DocID;
            }
            set
            {
                this.m_InternalCOMObject.DocID = value;                
            }
        }

        /// <summary>
        /// Gives callers index syntax, as in values.DocSplitField[2], which forwards to the engine
        /// object's own indexer.
        /// </summary>
        public DocSplitFieldIndexer DocSplitField
        {
            get
            {
                return this.m_DocSplitFieldIndexer;
            }
        }
        /// <summary>
        /// Read-only: the engine value is exposed without a setter. Its meaning is fixed by the
        /// engine, together with DocSplitFieldl below.
        /// </summary>
        public int DocSplitFieldu
        {
            get
            {
                return this.m_InternalCOMObject.DocSplitFieldu;
            }
        }
        /// <summary>
        /// Read-only companion of DocSplitFieldu, also taken straight from the engine with no
        /// conversion.
        /// </summary>
        public int DocSplitFieldl
        {
            get
            {
                return this.m_InternalCOMObject.DocSplitFieldl;
            }
        }

        /// <summary>
        /// Nested helper that exists only to provide an indexer on CDocSplitValues. It keeps no
        /// data besides the owner it reads through.
        /// </summary>
        public class DocSplitFieldIndexer
        {
            private CDocSplitValues m_Owner;

            public DocSplitFieldIndexer(CDocSplitValues Owner)
            {
                this.m_Owner = Owner;
            }
            /// <summary>
            /// The index goes to the engine's indexer unchecked, so out-of-range handling is
            /// whatever the engine does. The getter queries the engine twice, once for the null
            /// test and once to wrap.
            /// </summary>
            public CDocSplitField this[int Index]
            {
                get
                {
                    if (this.m_Owner.m_InternalCOMObject[Index] == null)
                    {
                        return null;
                    }
                    else
                    {
                        return new CDocSplitField(this.m_Owner.m_InternalCOMObject[Index]);
                    }
                }
                // Assigning null stores null at that index. Otherwise the wrapped engine field
                // itself is stored, so the same CDocSplitField can end up at several indexes or in
                // several owners.
                set
                {
                    if (value == null)
                    {
                        this.m_Owner.m_InternalCOMObject[Index] = null;
                    }
                    else
                    {
                        this.m_Owner.m_InternalCOMObject[Index] = value.m_InternalCOMObject;
                    }
                }
            }
        }

        /// <summary>
        /// Internal and assigned once in the constructor. It is read by the DocSplitField property.
        /// </summary>
        internal CDocSplitValues.DocSplitFieldIndexer m_DocSplitFieldIndexer;
        internal DContextEngine.CDocSplitValues m_InternalCOMObject;
    }

    /// <summary>
    /// Wraps one engine document split field. It holds a target field name, two enum settings
    /// stored by the engine as ints, and LastValue.
    /// </summary>
    [ComVisible(false)]
    [CLSCompliant(true)]
    public class CDocSplitField
    {
        [CLSCompliant(false)]
        public CDocSplitField(DContextEngine.CDocSplitField value)
        {
            this.m_InternalCOMObject = value;
        }
        
        /// <summary>
        /// The name is forwarded unchanged. The wrapper does not check it against any field
        /// mapping.
        /// </summary>
        public string TargetField
        {
            get
            {
                return this.m_InternalCOMObject.TargetField;
            }
            set
            {
                this.m_InternalCOMObject.TargetField = value;
                
            }
        }
        //DocSplitMode is enum
        public Context.EDocSplitMode DocSplitMode
        {
            // Same unchecked Enum.ToObject conversion as CMatchParams.MatchMode: an engine int
            // with no matching EDocSplitMode member comes back as an undefined enum value.
            get
            {
                return (Context.EDocSplitMode)System.Enum.ToObject(typeof(Context.EDocSplitMode), this.m_InternalCOMObject.DocSplitMode);
            }
            set
            {
                // The setter stores the enum's integer value.
                this.m_InternalCOMObject.DocSplitMode = (int)value;
            }
        }
        //DocSplitType is enum
        public Context.EDocSplitType DocSplitType
        {
            get
            {
                // Converts the engine's int to EDocSplitType without checking that the value is
                // defined, in the same way as DocSplitMode.
                return (Context.EDocSplitType)System.Enum.ToObject(typeof(Context.EDocSplitType), this.m_InternalCOMObject.DocSplitType);
            }
            set
            {
                this.m_InternalCOMObject.DocSplitType = (int)value;
            }
        }
        /// <summary>
        /// A plain string pass-through. Any value kept here between documents is held in the engine
        /// object, not in this wrapper.
        /// </summary>
        public string LastValue
        {
            get
            {
                return this.m_InternalCOMObject.LastValue;
            }
            set
            {
                this.m_InternalCOMObject.LastValue = value;                
            }
        }

        internal DContextEngine.CDocSplitField m_InternalCOMObject;
    }

    /// <summary>
    /// Wraps the engine's field mapping as flat string properties. There are four numbered
    /// NetAmount, TaxAmount and TaxRate groups, one Currency1, three ExtraCharges, a run of
    /// Pos-prefixed position entries and the table name TableOfPositionData. Every one reads and
    /// writes the engine object directly.
    /// </summary>
    [ComVisible(false)]
    [CLSCompliant(true)]
    public class CFieldMapping
    {
        [CLSCompliant(false)]
        public CFieldMapping(DContextEngine.CFieldMapping value)
        {
            this.m_InternalCOMObject = value;
        }
        
        /// <summary>
        /// Like every property in this class, this is a string pass-through. Null and empty values
        /// reach the engine as given.
        /// </summary>
        public string CompanyCode
        {
            get
            {
                return this.m_InternalCOMObject.CompanyCode;
            }
            set
            {
                this.m_InternalCOMObject.CompanyCode = value;                
            }
        }

        public string CreditorId
        {
            get
            {
                return this.m_InternalCOMObject.CreditorId;
            }
            set
            {
                this.m_InternalCOMObject.CreditorId = value;                
            }
        }

        public string CreditorBankNumber
        {
            get
            {
                return this.m_InternalCOMObject.CreditorBankNumber;
            }
            set
            {
                this.m_InternalCOMObject.CreditorBankNumber = value;                
            }
        }

        public string CreditorAccountNumber
        {
            get
            {
                return this.m_InternalCOMObject.CreditorAccountNumber;
            }
            set
            {
                this.m_InternalCOMObject.CreditorAccountNumber = value;                
            }
        }

        public string CreditorIBAN
        {
            get
            {
                return this.m_InternalCOMObject.CreditorIBAN;
            }
            set
            {
                this.m_InternalCOMObject.CreditorIBAN = value;                
            }
        }

        public string CreditorSalesTaxId
        {
            get
            {
                return this.m_InternalCOMObject.CreditorSalesTaxId;
            }
            set
            {
                this.m_InternalCOMObject.CreditorSalesTaxId = value;                
            }
        }

        public string CreditorTaxId
        {
            get
            {
                return this.m_InternalCOMObject.CreditorTaxId;
            }
            set
            {
                this.m_InternalCOMObject.CreditorTaxId = value;                
            }
        }

        public string DocumentDate
        {
            get
            {
                return this.m_InternalCOMObject.DocumentDate;
            }
            set
            {
                this.m_InternalCOMObject.DocumentDate = value;                
            }
        }

        /// <summary>
        /// Only one currency entry exists, while amounts come in four numbered groups. Code that
        /// loops over the groups must not expect Currency2 to Currency4.
        /// </summary>
        public string Currency1
        {
            get
            {
                return this.m_InternalCOMObject.Currency1;
            }
            set
            {
                this.m_InternalCOMObject.Currency1 = value;                
            }
        }

        /// <summary>
        /// First of four parallel groups: NetAmount1 to 4, TaxAmount1 to 4 and TaxRate1 to 4 share
        /// their numbering. A new group would need all three properties added here as well as in
        /// the engine type.
        /// </summary>
        public string NetAmount1
        {
            get
            {
                return this.m_InternalCOMObject.NetAmount1;
            }
            set
            {
                this.m_InternalCOMObject.NetAmount1 = value;                
            }
        }
        
        public string TaxAmount1
        {
            get
            {
                return this.m_InternalCOMObject.TaxAmount1;
            }
            set
            {
                this.m_InternalCOMObject.TaxAmount1 = value;                
            }
        }

        public string TaxRate1
        {
            get
            {
                return this.m_InternalCOMObject.TaxRate1;
            }
            set
            {
                this.m_InternalCOMObject.TaxRate1 = value;                
            }
        }

        public string NetAmount2
        {
            get
            {
                return this.m_InternalCOMObject.NetAmount2;
            }
            set
            {
                this.m_InternalCOMObject.NetAmount2 = value;                
            }
        }
        
        public string TaxAmount2
        {
            get
            {
                return this.m_InternalCOMObject.TaxAmount2;
            }
            set
            {
                this.m_InternalCOMObject.TaxAmount2 = value;                
            }
        }

        public string TaxRate2
        {
            get
            {
                return this.m_InternalCOMObject.TaxRate2;
            }
            set
            {
                this.m_InternalCOMObject.TaxRate2 = value;                
            }
        }

        public string NetAmount3
        {
            get
            {
                return this.m_InternalCOMObject.NetAmount3;
            }
            set
            {
                this.m_InternalCOMObject.NetAmount3 = value;                
            }
        }
        
        public string TaxAmount3
        {
            get
            {
                return this.m_InternalCOMObject.TaxAmount3;
            }
            set
            {
                this.m_InternalCOMObject.TaxAmount3 = value;                
            }
        }

        public string TaxRate3
        {
            get
            {
                return this.m_InternalCOMObject.TaxRate3;
            }
            set
            {
                this.m_InternalCOMObject.TaxRate3 = value;                
            }
        }

        public string NetAmount4
        {
            get
            {
                return this.m_InternalCOMObject.NetAmount4;
            }
            set
            {
                this.m_InternalCOMObject.NetAmount4 = value;                
            }
        }
        
        public string TaxAmount4
        {
            get
            {
                return this.m_InternalCOMObject.TaxAmount4;
            }
            set
            {
                this.m_InternalCOMObject.TaxAmount4 = value;                
            }
        }

        public string TaxRate4
        {
            get
            {
                return this.m_InternalCOMObject.TaxRate4;
            }
            set
            {
                this.m_InternalCOMObject.TaxRate4 = value;                
            }
        }

        public string GrossAmount
        {
            get
            {
                return this.m_InternalCOMObject.GrossAmount;
            }
            set
            {
                this.m_InternalCOMObject.GrossAmount = value;                
            }
        }

        public string ValueOfGoods
        {
            get
            {
                return this.m_InternalCOMObject.ValueOfGoods;
            }
            set
            {
                this.m_InternalCOMObject.ValueOfGoods = value;                
            }
        }

        public string Discount
        {
            get
            {
                return this.m_InternalCOMObject.Discount;
            }
            set
            {
                this.m_InternalCOMObject.Discount = value;                
            }
        }

        /// <summary>
        /// ExtraCharges runs from 1 to 3 only, one fewer than the numbered amount groups above.
        /// </summary>
        public string ExtraCharges1
        {
            get
            {
                return this.m_InternalCOMObject.ExtraCharges1;
            }
            set
            {
                this.m_InternalCOMObject.ExtraCharges1 = value;                
            }
        }

        public string ExtraCharges2
        {
            get
            {
                return this.m_InternalCOMObject.ExtraCharges2;
            }
            set
            {
                this.m_InternalCOMObject.ExtraCharges2 = value;                
            }
        }

        public string ExtraCharges3
        {
            get
            {
                return this.m_InternalCOMObject.ExtraCharges3;
            }
            set
            {
                this.m_InternalCOMObject.ExtraCharges3 = value;                
            }
        }

        public string DocSplitId
        {
            get
            {
                return this.m_InternalCOMObject.DocSplitId;
            }
            set
            {
                this.m_InternalCOMObject.DocSplitId = value;                
            }
        }

        /// <summary>
        /// The Pos-prefixed properties from here to PosArticleText are the position-level entries,
        /// each a separate engine property forwarded unchanged.
        /// </summary>
        public string PosQuantity
        {
            get
            {
                return this.m_InternalCOMObject.PosQuantity;
            }
            set
            {
                this.m_InternalCOMObject.PosQuantity = value;                
            }
        }

        public string PosQuantityUnit
        {
            get
            {
                return this.m_InternalCOMObject.PosQuantityUnit;
            }
            set
            {
                this.m_InternalCOMObject.PosQuantityUnit = value;                
            }
        }

        public string PosSinglePrice
        {
            get
            {
                return this.m_InternalCOMObject.PosSinglePrice;
            }
            set
            {
                this.m_InternalCOMObject.PosSinglePrice = value;                
            }
        }

        public string PosDiscount
        {
            get
            {
                return this.m_InternalCOMObject.PosDiscount;
            }
            set
            {
                this.m_InternalCOMObject.PosDiscount = value;                
            }
        }

        public string PosDiscountRate
        {
            get
            {
                return this.m_InternalCOMObject.PosDiscountRate;
            }
            set
            {
                this.m_InternalCOMObject.PosDiscountRate = value;                
            }
        }

        public string PosExtraCharge
        {
            get
            {
                return this.m_InternalCOMObject.PosExtraCharge;
            }
            set
            {
                this.m_InternalCOMObject.PosExtraCharge = value;                
            }
        }

        public string PosPricingUnit
        {
            get
            {
                return this.m_InternalCOMObject.PosPricingUnit;
            }
            set
            {
                this.m_InternalCOMObject.PosPricingUnit = value;                
            }
        }

        public string PosTotalNetAmount
        {
            get
            {
                return this.m_InternalCOMObject.PosTotalNetAmount;
            }
            set
            {
                this.m_InternalCOMObject.PosTotalNetAmount = value;                
            }
        }

        public string PosArticleNumber
        {
            get
            {
                return this.m_InternalCOMObject.PosArticleNumber;
            }
            set
            {
                this.m_InternalCOMObject.PosArticleNumber = value;                
            }
        }

        public string PosArticleText
        {
            get
            {
                return this.m_InternalCOMObject.PosArticleText;
            }
            set
            {
                this.m_InternalCOMObject.PosArticleText = value;                
            }
        }

        /// <summary>
        /// Forwarded like the rest. The wrapper does not relate this value to the Pos entries.
        /// </summary>
        public string TableOfPositionData
        {
            get
            {
                return this.m_InternalCOMObject.TableOfPositionData;
            }
            set
            {
                this.m_InternalCOMObject.TableOfPositionData = value;                
            }
        }

        /// <summary>
        /// The engine field mapping behind every property of this class. It is internal so other
        /// code in the assembly can reach it.
        /// </summary>
        internal DContextEngine.CFieldMapping m_InternalCOMObject;
    }

    /// <summary>
    /// Wraps the month-name section of a database mapping. It is reached through
    /// CDatabaseMapping.MonthNames, which builds a new instance on each read.
    /// </summary>
    [ComVisible(false)]
    [CLSCompliant(true)]
    public class CDatabaseMonthNames
    {
        [CLSCompliant(false)]
        public CDatabaseMonthNames(DContextEngine.CDatabaseMonthNames value)
        {
            this.m_InternalCOMObject = value;
        }

        /// <summary>
        /// Name and the two column properties below are plain string pass-throughs with no
        /// validation in this wrapper.
        /// </summary>
        public string Name
        {
            get
            {
                return this.m_InternalCOMObject.Name;
            }
            set
            {
                this.m_InternalCOMObject.Name = value;                
            }
        }

        public string ColumnName
        {
            get
            {
                return this.m_InternalCOMObject.ColumnName;
            }
            set
            {
                this.m_InternalCOMObject.ColumnName = value;                
            }
        }

        public string ColumnMonthID
        {
            get
            {
                return this.m_InternalCOMObject.ColumnMonthID;
            }
            set
            {
                this.m_InternalCOMObject.ColumnMonthID = value;                
            }
        }

        /// <summary>
        /// This field is what CDatabaseMapping.MonthNames unwraps when a wrapper is assigned to it.
        /// </summary>
        internal DContextEngine.CDatabaseMonthNames m_InternalCOMObject;
    }

    /// <summary>
    /// Wraps the own sales-tax id section. It has a Name and one column property, both forwarded to
    /// the engine.
    /// </summary>
    [ComVisible(false)]
    [CLSCompliant(true)]
    public class CDatabaseOwnSalesTaxId
    {
        [CLSCompliant(false)]
        public CDatabaseOwnSalesTaxId(DContextEngine.CDatabaseOwnSalesTaxId value)
        {
            this.m_InternalCOMObject = value;
        }

        public string Name
        {
            get
            {
                return this.m_InternalCOMObject.Name;
            }
            set
            {
                this.m_InternalCOMObject.Name = value;                
            }
        }

        public string ColumnSalesTaxId
        {
            get
            {
                return this.m_InternalCOMObject.ColumnSalesTaxId;
            }
            set
            {
                this.m_InternalCOMObject.ColumnSalesTaxId = value;                
            }
        }

        /// <summary>
        /// Read directly by the CDatabaseMapping.OwnSalesTaxIdData setter.
        /// </summary>
        internal DContextEngine.CDatabaseOwnSalesTaxId m_InternalCOMObject;
    }

    /// <summary>
    /// Wraps the quantities section, which has a name plus key and value column properties.
    /// CDatabaseMapping.Quantities produces and consumes it.
    /// </summary>
    [ComVisible(false)]
    [CLSCompliant(true)]
    public class CDatabaseQuantities
    {
        [CLSCompliant(false)]
        public CDatabaseQuantities(DContextEngine.CDatabaseQuantities value)
        {
            this.m_InternalCOMObject = value;
        }

        public string Name
        {
            get
            {
                return this.m_InternalCOMObject.Name;
            }
            set
            {
                this.m_InternalCOMObject.Name = value;
            }
        }

        /// <summary>
        /// ColumnKey and ColumnValue are separate strings. The wrapper does not check that they
        /// differ or are non-empty.
        /// </summary>
        public string ColumnKey
        {
            get
            {
                return this.m_InternalCOMObject.ColumnKey;
            }
            set
            {
                this.m_InternalCOMObject.ColumnKey = value;
            }
        }

        public string ColumnValue
        {
            get
            {
                return this.m_InternalCOMObject.ColumnValue;
            }
            set
            {
                this.m_InternalCOMObject.ColumnValue = value;
            }
        }

        /// <summary>
        /// Read directly by the CDatabaseMapping.Quantities setter.
        /// </summary>
        internal DContextEngine.CDatabaseQuantities m_InternalCOMObject;
    }

    /// <summary>
    /// Wraps the tax section, which has a name, a country-code column and four numbered tax
    /// columns, all strings forwarded to the engine.
    /// </summary>
    [ComVisible(false)]
    [CLSCompliant(true)]
    public class CDatabaseTax
    {
        [CLSCompliant(false)]
        public CDatabaseTax(DContextEngine.CDatabaseTax value)
        {
            this.m_InternalCOMObject = value;
        }

        public string Name
        {
            get
            {
                return this.m_InternalCOMObject.Name;
            }
            set
            {
                this.m_InternalCOMObject.Name = value;
            }
        }

        public string ColumnCountryCode
        {
            get
            {
                return this.m_InternalCOMObject.ColumnCountryCode;
            }
            set
            {
                this.m_InternalCOMObject.ColumnCountryCode = value;
            }
        }

        /// <summary>
        /// ColumnTax1 to ColumnTax4 are independent pass-throughs. Leaving any of them null or
        /// empty is allowed at this level.
        /// </summary>
        public string ColumnTax1
        {
            get
            {
                return this.m_InternalCOMObject.ColumnTax1;
            }
            set
            {
                this.m_InternalCOMObject.ColumnTax1 = value;
            }
        }

        public string ColumnTax2
        {
            get
            {
                return this.m_InternalCOMObject.ColumnTax2;
            }
            set
            {
                this.m_InternalCOMObject.ColumnTax2 = value;
            }
        }

        public string ColumnTax3
        {
            get
            {
                return this.m_InternalCOMObject.ColumnTax3;
            }
            set
            {
                this.m_InternalCOMObject.ColumnTax3 = value;
            }
        }

        public string ColumnTax4
        {
            get
            {
                return this.m_InternalCOMObject.ColumnTax4;
            }
            set
            {
                this.m_InternalCOMObject.ColumnTax4 = value;
            }
        }

        /// <summary>
        /// Read directly by the CDatabaseMapping.TaxData setter.
        /// </summary>
        internal DContextEngine.CDatabaseTax m_InternalCOMObject;
    }

    /// <summary>
    /// Adapts one engine recognition item to the managed IRecoItem interface. Line is the only
    /// member with a setter; everything else is read straight from the engine object on each
    /// access, so a value can change between reads if the engine changes the item.
    /// </summary>
    internal class RecoItem : IRecoItem
    {
        internal DContextEngine.Finders.IRecoItem m_InternalCOMObject;
        /// <summary>
        /// The item is stored as given, with no null test, so every member depends on a non-null
        /// engine item.
        /// </summary>
        public RecoItem(DContextEngine.Finders.IRecoItem recoItem)
        {
            this.m_InternalCOMObject = recoItem;
        }
        public int Bottom
        {
            get
            {
                return this.m_InternalCOMObject.Bottom;
            }
        }

        /// <summary>
        /// Rectangle is a struct, so editing the returned value changes only the caller's copy and
        /// never the engine item. Use the engine's own members to move an item.
        /// </summary>
        public Rectangle BoundingBox
        {
            get
            {
                return this.m_InternalCOMObject.BoundingBox;
            }
        }

        /// <summary>
        /// Wraps the engine's clone in a new RecoItem. The result is always a new wrapper and is
        /// never null, because no null test is made on the clone.
        /// </summary>
        public IRecoItem Clone()
        {
            return new RecoItem(this.m_InternalCOMObject.Clone());                    
        }

        public string DBValue
        {
            get
            {
                return this.m_InternalCOMObject.DBValue;
            }
        }

        public int Index
        {
            get
            {
                return this.m_InternalCOMObject.Index;
            }
        }

        public bool IsSegmentEnd
        {
            get
            {
                return this.m_InternalCOMObject.IsSegmentEnd;
            }
        }

        public bool IsSegmentStart
        {
            get
            {
                return this.m_InternalCOMObject.IsSegmentStart;
            }
        }

        public int Left
        {
            get
            {
                return this.m_InternalCOMObject.Left;
            }
        }

        /// <summary>
        /// The only writable member. The new line value is stored on the engine item itself, so
        /// every wrapper over that item sees it.
        /// </summary>
        public int Line
        {
            get
            {
                return this.m_InternalCOMObject.Line;
            }
            set
            {
                this.m_InternalCOMObject.Line = value;
            }
        }

        /// <summary>
        /// The double is forwarded as the engine reports it. No scaling or clamping is applied
        /// here.
        /// </summary>
        public double MatchQuality
        {
            get
            {
                return this.m_InternalCOMObject.MatchQuality;
            }
        }

        public int Page
        {
            get
            {
                return this.m_InternalCOMObject.Page;
            }
        }

        /// <summary>
        /// RecoValue, DBValue and Value are three separate engine properties, each forwarded
        /// without any conversion between them.
        /// </summary>
        public string RecoValue
        {
            get
            {
                return this.m_InternalCOMObject.RecoValue;
            }
        }

        public int Right
        {
            get
            {
                return this.m_InternalCOMObject.Right;
            }
        }

        /// <summary>
        /// Row and Line are distinct engine values, and only Line can be changed through this
        /// wrapper.
        /// </summary>
        public int Row
        {
            get
            {
                return this.m_InternalCOMObject.Row;
            }
        }

        public int Top
        {
            get
            {
                return this.m_InternalCOMObject.Top;
            }
        }

        public string Value
        {
            get
            {
                return this.m_InternalCOMObject.Value;
            }
        }

    }
}
