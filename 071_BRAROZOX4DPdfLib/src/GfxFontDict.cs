/*
 * Builds a font table from a PDF font resource dictionary with one slot per entry, leaving a slot
 * null when the entry is not a dictionary or its font fails to load. lookup scans the slots in
 * order and returns the first non-null font whose tag matches.
 */
namespace BRAROZO.X4D.PdfLib
{
	internal class GfxFontDict
	{
		GfxFont[] fonts;
		int numFonts;

		//----- build the font dictionary

			public GfxFontDict(XRef xref, PdfObject.Ref fontDictRef,
			       Dict fontDict)
		{
			int i;
			PdfObject obj1 = new PdfObject(), obj2 = new PdfObject();
			PdfObject.Ref r = new PdfObject.Ref();

			numFonts = fontDict.getLength();
			fonts = new GfxFont[numFonts];
			for (i = 0; i < numFonts; ++i) {
				fontDict.getValNF(i, obj1);
				obj1.fetch(xref, obj2);
				if (obj2.isDict()) {
					if (obj1.isRef()) {
						r = obj1.getRef();
					} else { // no indirect reference for this font,
					         // so invent one
						r.num = i;
						// An entry with no indirect reference gets its index as num; for example,
						// entry 3 of a dictionary that is object 12 gets gen 100012, and gen
						// 999999 without a dictionary reference.
						if (fontDictRef != null) {
							r.gen = 100000 + fontDictRef.num;
						} else {
							r.gen = 999999;
						}
					}
        	fonts[i] = GfxFont.makeFont(xref, fontDict.getKey(i), r,
        	                      			obj2.getDict());

					// check for an error
					if (fonts[i] != null && !fonts[i].isOk()) {
		  			fonts[i] = null;
					}
				} else {
					Error.error(Error.ErrorCategory.errSyntaxError, -1,
				       "font resource is not a dictionary");
					fonts[i] = null;
				}
				obj1.Free();
				obj2.Free();
			}
		}



		//----- font lookup

		public GfxFont lookup(string tag)
		{
			for (int i = 0; i < numFonts; ++i) {
				if (fonts[i] != null && fonts[i].matches(tag)) {
					return fonts[i];
				}
			}
			return null;
		}

		public int NumFonts{
			get { return numFonts; }
		}

		public GfxFont getFont(int i) {
			return fonts[i];
		}
	}
}
