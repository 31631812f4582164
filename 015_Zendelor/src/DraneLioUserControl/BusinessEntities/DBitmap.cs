using System;
using System.Drawing;
using System.Drawing.Imaging;


using Zendelor.DraneLioUserControl.DGraphics;


namespace Zendelor.DraneLioUserControl.BusinessEntities
{
    ///<summary>
    ///This class is dedicated to holde the real data of an image.
    ///The object is able to read and write dataname from a file and blob and give information about
    ///the physical size of the image. It implements a clone function, crop a region as well as 
    ///make a rotation by a given angle of the image.
    ///It will be the central part of a complex image object. 
    ///</summary>
    public class DBitmap
    {
        private const String Package = "DBitmap::";

        public DBitmap()
        {
        }

        /// <summary>
        /// When clone is false, this DBitmap takes over the given image, and Clear will dispose it.
        /// </summary>
        public DBitmap(System.Drawing.Image bitmap, bool clone)
        {
            if (clone)
                _image = (Image) bitmap.Clone();
            else
                _image = bitmap;
        }

        public long HBitmap
        {
            set
            {
                if (_image != null)
                    _image.Dispose();

                // The handle's pixels are copied into a new managed image. The caller keeps the
                // handle and must free it.
                _image = System.Drawing.Image.FromHbitmap(new IntPtr(value));
            }
            get
            {
                if (_image != null)
                {
                    // Each read creates a new GDI bitmap handle, which the caller has to release.
                    // The cast fails when the image is a metafile.
                    return ((Bitmap)_image).GetHbitmap().ToInt64();
                }
                return 0;
            }
        }



        private bool _isActive = false;


        private Image _image = null;

        private System.IO.MemoryStream _stream = null;

        public System.Drawing.Image InternalImage
        {
            get
            {
                myLog("get_InternalBitmap", "Called");

                return _image;
            }
        }


        public System.Drawing.Bitmap InternalBitmap
        {
            get
            {
                myLog("get_InternalBitmap", "Called");

                return (Bitmap) _image;
            }
        }


    
        public bool IsActive
        {
            get { return _isActive; }
            set { _isActive = value; }
        }

        private void myLog(String function, String msg)
        {
        }

        /// <summary>
        /// The image is disposed even while IsActive is true. The flag only matters for logging.
        /// </summary>
        public void Clear()    // do not dispose while still using
        {
            if (_isActive)
                myLog("Clear", "Image still in using");

            myLog("Clear", "Enter function");

            if (_image != null)
            {
                myLog("Clear", "Image disposing");
                _image.Dispose();
                myLog("Clear", "Image disposed");
            }

            _image = null;

            if (_stream != null)
                _stream.Dispose();
            _stream = null;

            myLog("Clear", "Exit function");
        }

        public void LoadImageFromHBitmap( IntPtr hBitmap)
        {
            Clear();

            _image = System.Drawing.Image.FromHbitmap(hBitmap);
        }

        public void LoadFromBLOB(Object param) // do not dispose while still using
        {
            myLog("LoadFromBLOB", "Enter");

            Clear();

            if (param != null)
            {
                // A non-null value that is not a byte array makes blob null, and reading Length
                // then throws.
                byte[] blob = param as byte[];

                myLog("LoadFromBLOB", "Size " + blob.Length);

                // An empty blob leaves the object with no image, because Clear has already run.
                if (blob.Length > 0)
                {
                    System.IO.MemoryStream ms = new System.IO.MemoryStream(blob, false);

                    _image = Image.FromStream(ms);

                    // GDI+ may need the stream for the whole life of an image loaded from it, so
                    // it is kept open and released in Clear.
                    _stream = ms;
                }
            }

            myLog("LoadFromBLOB", "Exit");
        }

        public void LoadFromFile(string path, bool openExclusive)
        {
            myLog("LoadFromFile", "Enter function");

            Clear();

            myLog("LoadFromFile", "Load file: " + path);
            myLog("LoadFromFile", "openExclusive: " + openExclusive.ToString());

            if (openExclusive)
            {
                // Image.FromFile keeps the file locked until the image is disposed.
                _image = Image.FromFile(path);
            }
            else
            {
                // Without exclusive mode, the whole file is copied into memory first, so the file
                // is not tied to the image.
                System.IO.FileStream fs = new System.IO.FileStream(path, System.IO.FileMode.Open, System.IO.FileAccess.Read);
                byte[] bay = new byte[fs.Length];
                fs.Read(bay, 0, (int)fs.Length);
                System.IO.MemoryStream ms = new System.IO.MemoryStream(bay);
                _image = Image.FromStream(ms);
                _stream = ms;
                fs.Close();
                fs.Dispose();
            }

            myLog("LoadFromFile", "Exit function");
        }

        public DBitmap Clone()
        {
            return new DBitmap(_image, true);
        }

        public DBitmap Cut(Rectangle rect)
        {
            // Tools.Cut and Tools.RotateImage return new images, and the new DBitmap takes them
            // without cloning. The source stays with this object.
            return new DBitmap(Tools.Cut(_image, rect), false);
        }

        public DBitmap Rotate(float angle)
        {
            return new DBitmap(Tools.RotateImage(_image, angle), false);
        }

