using System.Drawing;
using System.Drawing.Imaging;
using System.Runtime.Serialization;
using BitMiracle.LibTiff.Classic;

namespace BRAROZO.X4D.Import.XImportExtension
{
    /// <summary>
    /// The text layer of a page in TIFF tag 37500, written and read with LibTiff: GDI+ on Mono drops the tag when it
    /// saves and does not read it.
    /// </summary>
    internal static class DocTextTag
    {
        const TiffTag Tag = (TiffTag)37500;
        static readonly Tiff.TiffExtendProc parent = Tiff.SetTagExtender(Extend);

        static void Extend(Tiff tif)
        {
            tif.MergeFieldInfo(new[] { new TiffFieldInfo(Tag, -1, -1, TiffType.UNDEFINED, FieldBit.Custom, true, true, "DocText") }, 1);
            if (parent != null) parent(tif);
        }

        public static void Write(string file, byte[] text)
        {
            using (Tiff tif = Tiff.Open(file, "r+"))
            {
                tif.SetField(Tag, text.Length, text);
                tif.RewriteDirectory();
            }
        }

        /// <summary>Hands the tag of the file on to the bitmap as its property item, as GDI+ on Windows reads it.</summary>
        public static Bitmap Read(string file, Bitmap bitmap)
        {
            using (Tiff tif = Tiff.Open(file, "r"))
            {
                FieldValue[] value = tif == null ? null : tif.GetField(Tag);
                if (value == null) return bitmap;
                PropertyItem item = (PropertyItem)FormatterServices.GetUninitializedObject(typeof(PropertyItem));
                item.Id = (int)Tag;
                item.Type = 1;
                item.Value = value[1].GetBytes();
                item.Len = item.Value.Length;
                bitmap.SetPropertyItem(item);
            }
            return bitmap;
        }
    }
}
