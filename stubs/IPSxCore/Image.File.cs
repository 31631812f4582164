// Stands in for the product's missing core IPSxCore: an image of the stream that an input gave only as a file (PathOnDisk)
// gives its engine image from that file when it is asked for it.
using System;
using IDRSNET;

namespace IPSxCore
{
    public partial class Image
    {
        private CImage _idrsImage;

        /// <summary>
        /// The engine image read from PathOnDisk; null without a file. A file that is no image is an error, or, with
        /// SystemVariables.SkipInvalidImages, no image.
        /// </summary>
        private CImage LoadFromFile()
        {
            string path = PathOnDisk as string;
            if (string.IsNullOrEmpty(path) || !System.IO.File.Exists(path)) return null;
            try { return new CImage(Idrs.Instance, path); }
            catch (ArgumentException e)
            {
                if (SystemVariables.SkipInvalidImages is bool && (bool)SystemVariables.SkipInvalidImages) return null;
                throw new UserException("Invalid image '" + path + "'", e);
            }
        }
    }
}
