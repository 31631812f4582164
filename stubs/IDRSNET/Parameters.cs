// Stands in for the OCR/imaging SDK's .NET wrapper IDRSNET: the iHQC compression parameters' settings.
namespace IDRSNET
{
    public partial class CIhqcParameters
    {
        public enum eCompressionLevel { eCompressionLevelI, eCompressionLevelIIa, eCompressionLevelIIb, eCompressionLevelIII }
        public enum eSegmentationMode { eSegmentationColor, eSegmentationBitonalAndColor, eSegmentationDualStream }
        public enum eQualityFactor { eQualityMinimalSize, eQualityVerySmallSize, eQualitySmallSize, eQualityFavorSize, eQualityMedium, eQualityFavorQuality, eQualityHigh, eQualityVeryHigh, eQualityMaximal }
    }
}
