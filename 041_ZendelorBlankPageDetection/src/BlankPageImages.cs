/*
 * Keeps a root folder and a list of BlankPageImage entries, each an id plus a file name relative
 * to that folder, and manages the image files on disk behind those entries. Ids are found by
 * linear search. New entries get a freshly written all-white page file. Entries flagged as deleted
 * are purged along with their files. The object can be stored and restored with BinaryFormatter,
 * whose reading goes through a nested binder that limits which types may be created, or with
 * XmlSerializer; both restore by copying the read values into the current instance.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using System.Xml.Serialization;

namespace Zendelor.BlankPageDetection
{
    /// <summary>
    /// Metadaten der Leerseitenbilder
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    [Serializable]
    public class BlankPageImages
    {
        /// <summary>
        /// Wurzelordner
        /// </summary>
        public string rootFolder { get { return _rootFolder; } set { _rootFolder = value; } }

        /// <summary>
        /// Liste der Leerseitenbilder
        /// </summary>
        public List<BlankPageImage> blankImageList { get { return _blankImageList; } set { _blankImageList = value; } }

        /// <summary>
        /// Relative file names are appended to this folder to build the paths used for existence
        /// checks, writing and deletion.
        /// </summary>
        private string _rootFolder = "";
        private List<BlankPageImage> _blankImageList = new List<BlankPageImage>();

        /// <summary>
        /// liefert index aus liste nach id
        /// </summary>
        /// <returns>index oder -1 wenn nicht vorhanden</returns>
        public int IndexOf(int id)
        {
            // A null list, which the public setter or a restore can produce, is treated as holding
            // no entries.
            if (blankImageList == null)
            {
                return -1;
            }
            int i = 0;
            // With duplicate ids, the index of the first match is returned.
            foreach (BlankPageImage item in blankImageList)
            {
                if (item.id == id)
                {
                    return i;
                }
                i++;
            }
            return -1;
        }

        /// <summary>
        /// Anzahl der behaltenen Bilder liefern
        /// </summary>
        /// <returns></returns>
        public int NondeletedImages()
        {
            if (blankImageList == null)
            {
                return 0;
            }

            // Entries still in the list but flagged as deleted are left out of the count, even
            // though their files may still exist.
            int c = 0;
            foreach (BlankPageImage item in blankImageList)
            {
                if (!item.deleted)
                {
                    c++;
                }
            }
            return c;
        }

        /// <summary>
        /// Löscht alle Bilder, die als als gelöscht gekennzeichnet sind
        /// </summary>
        public void RemoveDeletedImages()
        {
            if (blankImageList == null)
            {
                return;
            }

            // Walks backwards so that RemoveAt only shifts entries that were already visited.
            for (int i = blankImageList.Count - 1; i >= 0; i--)
            {
                BlankPageImage item = blankImageList[i];
                if (item.deleted)
                {
                    string fileName = rootFolder + "\\" + item.fileName;
                    // An entry whose file is already gone is dropped without trying a delete.
                    if (!File.Exists(fileName))
                    {
                        blankImageList.RemoveAt(i);
                        continue;
                    }
                    try
                    {                    
                        File.Delete(fileName);
                    }
                    catch (Exception)
                    {
                        // If the delete fails, the entry stays in the list still flagged, so a
                        // later call tries it again.
                        continue;
                    }
                    blankImageList.RemoveAt(i);
                }
            }
        }

        /// <summary>
        /// Erzeugt ein A4-Bild für die ID
        /// </summary>
        /// <param name="id"></param>
        public void CreateDefaultImage(int id)
        {
            // Ids must be unique; an existing id throws before any file is written.
            int foundIndex = IndexOf(id);
            if (foundIndex >= 0)
            {
                throw new Exception("Image ID already exists.");
            }

            // erzeuge eindeutigen bildnamen (hauptpfad + \\BlankPage<n>.tif)
            int j = 1;
            string newFileName = "";
            string relativeName = "";
            // Tries BlankPage1.tif, BlankPage2.tif and so on, and stops at the first name with no
            // existing file; the stored relative name keeps its leading backslash.
            do
            {
                relativeName = "\\BlankPage" + j.ToString() + ".tif";
                newFileName = rootFolder + relativeName;
                j++;
            }
            while (System.IO.File.Exists(newFileName));

            // The file is written before the entry is added, so if creating or writing the image
            // throws, the list stays unchanged.
            Bitmap bitmap = CreateBlankA4Image();
            WriteTiffG4(bitmap, newFileName);

            BlankPageImage newBlankImage = new BlankPageImage();
            blankImageList.Add(newBlankImage);
            newBlankImage.id = id;
            newBlankImage.fileName = relativeName;
        }

        private Bitmap CreateBlankA4Image()
        {
            // 2480 by 3508 pixels at 300 dpi gives about 8.27 by 11.69 inches.
            int width = 2480;
            int height = 3508;
            float dpi = 300;

            Bitmap outBitmap = new Bitmap(width, height, PixelFormat.Format24bppRgb);
            outBitmap.SetResolution(dpi, dpi);

            // The whole page is painted white; the 1-bit bitmap from DraneLio.BitmapTo1BitBitmap
            // then replaces it as the return value.
            Graphics grfx = Graphics.FromImage(outBitmap);

            grfx.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.Low;
            grfx.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighSpeed;
            grfx.FillRectangle(System.Drawing.Brushes.White, new Rectangle(0, 0, width, height));            
            grfx.Dispose();

            outBitmap = ObdaRia.DraneLio.BitmapTo1BitBitmap(outBitmap);

            return outBitmap;
        }

        private void WriteTiffG4(Bitmap bitmap, string fileName)
        {
            ImageCodecInfo encoderTiff = null;
            ImageCodecInfo[] encoders = ImageCodecInfo.GetImageEncoders();
            // Picks the first installed encoder whose MIME type is image/tiff; without one,
            // nothing is written and an exception is thrown.
            for (int j = 0; j < encoders.Length; j++)
            {
                if (encoders[j].MimeType == "image/tiff")
                {
                    encoderTiff = encoders[j];
                    break;
                }
            }
            if (encoderTiff == null)
            {
                throw new Exception("Missing TIFF encoder.");
            }

            System.Drawing.Imaging.Encoder myEncoder = System.Drawing.Imaging.Encoder.Compression;
            EncoderParameters myEncoderParameters = new EncoderParameters(1);
            // The only encoder parameter requests CCITT Group 4, a bilevel compression that
            // matches the 1-bit bitmap CreateBlankA4Image returns.
            EncoderParameter myEncoderParameter = new EncoderParameter(myEncoder, (long)EncoderValue.CompressionCCITT4);
            myEncoderParameters.Param[0] = myEncoderParameter;
            // FileMode.Create overwrites an existing file of the same name.
            FileStream fileStream = new FileStream(fileName, FileMode.Create);
            try { bitmap.Save(fileStream, encoderTiff, myEncoderParameters); }
            catch (NotImplementedException) { fileStream.SetLength(0); bitmap.Save(fileStream, ImageFormat.Png); } // libgdiplus writes no 1 bpp TIFF; PNG loads alike
            fileStream.Close();
        }

        /// <summary>
        /// Liefert einen eindeutigen Dateinamen, für das Speichern im Pfad
        /// </summary>
        /// <param name="sourceFile"></param>
        /// <returns></returns>
        public string UniqueDestinationImageFileName(string sourceFile)
        {
            // Only the source name is used, not its folder: C:\scan\page.tif gives page.tif, base
            // name page and extension .tif.
            FileInfo info = new FileInfo(sourceFile);
            string fileName = info.Name;
            string extension = info.Extension;
            string nameWithoutExtension = fileName.Remove(fileName.Length - extension.Length);
            int i = 1;
            string saveFileName = rootFolder + "\\" + fileName;
            // Numbering skips 1: if page.tif and page2.tif exist in the root folder, the loop
            // checks page2.tif, then page3.tif, and returns page3.tif.
            while (System.IO.File.Exists(saveFileName))
            {
                i++;
                saveFileName = rootFolder + "\\" + nameWithoutExtension + i.ToString() + extension;
            }
            // The result is relative to rootFolder, without a backslash. No file is created here,
            // so two calls before saving can return the same name.
            if (i == 1)
            {
                return fileName;
            }
            else
            {
                fileName = nameWithoutExtension + i.ToString() + extension;
                return fileName;
            }
        }

        /// <summary>
        /// serialisiert in stream
        /// </summary>
        /// <param name="stream"></param>
        public void Serialize(Stream stream)
        {
            // BinaryFormatter writes the private fields of the whole object graph, so the root
            // folder and every list entry are stored.
            BinaryFormatter binaryFormatter = new BinaryFormatter();
            binaryFormatter.Serialize(stream, this);
        }

        /// <summary>
        /// deserialisiert aus stream
        /// </summary>
        /// <param name="stream"></param>
        public void Deserialize(Stream stream)
        {
            BinaryFormatter binaryFormatter = new BinaryFormatter();
            // The binder is set before reading, so every type named in the stream must pass
            // BlankPageImagesBinder before an instance of it is created.
            binaryFormatter.Binder = new BlankPageImagesBinder();
            BlankPageImages blankPageImages = binaryFormatter.Deserialize(stream) as BlankPageImages;
            // Values are copied into this instance instead of replacing it, so existing references
            // to this object see the loaded state.
            _rootFolder = blankPageImages.rootFolder;
            _blankImageList = blankPageImages._blankImageList;
        }

        /// <summary>
        /// xml-serialisiert in stream
        /// </summary>
        /// <param name="stream"></param>
        public void XMLSerialize(Stream stream)
        {
            // XmlSerializer writes public read/write properties, so rootFolder and blankImageList
            // make up the XML.
            XmlSerializer serializer = new XmlSerializer(typeof(BlankPageImages));
            serializer.Serialize(stream, this);
        }

        /// <summary>
        /// xml-deserialisiert aus stream
        /// </summary>
        /// <param name="stream"></param>
        public void XMLDeserialize(Stream stream)
        {
            XmlSerializer serializer = new XmlSerializer(typeof(BlankPageImages));
            // Reads through those same public properties, then copies them into this instance like
            // Deserialize.
            BlankPageImages blankPageImages = serializer.Deserialize(stream) as BlankPageImages;
            _rootFolder = blankPageImages.rootFolder;
            _blankImageList = blankPageImages._blankImageList;
        }

        /// <summary>
        /// lässt beim Deserialisieren nur eigene und einfache Typen zu
        /// </summary>
        internal sealed class BlankPageImagesBinder : SerializationBinder
        {
            public override Type BindToType(string assemblyName, string typeName)
            {
                // The assembly-qualified name is resolved without throwing; a type that cannot be
                // found gives null and is rejected like a disallowed one.
                Type type = Type.GetType(typeName + ", " + assemblyName, false);
                if (type == null || !IsAllowed(type))
                {
                    throw new SerializationException("Type not allowed: " + typeName);
                }
                return type;
            }

            private static bool IsAllowed(Type type)
            {
                // Arrays are judged by their element type, recursively, so int[] passes while an
                // array of a disallowed class does not.
                if (type.IsArray)
                {
                    return IsAllowed(type.GetElementType());
                }
                // Any type from the assembly of BlankPageImages is accepted, including
                // BlankPageImages itself.
                if (type.Assembly == typeof(BlankPageImages).Assembly)
                {
                    return true;
                }
                if (type.IsPrimitive || type.IsEnum || type == typeof(string) || type == typeof(decimal) || type == typeof(DateTime))
                {
                    return true;
                }
                // List<T> passes only when T passes the same check, e.g. List<int>; every other
                // generic or framework type, such as Dictionary, falls through to false.
                if (type.IsGenericType && type.GetGenericTypeDefinition() == typeof(List<>))
                {
                    foreach (Type argument in type.GetGenericArguments())
                    {
                        if (!IsAllowed(argument))
                        {
                            return false;
                        }
                    }
                    return true;
                }
                return false;
            }
        }
    }
}
