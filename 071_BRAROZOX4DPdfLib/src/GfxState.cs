/*
 * Defines PDF color spaces and the fixed-point color math they share. Colors are arrays of 16.16
 * fixed-point components, where 65536 means 1.0. Each color space converts such a color to gray,
 * RGB or CMYK and clips every result to [0,65536]. GfxColorSpace.parse dispatches a name or array
 * color space object to the matching class, passing a nesting depth down to the array parsers and
 * returning null after logging an error on bad input. Static tables hold the blend mode and color
 * space mode names.
 */
using System;
using System.Drawing;





namespace BRAROZO.X4D.PdfLib
{
	[Serializable]
	internal class Base14FontMapEntry
	{
    public string altName;
    public string base14Name;

    public Base14FontMapEntry(string a, string b)
	    {
		altName = a;
        base14Name = b;
	    }
	}



	//------------------------------------------------------------------------
	// color conversion
	//------------------------------------------------------------------------

	
	internal static class GlobalMembersGfxState
	{
		// convert 0.0-1.0 floating point to 16.16 fixed point
		internal static int dblToCol(double x)
		{
		  // Multiplies and truncates toward zero with no clipping: 0.5 gives 32768, 1.0 gives
		  // 65536, and 1.5 gives 98304.
		  return (int)((x * 65536.0));
		}

		// convert 16.16 fixed point to 0.0-1.0 floating point
		internal static double colToDbl(int x)
		{
		  return (double)x / 65536.0;
		}

		// convert 8-bit fixed point (255 == 1.0) to 16.16 fixed point
		internal static int byteToCol(byte x)
		{
		  // (x << 8) + x is x*257, which maps 255 to 65535; adding x >> 7 adds 1 for bytes of 128
		  // and up, so 255 becomes 65536, 128 becomes 32897, and 0 stays 0.
		  return (x << 8) + x + (x >> 7);
		}

		// convert 16.16 fixed point to 8-bit fixed point (using banker's
		// rounding)
		internal static byte colToByte(int x)
		{
		  // (x << 8) - x is x*255; adding 0x8000 and shifting right 16 rounds the quotient
		  // x*255/65536 with halves going up. For example, 32768 gives 128, and 65536 gives
		  // 16744448 >> 16 = 255.
		  return (byte)(((x << 8) - x + 0x8000) >> 16);
		}

		// clip a 16.16 fixed point number to the range [0,1]
		internal static int clip01(int x)
		{
		  // The bounds are in fixed point, where 65536 stands for 1.0.
		  return (x < 0) ? 0 : (x > 65536) ? 65536 : x;
		}

		// clip a floating point number to the range [0,1]
		internal static double clip01(double x)
		{
		  return (x < 0) ? (double)0 : (x > 1) ? 1.0 : x;
		}
		
		
		
		
		
		
		
		
		
		
		/// <summary>
		/// Maps PDF blend mode names to enum values. Both "Normal" and "Compatible" map to
		/// gfxBlendNormal, so searching by enum value finds two entries for it.
		/// </summary>
		internal static GfxBlendModeInfo[] gfxBlendModeNames =
		{
		    new GfxBlendModeInfo("Normal", GfxBlendMode.gfxBlendNormal),
		    new GfxBlendModeInfo("Compatible", GfxBlendMode.gfxBlendNormal),
		    new GfxBlendModeInfo("Multiply", GfxBlendMode.gfxBlendMultiply),
		    new GfxBlendModeInfo("Screen", GfxBlendMode.gfxBlendScreen),
		    new GfxBlendModeInfo("Overlay", GfxBlendMode.gfxBlendOverlay),
		    new GfxBlendModeInfo("Darken", GfxBlendMode.gfxBlendDarken),
		    new GfxBlendModeInfo("Lighten", GfxBlendMode.gfxBlendLighten),
		    new GfxBlendModeInfo("ColorDodge", GfxBlendMode.gfxBlendColorDodge),
		    new GfxBlendModeInfo("ColorBurn", GfxBlendMode.gfxBlendColorBurn),
		    new GfxBlendModeInfo("HardLight", GfxBlendMode.gfxBlendHardLight),
		    new GfxBlendModeInfo("SoftLight", GfxBlendMode.gfxBlendSoftLight),
		    new GfxBlendModeInfo("Difference", GfxBlendMode.gfxBlendDifference),
		    new GfxBlendModeInfo("Exclusion", GfxBlendMode.gfxBlendExclusion),
		    new GfxBlendModeInfo("Hue", GfxBlendMode.gfxBlendHue),
		    new GfxBlendModeInfo("Saturation", GfxBlendMode.gfxBlendSaturation),
		    new GfxBlendModeInfo("Color", GfxBlendMode.gfxBlendColor),
		    new GfxBlendModeInfo("Luminosity", GfxBlendMode.gfxBlendLuminosity)
		};
		
		
		
		
		
		
		
		
		
		
		
		
		/// <summary>
		/// Holds eleven names. getNumColorSpaceModes returns this length, and getColorSpaceModeName
		/// indexes it directly, so any index outside 0..10 throws IndexOutOfRangeException.
		/// </summary>
		internal static string[] gfxColorSpaceModeNames = 
		   {"DeviceGray", "CalGray", "DeviceRGB", "CalRGB",
		    "DeviceCMYK", "Lab", "ICCBased", "Indexed",
		    "Separation", "DeviceN", "Pattern"};
		
		

