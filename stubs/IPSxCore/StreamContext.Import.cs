// Stands in for the product's missing core IPSxCore: what an input plug-in (the connector import of 065) hands the stream:
// the next image read from a file, or the stop of the stream when it has no more; and whether office files are imported.
namespace IPSxCore
{
    public partial class StreamContext
    {
        /// <summary>The stream's state: 0 while it runs; an input that has no more images sets StatusStop.</summary>
        public int Status { get; set; }
        public const int StatusStop = 1;

        /// <summary>
        /// Makes the file at <paramref name="path"/> the stream's current image. <paramref name="local"/>: whether the input's
        /// local replacements and variables apply (no input here has any; the connector import passes false).
        /// </summary>
        public void SetImage(string path, bool local)
        {
            Global.Image = new Image { PathOnDisk = path };
        }
    }

    public static partial class SystemVariables
    {
        /// <summary>Office files (Word, Excel, PowerPoint) are imported too; off unless set.</summary>
        public static bool ImportOffice { get; set; }
    }
}
