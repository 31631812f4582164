/*
 * Holds a multi-page raster image and splits it into one XPage per frame. Each load method first
 * calls Clear, then stores the image in _Image, and buildPages creates pages keyed 0 to
 * frameCount-1 that all share that image. Whether Clear disposes the image depends on
 * _isImageDisposable, which is false only after LoadFromImage, where the caller keeps ownership.
 * LoadFromTiffFile reads from a temporary copy, and Dispose deletes that copy.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;

namespace Zendelor.DraneLioUserControl.BusinessEntities
{
    public class XDocument : IDisposable
    {
        #region Fields (6)
        private bool _disposed;
        private Image _Image;
        private Dictionary<int, XPage> _Pages = new Dictionary<int, XPage>();
        private string _tempTiffFile;

        /// <summary>
        /// False only while _Image came from LoadFromImage; Clear sets it back to true after each
        /// release, so the next load owns its image by default.
        /// </summary>
        private bool _isImageDisposable = true;

        #endregion Fields

        #region Constructors (1)

        public XDocument()
        {
        }

        #endregion Constructors

        private void Dispose(bool disposing)
        {
            if (!_disposed)
            {
                // Clear runs before the temporary copy is deleted because the loaded image still
                // holds that file. A read-only flag is removed first, since deleting a read-only
                // file throws.
                Clear();
                if (!string.IsNullOrEmpty(_tempTiffFile) && System.IO.File.Exists(_tempTiffFile))
                {
                    System.IO.FileInfo fi = new System.IO.FileInfo(_tempTiffFile);
                    if (fi.IsReadOnly)
                    {
                        fi.IsReadOnly = false;
                    }
                    fi.Delete();
                }
                _tempTiffFile = null;
            }
            _disposed = true;
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        #region Methods (3)

        /// <summary>
        /// Clears every page before emptying the dictionary, then disposes the image only when this
        /// object owns it.
        /// </summary>
        public void Clear()
        {
            foreach (XPage page in _Pages.Values)
            {
                page.Clear();
            }
            _Pages.Clear();
            if (( _Image != null) && (_isImageDisposable))
                _Image.Dispose();
            _Image = null;
            _isImageDisposable = true;
        }

        public void ResetPageImages(bool showOriginalImage)
        {
            foreach (XPage page in _Pages.Values)
            {
                page.ResetImage(showOriginalImage);
            }
        }

        public int PageCount { get { return _Pages.Count; } }

        /// <summary>
        /// Returns null rather than throwing for a negative index or one at or beyond PageCount.
        /// </summary>
        public XPage GetPage(int index)
        {
            XPage myPage;
            if ((index >= 0) && (index < _Pages.Count) && (_Pages.TryGetValue(index, out myPage))) return myPage;
            return null;
        }

        public void LoadFromImage(Image image)
        {
            Clear();
            _Image = image;
            _isImageDisposable = false;
            buildPages();
        }

        /// <summary>
        /// Image.FromStream needs the stream to stay open for the image's lifetime, so memStream
        /// must not be disposed while pages are in use.
        /// </summary>
        public void LoadFromStrem(System.IO.MemoryStream memStream)
        {
            Clear();
            _Image = Image.FromStream(memStream);
            buildPages();
        }

        private void buildPages()
        {
            if (_Image == null) throw new Exception("Invalid parameter: Image is null");
            // A single-frame image gives frameCount 1 and one page with key 0.
            int frameCount = _Image.GetFrameCount(FrameDimension.Page);
            for (int i = 0; i < frameCount; i++)
            {
                XPage Page = new XPage(_Image, i);
                _Pages.Add(i, Page);
            }
        }

        public bool LoadFromTiffFile(string path)
        {
            Clear();
            if (!System.IO.File.Exists(path)) throw new Exception("File " + path + " not exists.");
            try
            {
                // The temporary name is created once per instance and reused on later loads. An
                // existing copy has its read-only flag cleared and is deleted before the new copy
                // is written.
                if (string.IsNullOrEmpty(_tempTiffFile)) _tempTiffFile = System.IO.Path.GetTempFileName();
                if (System.IO.File.Exists(_tempTiffFile))
                {
                    System.IO.FileInfo fi = new System.IO.FileInfo(_tempTiffFile);
                    if(fi.IsReadOnly)
                    {
                        fi.IsReadOnly = false;
                    }
                    fi.Delete();
                }
                System.IO.File.Copy(path, _tempTiffFile,true);
            }
            catch (UnauthorizedAccessException) { throw; }
            // Image.FromFile keeps its file locked until the image is disposed, so reading the
            // temporary copy leaves the file at path unlocked.
            _Image = Image.FromFile(_tempTiffFile);
            if (_Image == null)
                return false;
            buildPages();
            return true;
        }

        #endregion Methods
    }
}
