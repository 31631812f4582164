/*
 * Supplies COM-visible rectangle and image-view objects for scripts, both kept alive over remoting
 * with the same lease settings. RectImpl holds two corners; VerifyScripting builds one from a
 * selection before passing it to the OnSelectImageRectEx script event. ImageViewImpl answers the
 * image-view interface without an image: its size reads as zero, its scale mode as the enum
 * default and its visible rectangle as null, and the annotation, visible-rect and update calls
 * return without effect.
 */
using Zendelor.Verify.Interop;
using BRAROZO.X4D.WebVerify.Core.Data;
using System;
using System.Runtime.InteropServices;
using BRAROZO.X4D.WebVerify.Core.Controller;
using Zendelor.DCore.Interop;
using Zendelor.DRecoResult.Interop;

namespace BRAROZO.X4D.WebVerify.Core.InterfaceImpl
{
    [global::System.Runtime.InteropServices.ComVisible(true)]
    public class RectImpl : MarshalByRefObject, IRect
    {
        /// <summary>
        /// Parameter order is x1, x2, y1, y2, not the x1, y1, x2, y2 order of the callers'
        /// signatures, so arguments must be passed grouped by axis.
        /// </summary>
        internal RectImpl(int x1, int x2, int y1, int y2)
        {
            this.x1 = x1;
            this.x2 = x2;
            this.y1 = y1;
            this.y2 = y2;
        }


        #region Object Lifetime Utils
        /// <summary>
        /// Same lease as the other remoted objects: set only while Initial, 300 minutes at first,
        /// 10 minutes for sponsors, and at least 60 seconds left after each call.
        /// </summary>
        [System.Security.Permissions.SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.Demand, Flags = System.Security.Permissions.SecurityPermissionFlag.Infrastructure)]
        public override Object InitializeLifetimeService()
        {
            System.Runtime.Remoting.Lifetime.ILease lease =
                (System.Runtime.Remoting.Lifetime.ILease)base.InitializeLifetimeService();
            if (lease.CurrentState == System.Runtime.Remoting.Lifetime.LeaseState.Initial)
            {
                lease.InitialLeaseTime = TimeSpan.FromMinutes(300);
                lease.SponsorshipTimeout = TimeSpan.FromMinutes(10);
                lease.RenewOnCallTime = TimeSpan.FromSeconds(60);
            }
            return lease;
        }
        #endregion

        /// <summary>
        /// Public setters let scripts change the corners after construction.
        /// </summary>
        public int x1 { get; set; }

        public int y1{ get; set; }

        public int x2 { get; set; }

        public int y2 { get; set; }
    }


    
    [global::System.Runtime.InteropServices.ComVisible(true)]
    class ImageViewImpl : MarshalByRefObject, IImageView
    {
        #region Object Lifetime Utils
        [System.Security.Permissions.SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.Demand, Flags = System.Security.Permissions.SecurityPermissionFlag.Infrastructure)]
        public override Object InitializeLifetimeService()
        {
            System.Runtime.Remoting.Lifetime.ILease lease =
                (System.Runtime.Remoting.Lifetime.ILease)base.InitializeLifetimeService();
            if (lease.CurrentState == System.Runtime.Remoting.Lifetime.LeaseState.Initial)
            {
                lease.InitialLeaseTime = TimeSpan.FromMinutes(300);
                lease.SponsorshipTimeout = TimeSpan.FromMinutes(10);
                lease.RenewOnCallTime = TimeSpan.FromSeconds(60);
            }
            return lease;
        }
        #endregion

        #region IImageView Members

        public void AddAnnotation(int x1, int y1, int x2, int y2, int RColor, string Caption, int CColor, bool Fill)
        {
        }

        public void ClearAnnotations()
        {
        }

        public int ImageHeight
        {
            get { return 0; }
        }

        public int ImageWidth
        {
            get { return 0; }
        }

        public EScaleMode ScaleMode
        {
            get
            {
                return default(EScaleMode);
            }
            set
            {
            }
        }

        public void SetVisibleRect(int x1, int y1, int x2, int y2)
        {
        }

        public void ShowAnnotations()
        {
        }

        public void Update()
        {
        }

        public IRect VisibleRect
        {
            get { return null; }
        }

        #endregion
    }
}
