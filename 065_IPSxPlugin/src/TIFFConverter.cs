// The plug-in assembly's TIFF page splitter, which 065's import uses: each page of a multi-page TIFF written to a TIFF file
// of its own (System.Drawing).
using System.Drawing;
using System.Drawing.Imaging;

namespace IPSxPlugin
{
    public class TIFFConverter
    {
        public string Filename { get; set; }

        public int GetPageCount()
        {
            using (var image = System.Drawing.Image.FromFile(Filename)) return image.GetFrameCount(FrameDimension.Page);
        }

        /// <summary>A page of the file (1 to count).</summary>
        public bool IsPageAllowed(int count, int page) { return page >= 1 && page <= count; }

        /// <summary>Writes the allowed pages of 1 to count as "&lt;baseName&gt;&lt;page&gt;.tif".</summary>
        public void ConvertTIFF(int count, string baseName)
        {
            using (var image = System.Drawing.Image.FromFile(Filename))
            {
                for (int page = 1; page <= count; page++)
                {
                    if (!IsPageAllowed(count, page)) continue;
                    image.SelectActiveFrame(FrameDimension.Page, page - 1);
                    using (var bitmap = new Bitmap(image)) bitmap.Save(baseName + page + ".tif", ImageFormat.Tiff);
                }
            }
        }
    }
}
