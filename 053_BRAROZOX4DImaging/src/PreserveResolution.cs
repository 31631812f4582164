/*
 * Captures an image's X and Y resolution at construction and writes them back on disposal. In a
 * using block, the resolution is restored after code inside changes it. Nothing is restored when
 * both captured values are 0.0.
 */
using System;
using System.Runtime.InteropServices;
using BRAROZO.X4D.Imaging;
using BRAROZO.X4D.Imaging.Internal;

namespace BRAROZO.X4D.Imaging
{
    public class PreserveResolution : IDisposable
    {
        private ImageBase m_Image;
        private double m_x;
        private double m_y;

        public PreserveResolution(ImageBase image)
        {
            m_Image = image;
            m_x = image.XResolution;
            m_y = image.YResolution;
        }

        private void Reset()
        {
            DeferredReset();
        }

        private void DeferredReset()
        {
            double x = m_x;
            double y = m_y;
            // Captured (0,0) skips the restore. Captured (300,0) writes back both values, so Y is
            // set to 0 again.
            if ((x!=0.0)||(y!=0.0))
            {
                m_Image.XResolution = x;
                m_Image.YResolution = y;
            }
        }

        #region IDisposable implementation

        ~PreserveResolution()
        {
            Dispose(false);
        }

        /// <summary>
        /// Both paths end in DeferredReset; the finalizer reaches it through Reset.
        /// </summary>
        protected virtual void Dispose( [MarshalAs(UnmanagedType.U1)] bool disposing )
        {
            if (disposing)
            {
                DeferredReset();
            }
            else
            {
                Reset();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        #endregion IDisposable implementation
    }

 }