		  /// <summary>
		  /// A 3×3 matrix indexed [row, column]; multiplying it by an (X, Y, Z) column vector gives
		  /// one output component per row.
		  /// </summary>
		  internal static double[,] xyzrgb = {
		    { 3.240449, -1.537136, -0.498531 },
		    {-0.969265,  1.876011,  0.041556 },
		    { 0.055643, -0.204026,  1.057229 }
		  };
		
		
	}
	
	
	
	
	
	//------------------------------------------------------------------------



	//------------------------------------------------------------------------
	// color
	//------------------------------------------------------------------------

	[Serializable]
	internal class GfxColor
	{
	  /// <summary>
	  /// Components are in 16.16 fixed point. Each color space reads only its first getNComps()
	  /// entries: c[0] for gray, c[0..2] for RGB, and c[0..3] for CMYK.
	  /// </summary>
	  public int[] c = new int[32];

	  public GfxColor() {}
	}
	
	
	
	
	
	
	//------------------------------------------------------------------------
	// RGB color
	//------------------------------------------------------------------------
	[Serializable]
	internal class GfxRGB
	{
	  /// <summary>
	  /// Each component is in 16.16 fixed point; the getRGB implementations here clip each one to
	  /// [0,65536].
	  /// </summary>
	  public int r, g, b;

	  public GfxRGB() {}
	}

	
	
	
	
	//------------------------------------------------------------------------
	// CMYK color
	//------------------------------------------------------------------------
	[Serializable]
	internal class GfxCMYK
	{
	  /// <summary>
	  /// Each component is in 16.16 fixed point; the getCMYK implementations here clip each one to
	  /// [0,65536].
	  /// </summary>
	  public int c, m, y, k;

	  public GfxCMYK() {}
	}




	//------------------------------------------------------------------------
	// GfxColorSpace
	//------------------------------------------------------------------------

	[Serializable]
	internal abstract class GfxColorSpace
	{
	  /// <summary>
	  /// The constructor sets the low four bits (0x0f), and none of the subclasses shown assign it
	  /// again.
	  /// </summary>
	  protected int overprintMask;

	  public GfxColorSpace() {
	    overprintMask = 0x0f;
	  }

	  public abstract GfxColorSpace copy();
	  public abstract GfxColorSpaceMode getMode();

	  // Construct a color space.  Returns NULL if unsuccessful.
	  internal static GfxColorSpace parse(PdfObject csObj) {
		  // Starts the nesting depth at 0.
		  return parse(csObj, 0);
	  }

