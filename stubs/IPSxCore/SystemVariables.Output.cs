// Stands in for the product's missing core IPSxCore: the system variables of the binarisation and the document output,
// set from the project's parameters (008 Project.Load) and read by the output context (018).
namespace IPSxCore
{
    public static partial class SystemVariables
    {
        /// <summary>Skipped images are exported too.</summary>
        public static bool ExportAll { get; set; }
        /// <summary>A black-and-white image saved before is binarised again.</summary>
        public static bool AlwaysBinarize { get; set; }
        public static bool BinarizationAdvanced { get; set; }
        /// <summary>The fixed threshold; -1 or below binarises adaptively.</summary>
        public static int BinarizationThreshold { get; set; } = -1;
        /// <summary>The smoothing level (the project reads its parameter as Yes/No, so it stays untyped here).</summary>
        public static dynamic BinarizationSmoothing { get; set; } = 0;
        /// <summary>The engine's PDF worker threads (0: its own choice).</summary>
        public static uint OutputDocumentPdfThreadCount { get; set; }
        public static ulong OutputDocumentMaximumMemoryConsumption { get; set; }
        public static uint OutputDocumentThreadMemoryUsage { get; set; }
        public static uint OutputDocumentThreadMemoryUsageImageLoading { get; set; }
    }
}
