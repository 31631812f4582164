using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Infragistics.Win.AppStyling;

namespace Infragistics.Win.UltraWinToolbars
{
	/// <summary>
	/// Represents a non-modal form used to display the keytips.
	/// </summary>
	internal class KeyTipForm
		: Form, IUltraControlElement, IUltraControl
	{
		private const int WM_ACTIVATEAPP = 0x001C;
		private const int WM_NCHITTEST = 0x0084;
		private const int HTTRANSPARENT = -1;
		private const int WS_DISABLED = 0x08000000;

		[DllImport("gdi32.dll")]
		private static extern bool DeleteDC(IntPtr hdc);

		private KeyTipFormUIElement controlUIElement;
		private KeyTipManager keyTipManager;

		public KeyTipForm(KeyTipManager manager)
		{
			this.keyTipManager = manager;

			this.FormBorderStyle = FormBorderStyle.None;
			this.MinimizeBox = false;
			this.MaximizeBox = false;
			this.ControlBox = false;
			this.ShowInTaskbar = false;

			// Manual placement lets the Bounds set in RefreshVisibleKeyTips take effect.
			this.StartPosition = FormStartPosition.Manual;

			this.SetStyle(ControlStyles.AllPaintingInWmPaint, true);
			this.SetStyle(ControlStyles.OptimizedDoubleBuffer, true);
			this.SetStyle(ControlStyles.Selectable, false);
			this.SetStyle(ControlStyles.SupportsTransparentBackColor, true);
			
			this.BackColor = Color.Transparent;
		}

		/// <summary>
		/// Synchronizes the visibility of the key tips and refreshes the size of the form.
		/// </summary>
		public void RefreshVisibleKeyTips()
		{
			// The form is sized to the union of the visible tips and clipped to the union of their
			// regions, shifted to form-local coordinates. For example, tips at (100,50,20,16) and
			// (200,50,20,16) give bounds (100,50,120,16), with the region translated by
			// (-100,-50).
			Region region = null;
			Rectangle bounds = Rectangle.Empty;

			foreach (KeyTip keyTip in this.keyTipManager.CurrentKeyTips)
			{
				// Reset before IsVisible so visibility is tested against fresh positions.
				keyTip.ResetCachedRect();

				if (keyTip.IsVisible)
				{
					if (bounds.IsEmpty)
					{
						bounds = keyTip.Rect;
						// The first region is cloned because Union and Translate modify it, and
						// the keytip's own region is disposed on its next reset.
						region = keyTip.Region.Clone();
					}
					else
					{
						bounds = Rectangle.Union(bounds, keyTip.Rect);
						region.Union(keyTip.Region);
					}
				}
			}

			// With no visible tip, both region and bounds are empty, and InitializeLayeredWindow
			// then hides the form.
			if (region == null)
				region = new Region(Rectangle.Empty);
			else
				region.Translate(-bounds.X, -bounds.Y);

			this.Region = region;
			this.Bounds = bounds;

			// force the child elements to be recalculated in the draw
			this.MainUIElement.DirtyChildElements();

			// refresh the form using UpdateLayeredWindow
			this.InitializeLayeredWindow();
		}

		/// <summary>
		/// Shows the form as non-modal.
		/// </summary>
		public new void Show()
		{
			// SetWindowPos is used instead of Form.Show so the window becomes topmost without
			// being activated. On a SecurityException the tips simply stay hidden.
			try
			{
				// try to do the following
				this.NativeShowWindow();
			}
			catch (System.Security.SecurityException)
			{
			}
		}

		private void DrawTransparencyMask(Graphics grfx)
		{
			// don't override background
			this.MainUIElement.Draw(grfx, new Rectangle(Point.Empty, this.Size), true, AlphaBlendMode.Optimized);
		}

		/// <summary>
		/// With layered windows, content reaches the screen only through UpdateLayeredWindow using
		/// per-pixel alpha. Without them it returns early and OnPaint draws instead. A zero-sized
		/// form is hidden first.
		/// </summary>
		private void InitializeLayeredWindow()
		{
			Size size = this.Size;

			// can't show a window that is 0x0
			if (size.Width == 0 || size.Height == 0)
			{
				this.Visible = false;
				return;
			}

			if (LayeredWindowsSupported == false)
				return;

			Bitmap tempBitmap = null;
			IntPtr hdcDest = IntPtr.Zero;
			IntPtr hdcScreen = IntPtr.Zero;
			IntPtr hBitmap = IntPtr.Zero;
			IntPtr hdcOld = IntPtr.Zero;

			// get the destination screen location of the tooltip window
			// as long as the tooltip is being positioned to fit entirely
			// within the destination display, then using this destination
			// point should work with menus, etc. If this tooltip contained
			// some large bitmap or some complex scaling transforms, then
			// it might extend beyond the edge of the screen, and an 
			// algorithm like what .Net uses in ToolStripSystemRenderer
			// could be employed to anchor the bitmap to the screen edge
			Point pt = this.Location;

			try
			{
				// A 32bpp ARGB bitmap keeps the alpha channel that UpdateLayeredWindow reads
				// through AC_SRC_ALPHA.
				tempBitmap = new Bitmap(size.Width, size.Height, PixelFormat.Format32bppArgb);

                using (Graphics g = Graphics.FromImage(tempBitmap))
				    this.DrawTransparencyMask(g);

				NativeWindowMethods.SIZE Size = NativeWindowMethods.SIZE.FromSize(size);
				NativeWindowMethods.POINT ptSrc = new NativeWindowMethods.POINT(0, 0);
				NativeWindowMethods.POINT ptDest = NativeWindowMethods.POINT.FromPoint(pt);

				IntPtr dest = this.Handle;
				NativeWindowMethods.BLENDFUNCTION blend = new NativeWindowMethods.BLENDFUNCTION();
				blend.BlendOp = NativeWindowMethods.AC_SRC_OVER;
				blend.BlendFlags = 0;
				// A constant alpha of 255 applies no extra fading on top of the per-pixel alpha.
				blend.SourceConstantAlpha = 255;
				blend.AlphaFormat = NativeWindowMethods.AC_SRC_ALPHA;

				hdcScreen = NativeWindowMethods.GetDC(IntPtr.Zero);
				hBitmap = tempBitmap.GetHbitmap(Color.FromArgb(0));

				hdcDest = NativeWindowMethods.CreateCompatibleDC(hdcScreen);
				// The previous object is kept so it can be selected back before the DC is deleted.
				hdcOld = NativeWindowMethods.SelectObject(hdcDest, hBitmap);

				NativeWindowMethods.UpdateLayeredWindow(
					dest,                   // HWND hwnd
					hdcScreen,              // HDC hdcDest
					ref ptDest,             // POINT *pptDst
					ref Size,               // SIZE *psize
					hdcDest,                // HDC hdcSrc
					ref ptSrc,              // POINT *pptSrc
					0,                      // COLORREF crKey
					ref blend,              // BLENDFUNCTION *pblend
					NativeWindowMethods.ULW_ALPHA); // DWORD dwFlags
			}
			catch (Exception)
			{ }
			finally
			{
				// Handles are released in reverse order: the bitmap is deselected before the
				// memory DC and the bitmap are deleted, and the screen DC is released last.
				if (hdcDest != IntPtr.Zero)
				{
					NativeWindowMethods.SelectObject(hdcDest, hdcOld);
					DeleteDC(hdcDest);
				}

				if (hBitmap != IntPtr.Zero)
					NativeWindowMethods.DeleteObject(hBitmap);

				if (hdcScreen != IntPtr.Zero)
					NativeWindowMethods.ReleaseDCApi(IntPtr.Zero, hdcScreen);

				if (tempBitmap != null)
					tempBitmap.Dispose();
			}
		}

		private void NativeShowWindow()
		{
			// NOACTIVATE keeps focus with the application. NOMOVE and NOSIZE keep the bounds set
			// by RefreshVisibleKeyTips.
			NativeWindowMethods.SetWindowPosApi(
				this.Handle,
				NativeWindowMethods.HWND_TOPMOST,
				0, 0, 0, 0, // ignored
				NativeWindowMethods.SWP_NOREPOSITION | NativeWindowMethods.SWP_NOOWNERZORDER |
					NativeWindowMethods.SWP_NOSENDCHANGING | NativeWindowMethods.SWP_NOSIZE |
					NativeWindowMethods.SWP_NOACTIVATE | NativeWindowMethods.SWP_SHOWWINDOW | NativeWindowMethods.SWP_NOMOVE);

			// Keeps the Form's Visible state in step with the native show.
			this.Visible = true;
		}

		#region Properties

		internal static bool LayeredWindowsSupported
		{
			get { return ToolbarsManagerUtilities.AreLayeredWindowsSupported; }
		}

		/// <summary>
		/// Gets the parameters required to create the form.
		/// </summary>
		protected override CreateParams CreateParams
		{
			get
			{
				// WS_EX_LAYERED must be set at creation for UpdateLayeredWindow to apply to this
				// window.
				CreateParams cp = base.CreateParams;

				// set this for OS's >= win2k
				if (LayeredWindowsSupported)
					cp.ExStyle |= NativeWindowMethods.WS_EX_LAYERED;

				// keep the form from taking keyboard and mouse input
				cp.Style |= WS_DISABLED;

				return cp;
			}
		}

		#endregion Properties

		#region EventHandlers

		/// <summary>
		/// Handles when the form is loaded.
		/// </summary>
		/// <param name="e"></param>
		protected override void OnLoad(EventArgs e)
		{
			// Computes bounds and region before the form is first shown.
			this.RefreshVisibleKeyTips();
			base.OnLoad(e);
		}

		/// <summary>
		/// Paints the form.
		/// </summary>
		/// <param name="e"></param>
		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);

