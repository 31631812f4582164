/*
 * Wraps the Verify image view: its visible rectangle, scale mode and image size, plus commands to
 * show or clear annotations, set the visible area and redraw. Every member forwards to
 * m_InternalCOMObject at the time of the call, and nothing is cached.
 */
using System;
using System.Runtime.InteropServices;
using Zendelor.Verify.Interop;

namespace Zendelor.AddIn.Verify
{
    [System.CLSCompliant(true), System.Runtime.InteropServices.ComVisible(false)]
    public class ImageView
    {
        internal Zendelor.Verify.Interop.IImageView m_InternalCOMObject;

        [System.CLSCompliant(false)]
        public ImageView(Zendelor.Verify.Interop.IImageView value)
        {
            WrapperList.AddToList(value, "ImageView");
            m_InternalCOMObject = value;
        }

        public Rect VisibleRect
        {
            get
            {
                // Returns a new Rect wrapper per read, or null when the engine has no visible
                // rectangle.
                if ((this.m_InternalCOMObject.VisibleRect == null))
                    return null;

                return new Rect(this.m_InternalCOMObject.VisibleRect);
            }
        }

        public EScaleMode ScaleMode
        {
            get
            {
                // Converts by numeric cast between this EScaleMode and the interop EScaleMode, so
                // members correspond by underlying value, not by name.
                return (EScaleMode)this.m_InternalCOMObject.ScaleMode;
            }
            set
            {
                this.m_InternalCOMObject.ScaleMode = (Zendelor.Verify.Interop.EScaleMode)value;
            }
        }

        public int ImageHeight
        {
            get
            {
                return this.m_InternalCOMObject.ImageHeight;
            }
        }

        public int ImageWidth
        {
            get
            {
                return this.m_InternalCOMObject.ImageWidth;
            }
        }

        //***********************************************
        // Core Methods
        //***********************************************
        public void ShowAnnotations()
        {
            m_InternalCOMObject.ShowAnnotations();
        }

        public void ClearAnnotations()
        {
            m_InternalCOMObject.ClearAnnotations();
        }

        /// <summary>
        /// Coordinates reach the engine in the order x1, y1, x2, y2, with no ordering or range
        /// check here.
        /// </summary>
        public void SetVisibleRect(int x1, int y1, int x2, int y2)
        {
            m_InternalCOMObject.SetVisibleRect(x1, y1, x2, y2);
        }

        public void Update()
        {
            m_InternalCOMObject.Update();
        }
    }
}