	  internal static GfxColorSpace parse(PdfObject csObj, int recursion)
	    {
	      GfxColorSpace cs;
	      PdfObject obj1 = new PdfObject();

	      // Array parsers receive the current depth. Once it exceeds 8, the call logs a loop error
	      // and returns null instead of descending further.
	      if (recursion > 8)
	      {
		Error.error(Error.ErrorCategory.errSyntaxError, -1, "Loop detected in color space objects");
		return null;
	      }
	      cs = null;
	      // Bare names also accept the short forms G, RGB and CMYK. A bare Pattern gets a pattern
	      // space built with null, and any other name logs an error and leaves cs null.
	      if (csObj.isName())
		{
		  if (csObj.isName("DeviceGray") || csObj.isName("G"))
		    cs = new GfxDeviceGrayColorSpace();
		  else if (csObj.isName("DeviceRGB") || csObj.isName("RGB"))
		    cs = new GfxDeviceRGBColorSpace();
		  else if (csObj.isName("DeviceCMYK") || csObj.isName("CMYK"))
		    cs = new GfxDeviceCMYKColorSpace();
		  else if (csObj.isName("Pattern"))
		    cs = new GfxPatternColorSpace(null);
		  else Error.error(Error.ErrorCategory.errSyntaxError, -1,
				  "Bad color space '{0:s}'",
				  csObj.getName());
	      }
	      else if (csObj.isArray() && csObj.arrayGetLength() > 0)
	      {
		// The array's first element picks the family. The device families ignore the remaining
		// elements, while the others receive the whole array plus the depth. An empty array falls
		// through to the final error branch.
		csObj.arrayGet(0, obj1);

		if (obj1.isName("DeviceGray") || obj1.isName("G"))
		  cs = new GfxDeviceGrayColorSpace();
		else if (obj1.isName("DeviceRGB") || obj1.isName("RGB"))
		  cs = new GfxDeviceRGBColorSpace();
		else if (obj1.isName("DeviceCMYK") || obj1.isName("CMYK"))
		  cs = new GfxDeviceCMYKColorSpace();
		else if (obj1.isName("CalGray"))
		  cs = GfxCalGrayColorSpace.parse(csObj.getArray(), recursion);
		else if (obj1.isName("CalRGB"))
		  cs = GfxCalRGBColorSpace.parse(csObj.getArray(), recursion);
		else if (obj1.isName("Lab"))
		  cs = GfxLabColorSpace.parse(csObj.getArray(), recursion);
		else if (obj1.isName("ICCBased"))
		  cs = GfxICCBasedColorSpace.parse(csObj.getArray(), recursion);
		else if (obj1.isName("Indexed") || obj1.isName("I"))
		  cs = GfxIndexedColorSpace.parse(csObj.getArray(), recursion);
		else if (obj1.isName("Separation"))
		  cs = GfxSeparationColorSpace.parse(csObj.getArray(), recursion);
		else if (obj1.isName("DeviceN"))
		  cs = GfxDeviceNColorSpace.parse(csObj.getArray(), recursion);
		else if (obj1.isName("Pattern"))
		  cs = GfxPatternColorSpace.parse(csObj.getArray(), recursion);
		else Error.error(Error.ErrorCategory.errSyntaxError, -1,
				"Bad color space");
		// obj1 is filled only in this branch, so it is freed only here.
		obj1.Free();
	      }
	      else Error.error(Error.ErrorCategory.errSyntaxError, -1,
			      "Bad color space - expected name or array");
	      return cs;
	    }

	  // Convert to gray, RGB, or CMYK.
	  public abstract void getGray(GfxColor color, out int gray);
	  public abstract void getRGB(GfxColor color, GfxRGB rgb);
	  public abstract void getCMYK(GfxColor color, GfxCMYK cmyk);


	  // Return the number of color components.
	  public abstract int getNComps();

	  /// <summary>
	  /// Both arrays need at least getNComps() entries. This default sets every component to low 0
	  /// and range 1 and ignores maxImgPixel; subclasses may override it.
	  /// </summary>
	  public virtual void getDefaultRanges(double[] decodeLow,
				       double[] decodeRange, int maxImgPixel)
	    {
	      for (int i = 0; i < getNComps(); ++i) {
		decodeLow[i] = 0;
		decodeRange[i] = 1;
	      }
	    }


	  // Return default color.
	  public abstract void getDefaultColor(GfxColor color);

	  /// <summary>
	  /// Returns false here; subclasses may override it.
	  /// </summary>
	  public virtual bool isNonMarking()
	    { return false; }

	  public int getOverprintMask()
	    { return overprintMask; 	    }

	  internal static int getNumColorSpaceModes()
	    { return GlobalMembersGfxState.gfxColorSpaceModeNames.Length; 	    }

	  // Return the name of the color space mode.
	  internal static string getColorSpaceModeName(int idx)
	    { return GlobalMembersGfxState.gfxColorSpaceModeNames[idx];     }



	}
	
	
	
	
	
	
	
	
	//------------------------------------------------------------------------
	// DeviceGray
	//------------------------------------------------------------------------

	[Serializable]
	internal class GfxDeviceGrayColorSpace : GfxColorSpace
	{
	  public  GfxDeviceGrayColorSpace() {}

	  public override GfxColorSpace copy()
	    { return new GfxDeviceGrayColorSpace(); }

	  public override GfxColorSpaceMode getMode() { return GfxColorSpaceMode.csDeviceGray; }

