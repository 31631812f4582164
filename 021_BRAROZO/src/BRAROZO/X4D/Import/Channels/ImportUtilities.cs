/*
 * Turns configured import channels into runner objects and stores scanned page images on
 * documents. loadImportSettingsFromXML asks GetClients for the known clients and keeps the enabled
 * channels that belong to them. It builds one runner per channel kind and adds it to an
 * ImportModuleCollection keyed by config id, and CleanUpBatches later forwards to those runners.
 * ImportPages walks an image file page by page, and AssignImageBLOB stores each page on a child
 * document as an LZW TIFF or a JPEG, together with the source path.
 */
using System;
using System.IO;
using System.Collections.ObjectModel;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Drawing;
using System.Drawing.Imaging;
using BitMiracle.LibTiff.Classic;

using BRAROZO.X4D.Import.Properties;
using BRAROZO.X4D.Import.Common;
using BRAROZO.X4D.Import.Configuration.Configurations;
using BRAROZO.X4D.Import.Channels;

using Zendelor.DCore.Interop;
using Zendelor.DCID.Interop;

using Zendelor.Import.Interop;


namespace BRAROZO.X4D.Import.Channels
{
    /// <summary>
    /// Keys each runner by its ConfigId, so adding a second runner with the same config id throws.
    /// </summary>
    public class ImportModuleCollection : KeyedCollection<string, AbstractRunner> {
        protected override string GetKeyForItem(AbstractRunner item) {
            return item.ConfigId;
        }
    }
}

namespace BRAROZO.X4D.Import.Channels
{
    public class ImportUtilities
    {
        /// <summary>
        /// These are the kinds used by the type-to-kind map in loadImportSettingsFromXML; a
        /// configuration class without an entry there cannot be loaded.
        /// </summary>
        public enum ConfigTypes {
            Standard = 1,
            PlainFolder = 2,
            XMailFetcher = 3,
            VSTAAddIn = 4
        }

        private const string CNAME = "ImportUtilities";
        /// <summary>
        /// Filled by loadImportSettingsFromXML from GetClients and then read by its channel filter.
        /// </summary>
        internal static Dictionary<int, string> ClientsById = new Dictionary<int, string>();

        /// <summary>
        /// Disabled or inactive runners report 0 removed batches without touching the file system;
        /// otherwise the count comes from the runner's own clean-up.
        /// </summary>
        public static int CleanUpBatches(AbstractRunner importConfig, int maxBatchesToRemove) {
          if (!importConfig.IsEnabled) return 0;
          if (!importConfig.IsActive) return 0;
          return importConfig.CleanUpBatches(maxBatchesToRemove);
        }


        public static Dictionary<int, string> GetClients() {

            // This local dictionary is separate from the static ClientsById field of the same
            // name; the caller decides whether to store it.
            Dictionary<int, string> ClientsById = new Dictionary<int, string>();
            if (!Connection.Connected)
                return ClientsById;
            string ClientName;
            // In file-system mode the only client is the one of the current configuration, so the
            // result holds exactly one entry.
            if (Connection.useFileSystem) {
              CID CID = Globals.mController.Config.CID; 
              ClientName = CID.Control.Client;
              ClientsById.Add(Globals.mController.Config.ClientId, ClientName);
              return ClientsById;
            }
            object ClientList = Globals.mController.Config.GetClientList();

            if (ClientList == null)
                return ClientsById;
            // Each entry must be an object array with the int id at index 0 and the name at index
            // 1; a repeated id makes Dictionary.Add throw.
            foreach (object objClient in (object[])ClientList) {
                object[] objClientProps = (object[])objClient;
                int ClientId = (int)objClientProps[0];
                ClientName = (string)objClientProps[1];
                ClientsById.Add(ClientId, ClientName);
            }
            return ClientsById;
        }

