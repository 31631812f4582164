/*
 * Declares Windows GDI and user32 entry points through P/Invoke, together with the constants and
 * explicitly laid-out pixel structs used with them. Available is true on any platform except Unix,
 * so callers can check it before making the native calls. ARGB, ARGBOCTUPLE and GREYOCTUPLE mirror
 * raw pixel memory. This lets the converters in Zendelor.Imaging write one or eight pixels with a
 * single pointer assignment. Their lookup tables build these structs from a byte's bits, most
 * significant bit first.
 */
using System;

namespace Zendelor.Imaging.WindowsAPI
{
	/// <summary>
	/// Every member is static, and Available is computed once when the type is initialised.
	/// </summary>
	public static class GDI
	{
		/// <summary>
		/// gdi32 exists on Windows only; under Mono callers take a System.Drawing path instead.
		/// </summary>
		public static readonly bool Available = Environment.OSVersion.Platform != PlatformID.Unix;
		/// <summary>
		/// Returns a brush handle. crColor is a COLORREF laid out as 0x00BBGGRR, and the handle is
		/// released with DeleteObject.
		/// </summary>
		[System.Runtime.InteropServices.DllImport("gdi32")]
		public static extern IntPtr CreateSolidBrush(int crColor);
		/// <summary>
		/// Returns the object that was selected into hdc before. Select it back before calling
		/// DeleteObject, so that no object is deleted while it is still selected.
		/// </summary>
		[System.Runtime.InteropServices.DllImport("gdi32")]
		public static extern IntPtr SelectObject(IntPtr hdc, IntPtr hgdiobj);

		[System.Runtime.InteropServices.DllImport("gdi32")]
		public static extern bool DeleteObject(IntPtr hObject);
		/// <summary>
		/// fnObject takes stock indices such as GdiObjectTypes.NULL_PEN. Stock objects are never
		/// passed to DeleteObject.
		/// </summary>
		[System.Runtime.InteropServices.DllImport("gdi32")]
		public static extern IntPtr GetStockObject(int fnObject);
		/// <summary>
		/// fnDrawMode takes the Rop2 mix modes. The result is the previous mode, or 0 on failure.
		/// </summary>
		[System.Runtime.InteropServices.DllImport("gdi32")]
		public static extern int SetROP2(IntPtr hdc, int fnDrawMode);

		/// <summary>
		/// Outlines with the selected pen and fills with the selected brush. The right and bottom
		/// coordinates lie outside the filled area.
		/// </summary>
		[System.Runtime.InteropServices.DllImport("gdi32")]
		public static extern bool Rectangle(IntPtr hdc, int nLeftRect, int nTopRect,
		int nRightRect, int nBottomRect);
		/// <summary>
		/// IntPtr.Zero gives a memory DC that is compatible with the screen. Such DCs are freed
		/// with DeleteDC, not ReleaseDC.
		/// </summary>
		[System.Runtime.InteropServices.DllImport("gdi32")]
		public static extern IntPtr CreateCompatibleDC(IntPtr hDC);
		[System.Runtime.InteropServices.DllImport("gdi32")]
		public static extern bool DeleteDC(IntPtr hdc);

		/// <summary>
		/// Both BitBlt overloads bind to the same export. TernaryRasterOperations is based on int,
		/// so it marshals exactly like the plain int version.
		/// </summary>
		[System.Runtime.InteropServices.DllImport("gdi32.dll")]
		public static extern bool BitBlt(IntPtr hdcDest, int nXDest, int nYDest,
		int nWidth, int nHeight, IntPtr hdcSrc, int nXSrc, int nYSrc, int dwRop);
		[System.Runtime.InteropServices.DllImport("gdi32.dll")]
		public static extern int SetStretchBltMode(IntPtr hdc, int iStretchMode);
		/// <summary>
		/// This uint overload accepts StrechBltMode values, whose enum is based on uint. Both
		/// overloads return the previous mode, or 0 on failure.
		/// </summary>
		[System.Runtime.InteropServices.DllImport("gdi32.dll")]
		public static extern int SetStretchBltMode(IntPtr hdc, uint iStretchMode);
		[System.Runtime.InteropServices.DllImport("gdi32.dll")]
		public static extern bool BitBlt(IntPtr hdcDest, int nXDest, int nYDest,
		int nWidth, int nHeight, IntPtr hdcSrc, int nXSrc, int nYSrc, TernaryRasterOperations dwRop);
		/// <summary>
		/// Scales the source rectangle into the destination rectangle using the DC's current
		/// stretch mode, which GetStretchBltMode reads back.
		/// </summary>
		[System.Runtime.InteropServices.DllImport("gdi32.dll")]
		public static extern bool StretchBlt(IntPtr hdcDest, int nXOriginDest, int nYOriginDest,
		int nWidthDest, int nHeightDest,
		IntPtr hdcSrc, int nXOriginSrc, int nYOriginSrc, int nWidthSrc, int nHeightSrc,
		TernaryRasterOperations dwRop);
		[System.Runtime.InteropServices.DllImport("gdi32.dll")]
		public static extern int GetStretchBltMode(IntPtr hdc);

