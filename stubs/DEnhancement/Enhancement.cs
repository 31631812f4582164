// Stand-in for the capture engine's image-enhancement COM library DEnhancement: despeckle of a 1-bit image
// (packed rows, most significant bit first, 1 = black), removing the 8-connected black objects that fall in the given limits.
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace DEnhancement
{
    public interface DespecklePar
    {
        int ObjectHeightMin { get; set; }
        int ObjectHeightMax { get; set; }
        int ObjectWidthMin { get; set; }
        int ObjectWidthMax { get; set; }
        int ObjectPixelCountMin { get; set; }
        int ObjectPixelCountMax { get; set; }
        int ReferenceResolutionX { get; set; }
        int ReferenceResolutionY { get; set; }
    }

    public interface Enhancement
    {
        void SetPixelArray(ref Array pixels, int width, int height, float resolutionX, float resolutionY);
        void Despeckle(DespecklePar par);
        void GetPixelArray(out Array pixels, out int width, out int height, out float resolutionX, out float resolutionY);
    }

    [Guid("BDE3C992-CF90-11D6-B487-0001021FE4AE")]
    public class DespeckleParClass : DespecklePar
    {
        public int ObjectHeightMin { get; set; }
        public int ObjectHeightMax { get; set; }
        public int ObjectWidthMin { get; set; }
        public int ObjectWidthMax { get; set; }
        public int ObjectPixelCountMin { get; set; }
        public int ObjectPixelCountMax { get; set; }
        public int ReferenceResolutionX { get; set; }
        public int ReferenceResolutionY { get; set; }
    }

    [Guid("2904DB7E-2BA9-11D6-9B71-00105A3BEAF7")]
    public class EnhancementClass : Enhancement
    {
        private byte[] _bits;
        private int _width, _height, _stride;
        private float _resX, _resY;

        public void SetPixelArray(ref Array pixels, int width, int height, float resolutionX, float resolutionY)
        {
            if (width <= 0 || height <= 0 || pixels == null || pixels.Length < height * ((width + 7) / 8))
                throw new ArgumentException("The pixel array does not hold a 1-bit image of that size.");
            _bits = (byte[])((byte[])pixels).Clone();
            _width = width; _height = height; _stride = _bits.Length / height;
            _resX = resolutionX; _resY = resolutionY;
        }

        public void GetPixelArray(out Array pixels, out int width, out int height, out float resolutionX, out float resolutionY)
        {
            pixels = (byte[])_bits.Clone();
            width = _width; height = _height; resolutionX = _resX; resolutionY = _resY;
        }

        private bool Black(int x, int y) { return (_bits[y * _stride + (x >> 3)] & (0x80 >> (x & 7))) != 0; }

        /// <summary>Clears each 8-connected black object whose pixel count, width and height lie within the limits
        /// (limits given at the reference resolution, scaled to the image's).</summary>
        public void Despeckle(DespecklePar par)
        {
            if (_bits == null) throw new InvalidOperationException("No image set.");
            double fx = par.ReferenceResolutionX > 0 ? _resX / par.ReferenceResolutionX : 1;
            double fy = par.ReferenceResolutionY > 0 ? _resY / par.ReferenceResolutionY : 1;
            var seen = new bool[_width * _height];
            var obj = new List<int>();
            var stack = new Stack<int>();
            for (int start = 0; start < seen.Length; start++)
            {
                if (seen[start] || !Black(start % _width, start / _width)) continue;
                obj.Clear(); stack.Push(start); seen[start] = true;
                int minX = _width, maxX = -1, minY = _height, maxY = -1;
                while (stack.Count > 0)
                {
                    int p = stack.Pop(), x = p % _width, y = p / _width;
                    obj.Add(p);
                    minX = Math.Min(minX, x); maxX = Math.Max(maxX, x); minY = Math.Min(minY, y); maxY = Math.Max(maxY, y);
                    for (int ny = Math.Max(0, y - 1); ny <= Math.Min(_height - 1, y + 1); ny++)
                        for (int nx = Math.Max(0, x - 1); nx <= Math.Min(_width - 1, x + 1); nx++)
                        {
                            int q = ny * _width + nx;
                            if (!seen[q] && Black(nx, ny)) { seen[q] = true; stack.Push(q); }
                        }
                }
                int w = maxX - minX + 1, h = maxY - minY + 1;
                if (obj.Count >= par.ObjectPixelCountMin * fx * fy && obj.Count <= par.ObjectPixelCountMax * fx * fy
                    && w >= par.ObjectWidthMin * fx && w <= par.ObjectWidthMax * fx && h >= par.ObjectHeightMin * fy && h <= par.ObjectHeightMax * fy)
                    foreach (int p in obj) _bits[(p / _width) * _stride + ((p % _width) >> 3)] &= (byte)~(0x80 >> (p % _width & 7));
            }
        }
    }
}