        public static void loadImportSettingsFromXML(Scheduler importApp, ReadOnlyCollection<BasicConfiguration> ImportChannels,
          KeyedCollection<string, AbstractRunner> importConfigs, Dictionary<string, string> globalSettings) {
            if (importConfigs == null)
                throw new ArgumentNullException("ImportUtilities: Collection may not be null.", "importConfigs");
            // The check compares the exact runtime type name, so a class derived from
            // ImportModuleCollection is rejected too.
            if (importConfigs.GetType().Name != "ImportModuleCollection")
                throw new ArgumentException("ImportUtilities: Collection is not of correct type.", "importConfigs");
            if (globalSettings == null)
                throw new ArgumentNullException("ImportUtilities: Dictionary may not be null.", "globalSettings");

            Dictionary<Type, ConfigTypes> mapToId = new Dictionary<Type, ConfigTypes>();
            mapToId.Add(typeof(PlainFolderConfig), ConfigTypes.PlainFolder);
            mapToId.Add(typeof(StandardImportConfig), ConfigTypes.Standard);
            mapToId.Add(typeof(XMailFetcherConfig), ConfigTypes.XMailFetcher);
            mapToId.Add(typeof(VSTAAddInConfig), ConfigTypes.VSTAAddIn);

            ClientsById = GetClients();
            foreach (BasicConfiguration itChanDef in ImportChannels) {
                // Channels with a client id of zero or less are loaded whatever clients exist; a
                // positive id is loaded only if GetClients returned it. Example: ClientId 5 with
                // clients {3} is skipped, while ClientId 0 is loaded.
                if (!ClientsById.ContainsKey(itChanDef.ClientId) && itChanDef.ClientId > 0) continue;
                if (!itChanDef.IsEnabled) continue;
                Type type = itChanDef.GetType();
                // The lookup uses the exact configuration type; a type missing from mapToId throws
                // KeyNotFoundException.
                ConfigTypes configType = mapToId[type];
                string name = itChanDef.Id.ToString();
                if (name.Length > 0) {
                    AbstractRunner r = null;                    
                    switch (configType) {
                        case ConfigTypes.PlainFolder: {
                            r = new PlainFolderRunner(importApp, (PlainFolderConfig)itChanDef);
                            break;
                        }
                        case ConfigTypes.Standard: {
                            r = new StandardRunner(importApp, itChanDef);
                            break;
                        }
                        case ConfigTypes.VSTAAddIn: {
                            r = new VSTAAddInRunner(importApp, (VSTAAddInConfig)itChanDef);
                            break;
                        }
                        case ConfigTypes.XMailFetcher: {
                            r = new XMailFetcherRunner(importApp, itChanDef);
                            break;
                        }
                        default: {
                            throw new Exception("ImportUtilities: Unkown Client Type '"
                                    + configType + "' specified in .ini, ignoring ClientName: '" + name + "!");
                        }
                    }                                        
                    // Adding goes through ImportModuleCollection, so a duplicate ConfigId aborts
                    // the load with an exception and leaves the runners added so far in the
                    // collection.
                    if (r!=null)                    importConfigs.Add(r);
                    r.ResetCockpitWarnings();
                }
            }
        }


        public static void ImportPages(SuperDoc Doc, string FileName) {
            // The page count is read from the file again on each pass; each page gets its own
            // child document and is passed by index to AssignImageBLOB under "FScanImage".
            for (short i = 0; i < Zendelor.Import.Interop.Utils.GetImgPageCount(FileName); i++) {
                SuperDoc PageSD = Doc.CreateChild();
                AssignImageBLOB(PageSD, "FScanImage", FileName, i);
            }
        }

        #region BLOB functions
        private static void AssignBlobPath(SuperDoc PageSD, String PageProperty, String FileName) {
            // Only properties ending in "Image" have a companion path property; any other property
            // gets no path.
            if (!PageProperty.EndsWith("Image"))
              return;
            int i = PageProperty.IndexOf("Image");
            // Everything before the first "Image" is kept and "Path" is appended, e.g.
            // "FScanImage" becomes "FScanPath" and "FJpegImage" becomes "FJpegPath".
            String PropertyPath = String.Concat(PageProperty.Substring(0, i), "Path");
            // The limit is always read for "FScanPath" on the sheet level, whichever path property
            // is written. If FileName is longer than MaxSize (say 300 characters against 255),
            // only a warning is logged and the path property stays unset.
            int MaxSize = Globals.mController.Config.DocPropertyMaxSize((int)EDocLevel.crSheet, "FScanPath");
            if (MaxSize < FileName.Length)
                Logging.LogWarning("The path \"" + FileName
                    + "\" exceeds the size " + MaxSize + ". Please increase the size of "
                    + PropertyPath + " in the document model!");
            else
                PageSD.set_UserProperty(PropertyPath, FileName);
        }

        public static void AssignBLOB(SuperDoc PageSD, String PageProperty, String FileName) {
            AssignBlobPath(PageSD, PageProperty, FileName);
            // Unlike AssignImageBLOB, this stores the file bytes unchanged under PageProperty,
            // after the path has been set.
            FileStream fs = new FileStream(FileName, FileMode.Open, FileAccess.Read);
            long FileSize = fs.Length;
            byte[] FSize = new byte[FileSize];
            fs.Read(FSize, 0, (int)FileSize);
            PageSD.set_UserProperty(PageProperty, FSize);
            fs.Close();
        }