	  /// <summary>
	  /// The single component is clipped and used as-is for gray and for R, G and B. The CMYK form
	  /// puts all of it in k as 1 − gray: 16384 (0.25) gives k = 49152.
	  /// </summary>
	  public override void getGray(GfxColor color, out int gray)
	    { gray = GlobalMembersGfxState.clip01(color.c[0]); }
	  public override void getRGB(GfxColor color, GfxRGB rgb)
	    { rgb.r = rgb.g = rgb.b = GlobalMembersGfxState.clip01(color.c[0]); }
	  public override void getCMYK(GfxColor color, GfxCMYK cmyk)
	    { cmyk.c = cmyk.m = cmyk.y = 0;
	      cmyk.k = GlobalMembersGfxState.clip01(65536 - color.c[0]); }

	  public override int getNComps() { return 1; }
	  /// <summary>
	  /// Zero, so the default color is black, as in the RGB default.
	  /// </summary>
	  public override void getDefaultColor(GfxColor color) { color.c[0] = 0; }
	}
	
	
	
	
	
	
	
	//------------------------------------------------------------------------
	// CalGray
	//------------------------------------------------------------------------
	[Serializable]
	internal class GfxCalGrayColorSpace : GfxColorSpace
	{
		/// <summary>
		/// The constructor sets white 1,1,1, black 0,0,0 and gamma 1. parse overwrites only the
		/// keys it finds with the right shape.
		/// </summary>
		private double whiteX;
		private double whiteY;
		private double whiteZ;
		private double blackX;
		private double blackY;
		private double blackZ;
		private double gamma;

	  public GfxCalGrayColorSpace()
	    {
	      whiteX = whiteY = whiteZ = 1;
	      blackX = blackY = blackZ = 0;
	      gamma = 1;
	    }

	  public override GfxColorSpace copy()
	    {
	      GfxCalGrayColorSpace cs= new GfxCalGrayColorSpace();
	      cs.whiteX = whiteX;
	      cs.whiteY = whiteY;
	      cs.whiteZ = whiteZ;
	      cs.blackX = blackX;
	      cs.blackY = blackY;
	      cs.blackZ = blackZ;
	      cs.gamma = gamma;
	      return cs;
	    }

	  public override GfxColorSpaceMode getMode() { return GfxColorSpaceMode.csCalGray; }
	  // internal because used by GfxColorSpace::parse
    internal static GfxColorSpace parse(MyArray arr, int recursion)
	    {
	      GfxCalGrayColorSpace cs;
	      PdfObject obj1= new PdfObject(), obj2 = new PdfObject(), obj3= new PdfObject();

	      // The array needs at least two elements, and the second must be a dictionary; otherwise
	      // parse logs an error and returns null.
	      if (arr.getLength() < 2)
	      {
		Error.error(Error.ErrorCategory.errSyntaxError, -1, "Bad CalGray color space");
		return null;
	      }
	      arr.get(1, obj1);
	      if (!obj1.isDict())
	      {
		Error.error(Error.ErrorCategory.errSyntaxError, -1, "Bad CalGray color space");
		obj1.Free();
		return null;
	      }
	      cs = new GfxCalGrayColorSpace();
	      // WhitePoint is read only as an array of exactly three elements; any other shape keeps
	      // the defaults. BlackPoint is handled the same way.
	      if (obj1.dictLookup("WhitePoint", obj2).isArray() &&
		  obj2.arrayGetLength() == 3)
	      {
		obj2.arrayGet(0, obj3);
		cs.whiteX = obj3.getNum();
		obj3.Free();
		obj2.arrayGet(1, obj3);
		cs.whiteY = obj3.getNum();
		obj3.Free();
		obj2.arrayGet(2, obj3);
		cs.whiteZ = obj3.getNum();
		obj3.Free();
	      }
	      // obj2 is freed after each lookup so that the next dictLookup can refill it.
	      obj2.Free();
	      if (obj1.dictLookup("BlackPoint", obj2).isArray() &&
		  obj2.arrayGetLength() == 3)
	      {
		obj2.arrayGet(0, obj3);
		cs.blackX = obj3.getNum();
		obj3.Free();
		obj2.arrayGet(1, obj3);
		cs.blackY = obj3.getNum();
		obj3.Free();
		obj2.arrayGet(2, obj3);
		cs.blackZ = obj3.getNum();
		obj3.Free();
	      }
	      obj2.Free();
	      if (obj1.dictLookup("Gamma", obj2).isNum())
	      {
		cs.gamma = obj2.getNum();
	      }
	      obj2.Free();
	      obj1.Free();
	      return cs;
	    }

