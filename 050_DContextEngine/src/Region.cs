/*
 * Describes extraction regions and maps each region type to the handler that formats its values.
 * RegionDefinition stores a region's lookup columns, conjunction groups, geometry and options, and
 * sends export formatting to its TypeHandler. CFTH.Init must run before Handler, because the
 * handler table is created only there. A region's TypeHandler is assigned outside these
 * constructors and must be set before formatting.
 */
using System;
using System.Collections.Generic;

namespace DContextEngine
{
    using DContextEngine.Finders;
    /// <summary>
    /// Settings for one region, filled in after construction through internal fields and setters.
    /// </summary>
    public class RegionDefinition
    {
        private String _Name = null;
        internal CRegionType RegionType;
        internal object DefaultValue;
        private bool _Required;
        internal String RegExp;
        internal bool IgnoreCase;
        internal String Tabelle;
        private String _ValueColumn = null;
        private String _KeyColumn = null;
        private List<Conjunctions> _KeyColumns = new List<Conjunctions>();
        private List<String> _CheckColumns = new List<String>();

        private String _ClassifierPrefix = null;

        private bool _IgnoreLeft = true;
        private bool _IgnoreRight = true;

        internal int Precision;
        internal int DienstRedirectField;
        internal int Index;
        internal IFieldType TypeHandler;

        internal System.Drawing.Rectangle GeoAbsolute;
        internal System.Drawing.Rectangle GeoRelative;
        internal String GeoBase;
        internal bool IsTrained;

        public bool Required
        {
            get { return _Required; }
            internal set { _Required = value; }
        }

        public String Name { get { return _Name; } }

        internal String ValueColumn
        {
            get { return _ValueColumn; }
            set { _ValueColumn = value; }
        }

        internal String KeyColumn
        {
            get { return _KeyColumn; }
            set { _KeyColumn = value; }
        }

        internal List<Conjunctions> KeyColumns { get { return _KeyColumns; } }
        internal List<String> CheckColumns { get { return _CheckColumns; } }

        public String ClassifierPrefix { get { return _ClassifierPrefix; } }

        public bool IgnoreLeft { get { return _IgnoreLeft; } set { _IgnoreLeft = value; } }

        public bool IgnoreRight { get { return _IgnoreRight; } set { _IgnoreRight = value; } }

        /// <summary>
        /// Chains to the two-argument constructor and then replaces its default border flags of
        /// true with the given values.
        /// </summary>
        internal RegionDefinition(String RegionName, String ClassifierPrefix, bool IgnoreLeft, bool IgnoreRight)
            : this(RegionName, ClassifierPrefix)
        {
            _IgnoreLeft = IgnoreLeft;
            _IgnoreRight = IgnoreRight;
            GeoAbsolute = System.Drawing.Rectangle.Empty;
            GeoRelative = System.Drawing.Rectangle.Empty;
        }

        /// <summary>
        /// Defaults: no index (-1), no redirect field (-1), precision 2, case-insensitive matching
        /// and empty expression and table names.
        /// </summary>
        internal RegionDefinition(String RegionName, String ClassifierPrefix)
        {
            _ClassifierPrefix = ClassifierPrefix;
            _Name = RegionName;
            DefaultValue = "";
            RegExp = "";
            IgnoreCase = true;
            Tabelle = "";
            Index = -1;
            GeoAbsolute = System.Drawing.Rectangle.Empty;
            GeoRelative = System.Drawing.Rectangle.Empty;
            Precision = 2;
            DienstRedirectField = -1;
        }

        /// <summary>
        /// Both members call TypeHandler, and DefaultExport passes null in place of a recognised
        /// item. A TypeHandler that was never assigned causes NullReferenceException.
        /// </summary>
        internal String FormatForExport(IRecoItem Value) { return TypeHandler.FormatForExport(this, Value); }
        internal String DefaultExport { get { return TypeHandler.FormatForExport(this, null); } }
        
    }

    /// <summary>
    /// Static table from region type to a field-type handler. It is rebuilt from scratch on each
    /// Init call.
    /// </summary>
    static class CFTH             // CFieldTypeHandler
    {
        static Dictionary<CRegionType, IFieldType> pFTH;
        internal static void Init(bool DecimalActive)
        {
            pFTH = new Dictionary<CRegionType, IFieldType>();
            pFTH[CRegionType.DBLookup] = new CFTDBLookup();
            // The DecimalActive flag selects which handler formats amounts.
            if (DecimalActive)
                pFTH[CRegionType.Amount] = new CFTDecimal();
            else
                pFTH[CRegionType.Amount] = new CFTAmount();
            pFTH[CRegionType.Date] = new CFTDate();
            pFTH[CRegionType.Quantity] = new CFTQuantity();
            pFTH[CRegionType.Percentrate] = new CFTPercentRate();
            pFTH[CRegionType.Formatted] = new CFTFormatted();
            pFTH[CRegionType.SF2] = new CFT_SF2();
            pFTH[CRegionType.SFLookupByRE] = new CFT_SF2(); // dirty: but we cannot use a fieldtype-object directly
        }

        /// <summary>
        /// Indexes the dictionary directly: a type that Init did not register throws
        /// KeyNotFoundException, and a call before Init throws NullReferenceException.
        /// </summary>
        internal static IFieldType Handler(CRegionType Typ)
        {
            return pFTH[Typ];
        }

    }
}