        /// <summary>
        /// This function rotates the image and disposes the old one, to avoide
        /// the creating (clone; temporarly) a second one istance of the Image. 
        /// Diposible the image is dangerous, due to it has been referenced. When you
        /// clone a image yoy would see that, because everythin is done for you.
        /// </summary>
        /// <param name="angle">The angle value before start the rotation.</param>
        public void Rotate2(float angle)
        {

            Image tmp = _image;

            _image = Tools.RotateImage(_image, angle);
            // The old image is disposed after the rotated copy exists, so anyone still holding the
            // old image has a disposed object.
            tmp.Dispose();

        }



        /// <summary>
        /// Return the physical height value of the image
        /// </summary>
        public int Height
        {
            get
            {
                if (_image == null)
                    return 0;

                return _image.Height;
            }
        }

        /// <summary>
        /// Return the physical width value of the image
        /// </summary>
        public int Width
        {
            get
            {
                if (_image == null)
                    return 0;

                return _image.Width;
            }
        }

        public void SelectActiveFrame(int index)
        {
            if (_image != null)
                _image.SelectActiveFrame(FrameDimension.Page, index);
        }

        public int GetPageCount()
        {
            if ( _image == null)
                return 0;

            // A single-frame image reports one page, and indices from 0 to this count minus 1 are
            // valid for SelectActiveFrame.
            return _image.GetFrameCount(FrameDimension.Page);

        }

        private int convertImageFormat(System.Drawing.Imaging.ImageFormat imageFormat)
        {
            // These numbers from 0 to 9 are the int codes used by ImageFormat, SaveToFile and
            // SaveToBlob. -1 means the format is not known.
            int ret = -1;

            if( imageFormat.Guid == System.Drawing.Imaging.ImageFormat.Bmp.Guid )
                ret = 0;
            else if( imageFormat.Guid == System.Drawing.Imaging.ImageFormat.Emf.Guid ) 
                ret = 1;
            else if( imageFormat.Guid == System.Drawing.Imaging.ImageFormat.Exif.Guid ) 
                ret = 2;
            else if( imageFormat.Guid == System.Drawing.Imaging.ImageFormat.Gif.Guid ) 
                ret = 3;
            else if( imageFormat.Guid == System.Drawing.Imaging.ImageFormat.Icon.Guid ) 
                ret = 4;
            else if( imageFormat.Guid == System.Drawing.Imaging.ImageFormat.Jpeg.Guid ) 
                ret = 5;
            else if( imageFormat.Guid == System.Drawing.Imaging.ImageFormat.MemoryBmp.Guid ) 
                ret = 6;
            else if( imageFormat.Guid == System.Drawing.Imaging.ImageFormat.Png.Guid ) 
                ret = 7;
            else if( imageFormat.Guid == System.Drawing.Imaging.ImageFormat.Tiff.Guid ) 
                ret = 8;
            else if( imageFormat.Guid == System.Drawing.Imaging.ImageFormat.Wmf.Guid ) 
                ret = 9;

            return ret;
        }

        private System.Drawing.Imaging.ImageFormat convertImageFormat(int extImageFormat)
        {
            // Codes outside 0 to 9 fall back to Bmp.
            System.Drawing.Imaging.ImageFormat imageFormat = System.Drawing.Imaging.ImageFormat.Bmp;

            if( extImageFormat == 0 )
                imageFormat = System.Drawing.Imaging.ImageFormat.Bmp;
            else if( extImageFormat == 1 ) 
                imageFormat = System.Drawing.Imaging.ImageFormat.Emf;
            else if( extImageFormat == 2 )
                imageFormat = System.Drawing.Imaging.ImageFormat.Exif;
            else if( extImageFormat == 3 ) 
                imageFormat = System.Drawing.Imaging.ImageFormat.Gif;
            else if( extImageFormat == 4 )
                imageFormat = System.Drawing.Imaging.ImageFormat.Icon;
            else if( extImageFormat == 5 )
                imageFormat = System.Drawing.Imaging.ImageFormat.Jpeg;
            else if( extImageFormat == 6 ) 
                imageFormat = System.Drawing.Imaging.ImageFormat.MemoryBmp;
            else if( extImageFormat == 7 ) 
                imageFormat = System.Drawing.Imaging.ImageFormat.Png;
            else if( extImageFormat == 8 ) 
                imageFormat = System.Drawing.Imaging.ImageFormat.Tiff;
            else if( extImageFormat == 9 ) 
                imageFormat = System.Drawing.Imaging.ImageFormat.Wmf;

            return imageFormat;
        }

        /// <summary>
        /// Get the current ImageFormat
        /// </summary>
        public int ImageFormat
        {
            get { 
                if( _image == null )
                    return -1;

                return convertImageFormat(_image.RawFormat);
            }
        }

        /// <summary>
        /// Get information about the file PixelFormat
        /// </summary>
        public int PixelFormat
        {
            get { 
                if( _image == null )
                    return -1;

                return (int)_image.PixelFormat; 
            }
        }

        public void SaveToFile(string fileName, int imageFormat)
        {
            if (_image != null)
            {
                // -1 saves in the format chosen by Image.Save, based on the image itself.
                if( imageFormat != -1 )
                    _image.Save(fileName, convertImageFormat(imageFormat));
                else                
                    _image.Save(fileName);
            }
        }

        public object SaveToBlob(int imageFormat)
        {
            Object param = null;

            myLog("SaveToBlob", "Enter");

            if (_image != null)
            {
                System.IO.MemoryStream ms = new System.IO.MemoryStream();
                // Here -1 is not treated specially and maps to Bmp.
                _image.Save(ms, convertImageFormat(imageFormat));
                byte[] blob = ms.ToArray();

                param = blob;
            }

            myLog("SaveToBlob", "Exit");

            return param;
        }
    }
}