	  /// <summary>
	  /// These conversions do not use the white point, black point or gamma; they treat c[0] as
	  /// plain gray, exactly as DeviceGray does.
	  /// </summary>
	  public override void getGray(GfxColor color, out int gray)
	    { gray = GlobalMembersGfxState.clip01(color.c[0]); }
	  public override void getRGB(GfxColor color, GfxRGB rgb)
	    { rgb.r = rgb.g = rgb.b = GlobalMembersGfxState.clip01(color.c[0]); }
	  public override void getCMYK(GfxColor color, GfxCMYK cmyk)
	    { cmyk.c = cmyk.m = cmyk.y = 0;
	      cmyk.k = GlobalMembersGfxState.clip01(65536 -  color.c[0]); }

	  public override int getNComps() { return 1; }
	  public override void getDefaultColor(GfxColor color) { color.c[0] = 0; }

	  public double getWhiteX() { return whiteX; }
	  public double getWhiteY() { return whiteY; }
	  public double getWhiteZ() { return whiteZ; }
	  public double getBlackX() { return blackX; }
	  public double getBlackY() { return blackY; }
	  public double getBlackZ() { return blackZ; }
	  public double getGamma() { return gamma; }
	}
	
	
	
	
	
	
	
	
	//------------------------------------------------------------------------
	// DeviceRGB
	//------------------------------------------------------------------------

	[Serializable]
	internal class GfxDeviceRGBColorSpace : GfxColorSpace
	{
	  public  GfxDeviceRGBColorSpace() {}

	  public override GfxColorSpace copy()
	    { return new GfxDeviceRGBColorSpace(); }

	  public override GfxColorSpaceMode getMode() { return GfxColorSpaceMode.csDeviceRGB; }

	  /// <summary>
	  /// The weights 0.3, 0.59 and 0.11 sum to 1, and adding 0.5 rounds before the int cast. Pure
	  /// red (65536, 0, 0) gives 19660.8 + 0.5, which becomes 19661.
	  /// </summary>
	  public override void getGray(GfxColor color, out int gray)
	    { gray = GlobalMembersGfxState.clip01((int)(0.3 * color.c[0] + 0.59 * color.c[1] +
			       0.11 * color.c[2] + 0.5)); }
	  public override void getRGB(GfxColor color, GfxRGB rgb)
	    { rgb.r = GlobalMembersGfxState.clip01(color.c[0]);
	      rgb.g = GlobalMembersGfxState.clip01(color.c[1]);
	      rgb.b = GlobalMembersGfxState.clip01(color.c[2]); }
	  /// <summary>
	  /// Complements each channel and then moves the part all three share into k. For example, r =
	  /// g = b = 16384 gives c = m = y = 49152 at first, then k = 49152 and c = m = y = 0. For r =
	  /// 65536, g = 32768, b = 0 the minimum is 0, so k stays 0.
	  /// </summary>
	  public override void getCMYK(GfxColor color, GfxCMYK cmyk)
	    { int r = color.c[0];
	      int g = color.c[1];
	      int b = color.c[2];
	      cmyk.c = GlobalMembersGfxState.clip01(65536 - r);
	      cmyk.m = GlobalMembersGfxState.clip01(65536 - g);
	      cmyk.y = GlobalMembersGfxState.clip01(65536 - b);
	      int k1 = cmyk.c;
	      if (cmyk.m < k1)
	    k1 = cmyk.m;
	      if (cmyk.y < k1)
	    k1 = cmyk.y;
	      cmyk.c -= k1;
	      cmyk.m -= k1;
	      cmyk.y -= k1;
	      cmyk.k = k1; }

	  public override int getNComps() { return 3; }
	  public override void getDefaultColor(GfxColor color)
	    { color.c[0] = color.c[1] = color.c[2] = 0; }
	}
	
	
	
	
	
	//------------------------------------------------------------------------
	// DeviceCMYK
	//------------------------------------------------------------------------

	[Serializable]
	internal class GfxDeviceCMYKColorSpace : GfxColorSpace
	{
	  public GfxDeviceCMYKColorSpace() {}

	  public override GfxColorSpace copy()
	    { return new GfxDeviceCMYKColorSpace(); }

	  