        public static void AssignImageBLOB(SuperDoc PageSD, String PageProperty, String ImageFileName, int Page = 0) {
            AssignBlobPath(PageSD, PageProperty, ImageFileName);
            FileStream fs = new FileStream(ImageFileName, FileMode.Open, FileAccess.Read);
            // Warning: This could be a security hole when feeding malicious
            // image files to the following functions!
            System.Drawing.Image img = System.Drawing.Image.FromStream(fs);
            String DocPropertyJpeg = "FJpegImage";
            // A count above 1 means a multi-page file whose requested page must be made active
            // before encoding.
            int FrameCount = img.GetFrameCount(FrameDimension.Page);            
            byte[] FSize; 
            MemoryStream ms = new MemoryStream();

            //follow the MSDN example how to convert from TIF to Jpeg
            //http://msdn.microsoft.com/en-us/library/system.drawing.image.save.aspx#Y2813            
            ImageCodecInfo jgpEncoder = null, tifEncoder = null;
            ImageCodecInfo[] codecs = ImageCodecInfo.GetImageEncoders();
            // The loop stops as soon as both the TIFF and the JPEG encoder have been found.
            foreach (ImageCodecInfo codec in codecs) {
                if (codec.MimeType == "image/tiff")
                    tifEncoder = codec;
                if (codec.MimeType == "image/jpeg")
                    jgpEncoder = codec;
                if (tifEncoder != null && jgpEncoder != null)
                    break;
            }
            EncoderParameters eps = new EncoderParameters(1);
            EncoderParameters jpegEp = new EncoderParameters(1);
            eps.Param[0] = new EncoderParameter(System.Drawing.Imaging.Encoder.Compression, (long)EncoderValue.CompressionLZW);
            // JPEG quality 50 on the 0 to 100 scale.
            jpegEp.Param[0] = new EncoderParameter(System.Drawing.Imaging.Encoder.Quality, (long)50);

            //the TIF encoder stores all TIF pages in the result tif
            //create one stream per page:
            if (FrameCount > 1)
                img.SelectActiveFrame(FrameDimension.Page, Page);
            // Writes only the currently active frame, so a multi-page file yields just the page
            // selected above; for a single-frame image Page is ignored.
            SaveLzwTiff(img, ms);
            // Exactly one of the two encodings is stored: the LZW TIFF under PageProperty, or the
            // JPEG when the requested property is "FJpegImage". The JPEG is still encoded in the
            // TIFF case.
            if (PageProperty != DocPropertyJpeg)
                PageSD.set_UserProperty(PageProperty, ms.ToArray());

            //the jpeg encoder uses only the first page
            ms = new MemoryStream(); //MUST be new StreamBuffer
            // A fresh stream is needed because ms.ToArray returns the whole buffer; reusing the
            // TIFF stream would append the JPEG bytes after the TIFF data.
            img.Save(ms, jgpEncoder, jpegEp);
            if (PageProperty == DocPropertyJpeg)
                PageSD.set_UserProperty(DocPropertyJpeg, ms.ToArray());

            // GDI+ requires the source stream to stay open for the lifetime of an image loaded
            // from it, so the image is disposed before fs is closed.
            img.Dispose();
            img = null;
            fs.Close();
        }

        /// <summary>
        /// Writes the active frame as an LZW TIFF with LibTiff: GDI+ on Mono writes the whole file whatever frame is
        /// active and no LZW.
        /// </summary>
        private static void SaveLzwTiff(System.Drawing.Image img, Stream stream) {
            // new Bitmap(img) copies the active frame into a standalone bitmap; the TIFF is
            // written into the caller's stream through LibTiff's client-stream interface.
            using (Bitmap frame = new Bitmap(img))
            using (Tiff tiff = Tiff.ClientOpen("page", "w", stream, new TiffStream())) {
                // Locking as 24bpp RGB converts any source format, so bilevel or grayscale pages
                // are stored as 8-bit three-channel RGB.
                BitmapData data = frame.LockBits(new Rectangle(0, 0, frame.Width, frame.Height), ImageLockMode.ReadOnly, PixelFormat.Format24bppRgb);
                tiff.SetField(TiffTag.IMAGEWIDTH, frame.Width);
                tiff.SetField(TiffTag.IMAGELENGTH, frame.Height);
                tiff.SetField(TiffTag.SAMPLESPERPIXEL, 3);
                tiff.SetField(TiffTag.BITSPERSAMPLE, 8);
                tiff.SetField(TiffTag.PHOTOMETRIC, Photometric.RGB);
                tiff.SetField(TiffTag.PLANARCONFIG, PlanarConfig.CONTIG);
                tiff.SetField(TiffTag.COMPRESSION, Compression.LZW);
                // One strip holds the whole image, so all rows go through the encoder as a single
                // LZW strip.
                tiff.SetField(TiffTag.ROWSPERSTRIP, frame.Height);
                tiff.SetField(TiffTag.XRESOLUTION, (double)img.HorizontalResolution);
                tiff.SetField(TiffTag.YRESOLUTION, (double)img.VerticalResolution);
                tiff.SetField(TiffTag.RESOLUTIONUNIT, ResUnit.INCH);
                // row holds exactly three bytes per pixel; the bitmap stride can be larger because
                // of padding, so each row is copied from Scan0 + y * Stride instead of as one
                // block.
                byte[] row = new byte[frame.Width * 3];
                for (int y = 0; y < frame.Height; y++) {
                    System.Runtime.InteropServices.Marshal.Copy(data.Scan0 + y * data.Stride, row, 0, row.Length);
                    // GDI+ keeps 24-bit pixels in memory as blue, green, red; swapping bytes 0 and
                    // 2 of each pixel gives the red-green-blue order declared by PHOTOMETRIC.
                    for (int x = 0; x < row.Length; x += 3) { byte blue = row[x]; row[x] = row[x + 2]; row[x + 2] = blue; }
                    tiff.WriteScanline(row, y);
                }
                // Writes the tags and the strip of this single page into the stream; the bits are
                // unlocked only after the last scanline has been copied.
                tiff.WriteDirectory();
                frame.UnlockBits(data);
            }
        }
        #endregion BLOB functions

    }
}