			// Used on the non-layered path; with layered windows the bitmap pushed by
			// UpdateLayeredWindow is what appears.
			Rectangle region = e.ClipRectangle;
			
			this.MainUIElement.Draw(e.Graphics, region, true, AlphaBlendMode.Optimized);
		}

		protected override void WndProc(ref Message m)
		{
			switch (m.Msg)
			{
				case WM_NCHITTEST:
					// let the mouse pass through the keytips
					m.Result = (System.IntPtr)HTTRANSPARENT;
					return;

				// Mouse-down messages are not passed to base; they only close the tips.
				case NativeWindowMethods.WM_NCLBUTTONDOWN:
				case NativeWindowMethods.WM_NCMBUTTONDOWN:
				case NativeWindowMethods.WM_NCRBUTTONDOWN:
				case NativeWindowMethods.WM_LBUTTONDOWN:
				case NativeWindowMethods.WM_MBUTTONDOWN:
				case NativeWindowMethods.WM_RBUTTONDOWN:
					this.keyTipManager.HideKeyTips();
					return;

				// Activation changes in either direction close the tips; the message still reaches
				// base.
				case WM_ACTIVATEAPP:
					this.keyTipManager.HideKeyTips();
					break;

				default:
					break;
			}

			base.WndProc(ref m);
		}

		#endregion EventHandlers

		#region IUltraControlElement Members

		/// <summary>
		/// Gets the main element managed by this control.
		/// </summary>
		public ControlUIElementBase MainUIElement
		{
			get
			{
				if (this.controlUIElement == null)
					this.controlUIElement = new KeyTipFormUIElement(this, this.keyTipManager);

				return this.controlUIElement;
			}
		}

		#endregion IUltraControlElement Members

		#region Not Implemented IUltraControlElement Members
		public ComponentRole ComponentRole { get { return null;  } }
        public IUIElementCreationFilter CreationFilter { get { return null; } }
        public IUIElementCursorFilter CursorFilter { get { return null; } }
        public new Cursor DefaultCursor { get { return null; } }
        public IUIElementDrawFilter DrawFilter { get { return null; } }
        public void FireMouseEnterElement(UIElementEventArgs e) { }
        public void FireMouseLeaveElement(UIElementEventArgs e) { }
        public bool IsFlatMode { get { return false; } }
        public ISelectionManager SelectionManager { get { return null; } }
        public bool SupportThemes { get { return false; } }
		#endregion Not Implemented IUltraControlElement Members
	}
}