	  public override GfxColorSpaceMode getMode() { return GfxColorSpaceMode.csDeviceCMYK; }

	  /// <summary>
	  /// Gray is one minus k minus the weighted c, m and y, then clipped, so heavy ink gives 0. For
	  /// example, c = m = y = 0 with k = 32768 gives 32768.
	  /// </summary>
	  public override void getGray(GfxColor color, out int gray)
	    { gray = GlobalMembersGfxState.clip01((int)(65536 - color.c[3] - 0.3 * color.c[0] -
		   0.59 * color.c[1] - 0.11 * color.c[2] + 0.5)); }

	  /// <summary>
	  /// Interpolates over the 16 corners of the CMYK unit hypercube. Each val is one corner's
	  /// weight, formed as a product of each component or its complement, and the 16 weights sum to
	  /// 1. The constants are that corner's RGB, and corners with no term add nothing. The no-ink
	  /// corner adds its full weight to r, g and b. Pure cyan (c = 65536) leaves only the
	  /// c*m1*y1*k1 term, giving r = 0, g = 0.6784 and b = 0.9373. Full ink on all four gives
	  /// black.
	  /// </summary>
	  public override void getRGB(GfxColor color, GfxRGB rgb)
	    {
	      double c = (double)color.c[0]  / (double) 65536;
	      double m = (double)color.c[1]  / (double) 65536;
	      double y = (double)color.c[2]  / (double) 65536;
	      double k = (double)color.c[3] / (double) 65536;

	      double c1 = 1 - c;
	      double m1 = 1 - m;
	      double y1 = 1 - y;
	      double k1 = 1 - k;

	      double val =  (double)c1 * (double)m1 * (double)y1 * (double)k1;

	      double r = val;
	      double g = val;
	      double b = val;

			val = c1 * m1 * y1 * k;
			r += 0.1373 * val;
			g += 0.1216 * val;
			b += 0.1255 * val;
			val = c1 * m1 * y * k1;
			r += val;
			g += 0.9490 * val;
			val = c1 * m1 * y * k;
			r += 0.1098 * val;
			g += 0.1020 * val;
			val = c1 * m * y1 * k1;
			r += 0.9255 * val;
			b += 0.5490 * val;
			val = c1 * m * y1 * k;
			r += 0.1412 * val;
			val = c1 * m * y * k1;
			r += 0.9294 * val;
			g += 0.1098 * val;
			b += 0.1412 * val;
			val = c1 * m * y * k;
			r += 0.1333 * val;
			val = c * m1 * y1 * k1;
			g += 0.6784 * val;
			b += 0.9373 * val;
			val = c * m1 * y1 * k;
			g += 0.0588 * val;
			b += 0.1412 * val;
			val = c * m1 * y * k1;
			g += 0.6510 * val;
			b += 0.3137 * val;
			val = c * m1 * y * k;
			g += 0.0745 * val;
			val = c * m * y1 * k1;
			r += 0.1804 * val;
			g += 0.1922 * val;
			b += 0.5725 * val;
			val = c * m * y1 * k;
			b += 0.0078 * val;
			val = c * m * y * k1;
			r += 0.2118 * val;
			g += 0.2119 * val;
			b += 0.2235 * val;

	      // Scales each double to fixed point, then clips it to [0,65536].
	      rgb.r = GlobalMembersGfxState.clip01((int)GlobalMembersGfxState.dblToCol(r));
	      rgb.g = GlobalMembersGfxState.clip01((int)GlobalMembersGfxState.dblToCol(g));
	      rgb.b = GlobalMembersGfxState.clip01((int)GlobalMembersGfxState.dblToCol(b));
	    }

	  /// <summary>
	  /// Passes all four components through, each clipped to [0,65536].
	  /// </summary>
	  public override void getCMYK(GfxColor color, GfxCMYK cmyk)
	    { cmyk.c = GlobalMembersGfxState.clip01(color.c[0]);
	      cmyk.m = GlobalMembersGfxState.clip01(color.c[1]);
	      cmyk.y = GlobalMembersGfxState.clip01(color.c[2]);
	      cmyk.k = GlobalMembersGfxState.clip01(color.c[3]); }

	  public override int getNComps() { return 4; }
	  /// <summary>
	  /// The default color is no c, m or y ink with full k (65536), which is black.
	  /// </summary>
	  public override void getDefaultColor(GfxColor color)
	    { color.c[0] = color.c[1] = color.c[2] = 0;
	      color.c[3] = 65536; }
	}
	
	
}
