// Stands in for the product core IPSxCore: the open-file filter of the image formats the designer's image picker offers.
using WPFLocalizeExtension.Engine;

namespace IPSxCore
{
    public partial class Image
    {
        public static string Filter
        {
            get { return Babl.GetString("AllImageFilesFilter"); }
        }
    }
}
