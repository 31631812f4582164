// Stands in for the IDRS OCR SDK .NET wrapper: the members that the project designer (026) calls.
using System;

namespace IDRSNET
{
    public partial class CImage
    {
        /// <summary>Loads the image file at path (a TIFF's first page), in place of the pixels held.</summary>
        public void Load(string path)
        {
            var bitmap = new System.Drawing.Bitmap(path);
            Dispose();
            Bitmap = bitmap;
        }
    }
}
