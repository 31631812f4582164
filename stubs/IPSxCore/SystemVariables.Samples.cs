// Stands in for the product's missing core IPSxCore: the sample image a project shows when its own is gone.
namespace IPSxCore
{
    public static partial class SystemVariables
    {
        /// <summary>The program's default sample image; the program's images are not here, so there is none (null), and a
        /// project whose sample is gone shows none.</summary>
        public static string GetDefaultSampleImage() { return null; }
    }
}
