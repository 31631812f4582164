// Stands in for the product's missing core IPSxCore: the feature licence (no licence is to be had here) and its volume metering.
namespace IPSxCore
{
    public partial class Feature
    {
        /// <summary>A licence check: invoice projects need an invoice licence, which no one holds here.</summary>
        public static bool HasAnyInvoice() { return false; }

        /// <summary>The licence's volume metering; there is no licence server here, so nothing is metered.</summary>
        public static void UpdateVolume() { }
    }
}
