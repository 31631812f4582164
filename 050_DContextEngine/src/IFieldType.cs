using BRAROZO.X4D.CAT.FreeText;
using BRAROZO.X4D.Context.Internal;

using Zendelor.DCID.Interop;
using Zendelor.DCore.Interop;
using Zendelor.DRecoResult.Interop;
using Zendelor.DRID.Interop;
using DContextEngine.Finders;


namespace DContextEngine
{
    /// <summary>
    /// This FieldType is used to analyze and decide a single field 
    /// It's selection inside the TablefindStrategy depends on the fieldtype of the RegionTemplate, which is equivalent to
    /// pieces of a puzzle and not a generic intelligent solution
    /// </summary>
    interface IFieldType
    {
        /// <summary>
        /// Tests a field against the definition; with strictmatch and dist the caller controls how
        /// tight the match has to be.
        /// </summary>
        bool MatchField(RegionDefinition ft, @field f, bool strictmatch, double dist);
        bool MatchValue(RegionDefinition ft, IRecoItem Value);
        /// <summary>
        /// Returns the value text in the form used for export, as defined by this field type.
        /// </summary>
        string FormatForExport(RegionDefinition ft, IRecoItem Value);
            
    }
}
