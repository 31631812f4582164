using System.Globalization;
using DContextEngine.Finders;

namespace DContextEngine
{
    /// <summary>
    /// The field-type handlers of the table finder (CFTH): each tells whether a candidate fits a
    /// column of its type and writes the value the way the result field takes it. A missing value
    /// (null) exports as the column's default value.
    /// </summary>
    internal abstract class CFTBase : IFieldType
    {
        protected abstract bool Fits(RegionDefinition ft, @field f, double dist);
        protected virtual string Format(RegionDefinition ft, string value) { return value; }

        public bool MatchField(RegionDefinition ft, @field f, bool strictmatch, double dist)
        {
            if (f == null || string.IsNullOrEmpty(f.value) || f.value.Trim().Length == 0) return false;
            return Fits(ft, f, strictmatch ? 1.0 : dist);
        }

        public bool MatchValue(RegionDefinition ft, IRecoItem Value)
        {
            return Value != null && MatchField(ft, new @field { value = Value.Value }, true, 1.0);
        }

        public string FormatForExport(RegionDefinition ft, IRecoItem Value)
        {
            string v = Value == null ? System.Convert.ToString(ft.DefaultValue, CultureInfo.InvariantCulture) : Value.Value;
            if (string.IsNullOrEmpty(v)) return v ?? "";
            return Format(ft, v);
        }
    }

    /// <summary>A master-data column: the pattern (if any) and the table lookup decide.</summary>
    internal class CFTDBLookup : CFTBase
    {
        protected override bool Fits(RegionDefinition ft, @field f, double dist) { return Matching.Value(f, ft, dist); }
    }

    /// <summary>A free column checked by its regular expression only.</summary>
    internal class CFTFormatted : CFTBase
    {
        protected override bool Fits(RegionDefinition ft, @field f, double dist)
        {
            return ft.RegExp.Length == 0 || RegBase.GetMatchDistByRE(ft.RegExp, ft.IgnoreCase, f.value.Trim()) == 0;
        }
    }

    internal class CFTAmount : CFTBase
    {
        protected override bool Fits(RegionDefinition ft, @field f, double dist) { return Matching.Amount(f.value); }
        protected override string Format(RegionDefinition ft, string value) { return Trim.Amount(value, true); }
    }

    /// <summary>An amount written with the column's number of decimals.</summary>
    internal class CFTDecimal : CFTAmount
    {
        protected override string Format(RegionDefinition ft, string value)
        {
            return modBase.tDblVal(Trim.Amount(value, true)).ToString("F" + ft.Precision, CultureInfo.InvariantCulture);
        }
    }

    internal class CFTDate : CFTBase
    {
        protected override bool Fits(RegionDefinition ft, @field f, double dist) { return Matching.Date(f.value); }
        protected override string Format(RegionDefinition ft, string value) { return Trim.Date(value); }
    }

    internal class CFTQuantity : CFTBase
    {
        protected override bool Fits(RegionDefinition ft, @field f, double dist) { return Matching.Quantity(f.value); }
        protected override string Format(RegionDefinition ft, string value) { return Trim.Quantity(value, true, false); }
    }

    internal class CFTPercentRate : CFTBase
    {
        protected override bool Fits(RegionDefinition ft, @field f, double dist) { return Matching.PercentRate(f.value); }
    }

    /// <summary>A column filled by a search-field (SF2) search: what it found is taken as it is.</summary>
    internal class CFT_SF2 : CFTBase
    {
        protected override bool Fits(RegionDefinition ft, @field f, double dist) { return true; }
    }
}