		/// <summary>
		/// cPlanes and cBitsPerPel describe the layout of lpvBits. The returned bitmap handle is
		/// freed with DeleteObject.
		/// </summary>
		[System.Runtime.InteropServices.DllImport("gdi32.dll")]
		public static extern IntPtr CreateBitmap(int nWidth, int nHeight, uint cPlanes,
			uint cBitsPerPel, IntPtr lpvBits);

		/// <summary>
		/// len is the character count of str. On success the extent is stored in size, with cx as
		/// width and cy as height in logical units.
		/// </summary>
		[System.Runtime.InteropServices.DllImport("gdi32.dll")]
		public static extern int GetTextExtentPoint32(IntPtr hdc, String str, int len, ref SIZE size);

		/// <summary>
		/// A DC from GetDC must be returned through ReleaseDC with the same window handle.
		/// IntPtr.Zero takes the DC of the whole screen.
		/// </summary>
		[System.Runtime.InteropServices.DllImport("user32.dll")]
		public static extern IntPtr GetDC(IntPtr hWnd);

		[System.Runtime.InteropServices.DllImport("user32.dll")]
		public static extern int ReleaseDC(IntPtr hWnd, IntPtr hdc);
		/// <summary>
		/// Predefined Win32 constants
		/// </summary>
		public enum Rop2 : int
		{
			Default = -1,
			Transparent = 0,
			/// <summary>
			/// Values 1 to 16 are the Win32 mix modes passed to SetROP2.
			/// </summary>
			Black = 1,
			Notmergepen = 2,
			Masknotpen = 3,
			Notcopypen = 4,
			MaskPenNot = 5,
			Not = 6,
			XorPen = 7,
			NotMaskPen = 8,
			MaskPen = 9,
			NotXORPen = 10,
			Nop = 11,
			MergeNotPen = 12,
			CopyPen = 13,
			MergePenNot = 14,
			MergePen = 15,
			White = 16
		}
		public enum GdiObjectTypes : int
		{
			/// <summary>
			/// Index for GetStockObject that selects the stock pen, which draws nothing.
			/// </summary>
			NULL_PEN = 8
		}
		public enum StrechBltMode : uint
		{
			/// <summary>
			/// SetStretchBltMode mode that drops removed rows and columns without blending them.
			/// </summary>
			COLORONCOLOR = 3
		}
		/// <summary>
		/// Filled by GetTextExtentPoint32; the field order matches the Win32 SIZE layout.
		/// </summary>
		public struct SIZE
		{
			public int cx;
			public int cy;
		}
		public enum TernaryRasterOperations : int
		{
			/// <summary>
			/// Raster codes for BitBlt and StretchBlt. SRCCOPY copies the source unchanged, while
			/// the others combine source, destination or pattern.
			/// </summary>
			SRCCOPY = 0x00CC0020,
			SRCPAINT = 0x00EE0086,
			SRCAND = 0x008800C6,
			SRCINVERT = 0x00660046,
			SRCERASE = 0x00440328,
			NOTSRCCOPY = 0x00330008,
			NOTSRCERASE = 0x001100A6,
			MERGECOPY = 0x00C000CA,
			MERGEPAINT = 0x00BB0226,
			PATCOPY = 0x00F00021,
			PATPAINT = 0x00FB0A09,
			PATINVERT = 0x005A0049,
			DSTINVERT = 0x00550009,
			BLACKNESS = 0x00000042,
			WHITENESS = 0x00FF0062
		}
		/// <summary>
		/// All four bytes overlay Value, so on a little-endian machine B0 is its low byte. For
		/// example, 0x11223344 gives B0 = 0x44 and B3 = 0x11.
		/// </summary>
		[System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Explicit)]
		public struct ARGBE
		{
			[System.Runtime.InteropServices.FieldOffset(0)]
			public uint Value;
			[System.Runtime.InteropServices.FieldOffset(0)]
			public byte B0;
			[System.Runtime.InteropServices.FieldOffset(1)]
			public byte B1;
			[System.Runtime.InteropServices.FieldOffset(2)]
			public byte B2;
			[System.Runtime.InteropServices.FieldOffset(3)]
			public byte B3;
			/// <summary>
			/// Zeroing the bytes satisfies definite assignment for every field. Assigning Value
			/// afterwards overwrites all four bytes anyway.
			/// </summary>
			public ARGBE(uint value)
			{
				B0 = 0;
				B1 = 0;
				B2 = 0;
				B3 = 0;
				this.Value = value;
			}
		}
		/// <summary>
		/// R, G, B and A overlay Value at offsets 0 to 3, so storing one ARGB into a 32bpp row sets
		/// one pixel's four bytes. GDI+ keeps 32bppArgb as blue, green, red, alpha. Every
		/// constructor here writes equal R, G and B, so the order of the first three bytes never
		/// changes the colour shown.
		/// </summary>
		[System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Explicit)]
		public struct ARGB
		{
			[System.Runtime.InteropServices.FieldOffset(0)]
			public int Value;
			[System.Runtime.InteropServices.FieldOffset(0)]
			public byte R;
			[System.Runtime.InteropServices.FieldOffset(1)]
			public byte G;
			[System.Runtime.InteropServices.FieldOffset(2)]
			public byte B;
			[System.Runtime.InteropServices.FieldOffset(3)]
			public byte A;
			/// <summary>
			/// Formats as (R,G,B|A); white prints as (255,255,255|255).
			/// </summary>
			public override string ToString()
			{
				return "(" + R + "," + G + "," + B + "|" + A + ")";
			}
			/// <summary>
			/// true gives opaque white and false gives opaque black. Setting Value = 0 first gives
			/// every overlapping byte a definite value; on little-endian, white leaves Value as
			/// 0xFFFFFFFF.
			/// </summary>
			public ARGB(bool value)
			{
				Value = 0;
				A = 255;
				if (value)
				{
					R = 255;
					G = 255;
					B = 255;
				}
				else
				{
					R = 0;
					G = 0;
					B = 0;
				}
			}
			/// <summary>
			/// Opaque grey of the given level; 128 gives (128,128,128|255).
			/// </summary>
			public ARGB(byte value)
			{
				Value = 0;
				A = 255;
				R = value;
				G = value;
				B = value;
			}
		}
		/// <summary>
		/// Eight ARGB values at 4-byte steps fill 32 bytes, so one assignment writes eight adjacent
		/// 32bpp pixels, with ARGB0 leftmost.
		/// </summary>
		[System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Explicit)]
		public struct ARGBOCTUPLE
		{
			[System.Runtime.InteropServices.FieldOffset(0)]
			public ARGB ARGB0;
			[System.Runtime.InteropServices.FieldOffset(4)]
			public ARGB ARGB1;
			[System.Runtime.InteropServices.FieldOffset(8)]
			public ARGB ARGB2;
			[System.Runtime.InteropServices.FieldOffset(12)]
			public ARGB ARGB3;
			[System.Runtime.InteropServices.FieldOffset(16)]
			public ARGB ARGB4;
			[System.Runtime.InteropServices.FieldOffset(20)]
			public ARGB ARGB5;
			[System.Runtime.InteropServices.FieldOffset(24)]
			public ARGB ARGB6;
			[System.Runtime.InteropServices.FieldOffset(28)]
			public ARGB ARGB7;
			/// <summary>
			/// argb0 is the leftmost pixel. Each true flag becomes opaque white and each false flag
			/// opaque black.
			/// </summary>
			public ARGBOCTUPLE(bool argb0, bool argb1, bool argb2, bool argb3, bool argb4, bool argb5, bool argb6, bool argb7)
			{
				ARGB0 = new ARGB(argb0);
				ARGB1 = new ARGB(argb1);
				ARGB2 = new ARGB(argb2);
				ARGB3 = new ARGB(argb3);
				ARGB4 = new ARGB(argb4);
				ARGB5 = new ARGB(argb5);
				ARGB6 = new ARGB(argb6);
				ARGB7 = new ARGB(argb7);
			}
		}
		/// <summary>
		/// Eight one-byte grey levels, so a single store writes eight adjacent 8bpp pixels.
		/// </summary>
		[System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Explicit)]
		public struct GREYOCTUPLE
		{
			[System.Runtime.InteropServices.FieldOffset(0)]
			public byte GREY0;
			[System.Runtime.InteropServices.FieldOffset(1)]
			public byte GREY1;
			[System.Runtime.InteropServices.FieldOffset(2)]
			public byte GREY2;
			[System.Runtime.InteropServices.FieldOffset(3)]
			public byte GREY3;
			[System.Runtime.InteropServices.FieldOffset(4)]
			public byte GREY4;
			[System.Runtime.InteropServices.FieldOffset(5)]
			public byte GREY5;
			[System.Runtime.InteropServices.FieldOffset(6)]
			public byte GREY6;
			[System.Runtime.InteropServices.FieldOffset(7)]
			public byte GREY7;
			/// <summary>
			/// Expands a packed 1-bit byte most significant bit first, which is the pixel order of
			/// a 1bpp row. For example, 0xA0 (1010 0000) gives 255,0,255,0,0,0,0,0.
			/// </summary>
			public GREYOCTUPLE(byte value)
			{
				GREY0 = ((value & 0x80) > 0 ? (byte)255 : (byte)0);
				GREY1 = ((value & 0x40) > 0 ? (byte)255 : (byte)0);
				GREY2 = ((value & 0x20) > 0 ? (byte)255 : (byte)0);
				GREY3 = ((value & 0x10) > 0 ? (byte)255 : (byte)0);
				GREY4 = ((value & 0x08) > 0 ? (byte)255 : (byte)0);
				GREY5 = ((value & 0x04) > 0 ? (byte)255 : (byte)0);
				GREY6 = ((value & 0x02) > 0 ? (byte)255 : (byte)0);
				GREY7 = ((value & 0x01) > 0 ? (byte)255 : (byte)0);
			}
		}
	}
}
