/*
 * Plain data holders for a colour's three channels and an image's size values, with public fields
 * and no behaviour.
 */
namespace XExportExtension
{
    internal class IDRSNET_COLOR
    {
        public byte Blue;
        public byte Green;
        public byte Red;
    }

    internal class IDRSNET_IMAGE_SIZE
    {
        public uint Width;
        public uint Height;
        public uint ByteWidth;
        public uint ImageSize;
    }
}
